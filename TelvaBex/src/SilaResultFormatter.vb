' Turns a query plan and its result DataTable into report text, titles and captions, and
' normalizes strings going in and out. Format is the entry point. Empty results get an explanation
' chosen by measure. Other results are classified by shape and shown as a single value, one
' labelled row or a shortened table, with each cell formatted by FormatCellValue under numeric
' rules taken from column names and the plan. BuildTitle supplies titles that the PDF, document
' and caption helpers reuse, and the text builders finish with NormalizeOutgoingText. That step
' converts break tags, decodes HTML entities and tries to repair mis-decoded Arabic text by
' scoring re-decoded candidates and keeping the best one that passes damage checks. Fixed messages
' are stored as code-point lists or Base64 and decoded by U and A on each call.
Imports System.Globalization
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaResultFormatter

    ''' <summary>
    ''' The private constructor keeps the type from being instantiated; every member is Shared and
    ''' the class holds no fields, so calls share no state.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Null, column-less and zero-row tables never reach Classify; for them the first matching
    ''' measure check below picks the explanation, so a measure that meets several checks gets the
    ''' earliest one. Other tables are rendered by shape. The preview receives the smaller of the
    ''' policy row limit and the real row count, so 120 rows with a limit of 20 shows 20 rows plus a
    ''' remainder line.
    ''' </summary>
    Public Shared Function Format(plan As SilaQueryPlan, dt As DataTable, Optional logContext As SilaAiLogContext = Nothing) As String
        ' With a Nothing plan every check below fails and the generic message at the end of this
        ' block is returned.
        If dt Is Nothing OrElse dt.Columns.Count = 0 OrElse dt.Rows.Count = 0 Then
            ' These two measures get fixed messages that carry no filter or date details.
            If plan IsNot Nothing AndAlso String.Equals(plan.Measure, "inventory_value_report", StringComparison.OrdinalIgnoreCase) Then
                Return U("0644 0627 0020 0648 062C 062F 062A 0020 0628 064A 0627 0646 0627 062A 0020 0642 064A 0645 0629 0020 0644 0644 0645 0648 0627 062F")
            End If
            If plan IsNot Nothing AndAlso String.Equals(plan.Measure, "receipt_movement_report", StringComparison.OrdinalIgnoreCase) Then
                Return A("2YTYpyDZiNis2K/YqiDYrdix2YPYp9iqINil2YrYtdin2YTYp9iqINmF2LfYp9io2YLYqSDZhNmE2YXYudmK2KfYsSDYp9mE2YXYrdiv2K8u")
            End If
            ' IsJournalMovementMeasure compares the trimmed measure case-insensitively against the
            ' two journal measures.
            If plan IsNot Nothing AndAlso IsJournalMovementMeasure(plan.Measure) Then
                Return U("0644 0627 0020 0648 062C 062F 062A 0020 062D 0631 0643 0627 062A 0020 0642 064A 0648 062F 0020 0645 062D 0627 0633 0628 064A 0629 0020 0645 0637 0627 0628 0642 0629 0020 0644 0645 0639 0627 064A 064A 0631 0020 0627 0644 0628 062D 062B 0020 0623 0648 0020 0627 0644 0641 062A 0631 0629 0627 0644 0645 0637 0644 0648 0628 0629 0020 062F 0627 062E 0644 0020 0627 0644 0642 064A 0648 062F 0020 0627 0644 0645 062D 0627 0633 0628 064A 0629 0020 0627 0644 0645 062A 0627 062D 0629 002E")
            End If
            ' Inventory analytics measures get a message that can add date-range and
            ' primary-filter lines.
            If plan IsNot Nothing AndAlso SilaBusinessRules.IsInventoryAnalyticsMeasure(plan.Measure) Then
                Return BuildInventoryAnalyticsEmptyText(plan)
            End If
            ' Item list reports can query the database for similar item names while building the
            ' empty message.
            If IsItemListReport(plan) Then
                Return BuildItemListEmptyText(plan, logContext)
            End If
            ' Invoice movement and sales invoice profit reports list the scope that produced no
            ' rows.
            If IsInvoiceMovementReport(plan) Then
                Return BuildInvoiceMovementEmptyText(plan)
            End If
            If IsSalesInvoiceProfitReport(plan) Then
                Return BuildSalesInvoiceProfitEmptyText(plan)
            End If
            Return U("0644 0627 0020 0648 062C 062F 062A 0020 0628 064A 0627 0646 0627 062A 0020 0645 0637 0627 0628 0642 0629 0020 0644 0644 0639 0631 0636 0020 0627 0644 0645 0637 0644 0648 0628 002E")
        End If

        LogNumericFormatRules(plan, dt, logContext, sourceName:="text_formatter")
        ' Any shape other than the two named cases, including "tabular", goes to the table
        ' preview.
        Dim shape = Classify(dt)
        Select Case shape
            Case "scalar"
                Return BuildScalarText(plan, dt)
            Case "single_row_short"
                Return BuildSingleRowText(plan, dt)
            Case Else
                Return BuildTablePreview(plan, dt, Math.Min(SilaReportOutputPolicy.TextPreviewRowLimit, dt.Rows.Count))
        End Select
    End Function

    ''' <summary>
    ''' Exactly one row and one column is "scalar". One row with at most five columns and an
    ''' estimated rendered length of at most 240 characters is "single_row_short", and anything else
    ''' is "tabular". Example: one row of 5 columns with 8-character names and 20-character values
    ''' estimates 5×(8+20+4)=160 and counts as short, while 6 columns is tabular whatever the
    ''' length.
    ''' </summary>
    Public Shared Function Classify(dt As DataTable) As String
        ' A null or empty table returns a shape string instead of throwing, so callers that skip
        ' Format's empty handling still get a value.
        If dt Is Nothing OrElse dt.Columns.Count = 0 OrElse dt.Rows.Count = 0 Then
            Return "single_row_short"
        End If
        If dt.Rows.Count = 1 AndAlso dt.Columns.Count = 1 Then
            Return "scalar"
        End If
        ' The row and column counts are tested before EstimateRowLength, so wider rows are never
        ' formatted just to be measured.
        If dt.Rows.Count = 1 AndAlso dt.Columns.Count <= 5 AndAlso EstimateRowLength(dt.Rows(0), dt.Columns) <= 240 Then
            Return "single_row_short"
        End If
        Return "tabular"
    End Function

    ''' <summary>
    ''' Writes a fixed heading, then a date line only when both ends of the range are non-blank,
    ''' then a line for the first recognized filter from DescribePrimaryFilter.
    ''' </summary>
    Private Shared Function BuildInventoryAnalyticsEmptyText(plan As SilaQueryPlan) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(U("0644 0627 0020 0648 062C 062F 062A 0020 0628 064A 0627 0646 0627 062A 0020 0645 062E 0632 0648 0646 064A 0629 0020 0645 0637 0627 0628 0642 0629 0020 0644 0644 062A 062D 0644 064A 0644 0020 0627 0644 0645 0637 0644 0648 0628 002E"))
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso
           Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso
           Not String.IsNullOrWhiteSpace(plan.DateRange.To) Then
            ' Both ends are trimmed and joined by a fixed connector built with U.
            builder.AppendLine(U("0627 0644 0645 062F 0629") & ": " & plan.DateRange.From.Trim() & " " & U("0625 0644 0649") & " " & plan.DateRange.To.Trim())
        End If
        Dim primaryFilter = DescribePrimaryFilter(plan)
        If Not String.IsNullOrWhiteSpace(primaryFilter) Then
            builder.AppendLine(U("0627 0644 0637 0644 0628") & ": " & primaryFilter)
        End If
        Return NormalizeOutgoingText(builder.ToString())
    End Function

    ''' <summary>
    ''' Lines come in this order: fixed heading, optional filter summary, optional search-term and
    ''' explanation lines, then a blank line and up to five live suggestions.
    ''' </summary>
    Private Shared Function BuildItemListEmptyText(plan As SilaQueryPlan, logContext As SilaAiLogContext) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(U("0644 0627 0020 0648 062C 062F 062A 0020 0628 064A 0627 0646 0627 062A 0020 0630 0645 0629 0020 0635 0646 0641 0020 0645 0637 0627 0628 0642 0629 0020 0647 0630 0627 0020 0627 0644 0627 0633 062A 0639 0644 0627 0645 0020 0641 064A 0020 0645 0627 0020 0628 0639 062F 002E"))
        Dim filterSummary = BuildItemListFilterSummary(plan)
        If filterSummary <> "" Then
            builder.AppendLine(U("0627 0644 0637 0644 0628") & ": " & filterSummary)
        End If
        ' Search terms come only from the first item_name filter, expanded by SilaBusinessRules,
        ' and are shown joined by " / ".
        Dim searchTerms = GetItemNameSearchTerms(plan)
        If searchTerms.Count > 0 Then
            builder.AppendLine(U("0627 0644 0628 062D 062B 0020 0627 0644 0649 0020 0627 0644 0627 0633 0645") & ": " & String.Join(" / ", searchTerms.ToArray()))
            builder.AppendLine(U("0627 0630 0627 0020 0643 0627 0646 0020 0627 0644 0627 0633 0645 0020 0627 0644 0645 0637 0644 0648 0628 0020 0645 0643 062A 0648 0628 0020 0645 062E 062A 0644 0641 0020 0639 0646 0020 0627 0644 0627 0633 0645 0020 0627 0644 0645 0639 0631 0648 0636 0020 0648 0644 0627 0020 0646 0645 0644 0643 0020 062A 0646 0641 064A 0630 0020 0637 0644 0628 0020 0645 0637 0627 0628 0642 0629 0020 0631 0627 0632 0627 064A 0644 0646 0627 0020 0627 0644 062D 0627 0644 064A 0020 0644 0627 0633 0645 0020 0647 0630 0627 0020 0627 0644 0627 0633 062A 0639 0644 0627 0645 0020 0627 0644 0645 0637 0627 0628 0642 002E"))
        End If

        ' The database is queried only when search terms exist; a failed query yields no
        ' suggestions and the message is still returned.
        Dim suggestions = BuildItemListFallbackSuggestions(plan, logContext)
        If suggestions.Count > 0 Then
            builder.AppendLine()
            builder.AppendLine(U("0627 0642 0631 0628 0020 0627 0644 0627 0633 0645 0627 0621 0020 0627 0644 0645 062A 0627 062D 0629 0020 0641 0639 0644 064A 0627 064B"))
            For Each suggestion In suggestions
                builder.AppendLine("- " & suggestion)
            Next
        End If

        Return NormalizeOutgoingText(builder.ToString())
    End Function

    Private Shared Function IsInvoiceMovementReport(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso String.Equals(plan.Measure, "invoice_movement_report", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsSalesInvoiceProfitReport(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso String.Equals(plan.Measure, "sales_invoice_profit_report", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The heading, period line and reason line are always written. The scope line lists, in the
    ''' fixed order account, item, store and cost center, the entities that report a user value, and
    ''' it is left out when none do.
    ''' </summary>
    Private Shared Function BuildSalesInvoiceProfitEmptyText(plan As SilaQueryPlan) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(U("0644 0627 0020 0648 062C 062F 062A 0020 0641 0648 0627 062A 064A 0631 0020 0645 0628 064A 0639 0627 062A 0020 0645 0637 0627 0628 0642 0629 0020 0644 0644 0646 0637 0627 0642 0020 0627 0644 0645 0637 0644 0648 0628 002E"))
        ' DescribePlanDateRange returns a fixed label when either end of the range is missing, so
        ' this line appears even without dates.
        builder.AppendLine(U("0627 0644 0641 062A 0631 0629") & ": " & DescribePlanDateRange(plan))
        Dim scopes As New List(Of String)
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing Then
            If plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.HasUserValue() Then scopes.Add(U("0627 0644 0639 0645 064A 0644"))
            If plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.HasUserValue() Then scopes.Add(U("0627 0644 0635 0646 0641"))
            If plan.Entities.Store IsNot Nothing AndAlso plan.Entities.Store.HasUserValue() Then scopes.Add(U("0627 0644 0645 062E 0632 0646"))
            If plan.Entities.CostCenter IsNot Nothing AndAlso plan.Entities.CostCenter.HasUserValue() Then scopes.Add(U("0645 0631 0643 0632 0020 0627 0644 062A 0643 0644 0641 0629"))
        End If
        If scopes.Count > 0 Then
            builder.AppendLine(U("0627 0644 0646 0637 0627 0642") & ": " & String.Join(U("060C 0020"), scopes.ToArray()))
        End If
        builder.AppendLine(U("0627 0644 0633 0628 0628") & ": " & U("0644 0627 0020 062A 0648 062C 062F 0020 0641 0648 0627 062A 064A 0631 0020 0641 064A 0020 0627 0644 0641 062A 0631 0629 0020 0627 0644 0645 062D 062F 062F 0629 0020 0645 0639 0020 0647 0630 0647 0627 0020 0627 0644 0646 0637 0627 0642 002E"))
        Return NormalizeOutgoingText(builder.ToString())
    End Function

    ''' <summary>
    ''' Document scope, sheet scope, period and status lines are written unconditionally, then the
    ''' extra filters line only when one was found, then a closing line.
    ''' </summary>
    Private Shared Function BuildInvoiceMovementEmptyText(plan As SilaQueryPlan) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(U("0644 0627 0020 0648 062C 062F 062A 0020 062D 0631 0643 0629 0020 0641 0648 0627 062A 064A 0631 0020 0636 0645 0646 0020 0627 0644 0646 0637 0627 0642 0020 0627 0644 0645 062D 062F 062F 0020 0644 0644 0627 0633 062A 0639 0644 0627 0645 0020 0627 0644 0645 0637 0644 0648 0628 002E"))
        builder.AppendLine(U("0646 0648 0639 0020 0627 0644 0645 0633 062A 0646 062F 0020 0648 0627 0644 0640 0648 0627 062A 064A 0631 0020 0627 0644 0645 0637 0644 0648 0628") & ": " & DescribeInvoiceDocumentScope(plan))
        builder.AppendLine(U("0646 0648 0639 0020 0627 0644 0634 064A 062A 0020 0627 0644 0645 0633 062A 0647 062F 0641") & ": " & DescribeInvoiceSheetScope(plan))
        builder.AppendLine(U("0641 062A 0631 0629 0020 0627 0644 062D 0631 0643 0629") & ": " & DescribePlanDateRange(plan))
        builder.AppendLine(U("0627 0644 062D 0627 0644 0629") & ": " & DescribeInvoiceStatusScope(plan))
        Dim filters = DescribeInvoiceMovementFilters(plan)
        If filters <> "" Then
            builder.AppendLine(U("0627 0644 0639 0646 0627 0635 0631 0020 0627 0644 0645 0637 0644 0648 0628 0629") & ": " & filters)
        End If
        builder.AppendLine(U("0627 0644 0633 0628 0628 0020 0627 0644 0641 0639 0644 064A 0020 0644 0639 0062F 0645 0020 0648 062C 0648 062F 0020 0641 0648 0627 062A 064A 0631 0020 0645 0637 0627 0628 0642 0629 0020 0644 0646 0641 0633 0020 0627 0644 0634 0631 0648 0637 002E"))
        Return NormalizeOutgoingText(builder.ToString())
    End Function

    ''' <summary>
    ''' Maps invoice_document_kind case-insensitively to a fixed label. An unknown or empty kind
    ''' falls back to the invoice_form_type_number filter, so kind "" with form type "7" yields a
    ''' prefix followed by " 7"; with neither, a generic label is returned.
    ''' </summary>
    Private Shared Function DescribeInvoiceDocumentScope(plan As SilaQueryPlan) As String
        Dim kind = SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_document_kind")
        Dim formTypeNumber = SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_form_type_number")
        Select Case kind.ToLowerInvariant()
            Case "sales" : Return U("0641 0648 0627 062A 064A 0631") & " | " & U("0645 0628 064A 0639 0627 062A")
            Case "purchases" : Return U("0641 0648 0627 062A 064A 0631") & " | " & U("0645 0634 062A 0631 064A 0627 062A")
            Case "sales_return" : Return U("0641 0648 0627 062A 064A 0631") & " | " & U("0645 0631 062A 062C 0639 0020 0645 0628 064A 0639 0627 062A")
            Case "purchase_return" : Return U("0641 0648 0627 062A 064A 0631") & " | " & U("0645 0631 062A 062C 0639 0020 0645 0634 062A 0631 064A 0627 062A")
            Case "sales_preliminary" : Return U("0641 0648 0627 062A 064A 0631") & " | " & U("0645 0628 064A 0639 0627 062A") & " | " & U("0645 0628 062F 0626 064A 0629")
            Case "purchase_preliminary" : Return U("0641 0648 0627 062A 064A 0631") & " | " & U("0645 0634 062A 0631 064A 0627 062A") & " | " & U("0645 0628 062F 0626 064A 0629")
            Case "opening_inventory" : Return U("0627 0644 0631 0635 064A 062F") & " " & U("0627 0644 0627 0641 062A 062A 0627 062D 064A")
            Case "inventory_transfer" : Return U("0627 0644 0645 062E 0632 0648 0646") & " | " & U("0646 0627 0642 0644 0020 0628 064A 0646")
            Case "manufacturing" : Return U("0627 0644 062A 0635 0646 064A 0639")
            Case "material_issue" : Return U("0627 0644 0645 0646 0627 0644 0020 | ") & U("0635 0631 0641")
            Case "material_receipt" : Return U("0627 0644 0645 0646 0627 0644 0020 | ") & U("0627 0633 062A 0644 0627 0645")
            Case "supply_order" : Return U("0627 0644 0645 0646 0627 0644 0020 | ") & U("0637 0644 0628 0627 062A") & " " & U("062A 0648 0631 064A 062F")
            Case "purchase_order" : Return U("0623 0645 0631 0020 0634 0631 0627 0621")
            Case Else
                If formTypeNumber <> "" Then
                    Return U("0631 0642 0645 0020 0646 0645 0648 0630 062C 0020 0627 0644 0645 0633 062A 0646 062F") & " " & formTypeNumber
                End If
                Return U("0643 0627 0641 0629 0020 0627 0644 0645 0633 062A 0646 062F 0627 062A")
        End Select
    End Function

    ''' <summary>
    ''' A document_type filter value is shown after a fixed prefix; without one, a fixed default
    ''' with a parenthesized suffix is returned.
    ''' </summary>
    Private Shared Function DescribeInvoiceSheetScope(plan As SilaQueryPlan) As String
        Dim sheetType = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")
        If sheetType <> "" Then
            Return U("0646 0648 0639 0020 0627 0644 0634 064A 062A") & " " & sheetType
        End If
        Return U("0643 0627 0641 0629 0020 0623 0646 0648 0627 0639 0020 0627 0644 0634 064A 062A") & " (" & U("062A 0627 0642 064A 0631") & ")"
    End Function

    ''' <summary>
    ''' Returns "From connector To" with both ends trimmed only when the plan, its DateRange and
    ''' both ends are present; otherwise it returns a fixed label.
    ''' </summary>
    Private Shared Function DescribePlanDateRange(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.DateRange Is Nothing OrElse
           String.IsNullOrWhiteSpace(plan.DateRange.From) OrElse
           String.IsNullOrWhiteSpace(plan.DateRange.To) Then
            Return U("0628 062F 0648 0646 0020 062A 062D 062F 064A 062F 0020 062A 0627 0631 064A 062E 064A")
        End If
        Return plan.DateRange.From.Trim() & " " & U("0625 0644 0649") & " " & plan.DateRange.To.Trim()
    End Function

    ''' <summary>
    ''' Flags are checked in the order deleted, document_wait, reserved, and only the exact string
    ''' "1" counts. A value such as "true" falls through to the default label.
    ''' </summary>
    Private Shared Function DescribeInvoiceStatusScope(plan As SilaQueryPlan) As String
        Dim deletedFlag = SilaSqlFilterBuilder.GetFilterValue(plan, "deleted")
        If String.Equals(deletedFlag, "1", StringComparison.OrdinalIgnoreCase) Then
            Return U("0627 0644 0633 0644 0627 0626 0020 0627 0644 0645 0644 063A 064A 0629")
        End If

        Dim documentWaitFlag = SilaSqlFilterBuilder.GetFilterValue(plan, "document_wait")
        If String.Equals(documentWaitFlag, "1", StringComparison.OrdinalIgnoreCase) Then
            Return U("0645 0639 0644 0642 0629")
        End If

        Dim reservedFlag = SilaSqlFilterBuilder.GetFilterValue(plan, "reserved")
        If String.Equals(reservedFlag, "1", StringComparison.OrdinalIgnoreCase) Then
            Return U("0627 0644 0633 0644 0627 0626 0020 0627 0644 0645 062D 062C 0648 0632 0629") & " | " & U("0627 0644 0645 0639 0644 0642 0629")
        End If

        Return U("0627 0644 0633 0644 0627 0626 0020 0627 0644 0645 062D 062C 0648 0632 0629")
    End Function

    ''' <summary>
    ''' Collects account and store (Name preferred, Text as fallback), cost center (tree_cost_name
    ''' preferred over tree_cost_id), shipping company and work order, in that order. It returns ""
    ''' when none apply, and the caller then drops the line.
    ''' </summary>
    Private Shared Function DescribeInvoiceMovementFilters(plan As SilaQueryPlan) As String
        Dim parts As New List(Of String)()

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing Then
            If plan.Entities.Account IsNot Nothing Then
                If Not String.IsNullOrWhiteSpace(plan.Entities.Account.Name) Then
                    parts.Add(U("0627 0644 0639 0645 064A 0644") & ": " & plan.Entities.Account.Name)
                ElseIf Not String.IsNullOrWhiteSpace(plan.Entities.Account.Text) Then
                    parts.Add(U("0627 0644 0639 0645 064A 0644") & ": " & plan.Entities.Account.Text)
                End If
            End If
            If plan.Entities.Store IsNot Nothing Then
                If Not String.IsNullOrWhiteSpace(plan.Entities.Store.Name) Then
                    parts.Add(U("0627 0644 0645 062E 0632 0646") & ": " & plan.Entities.Store.Name)
                ElseIf Not String.IsNullOrWhiteSpace(plan.Entities.Store.Text) Then
                    parts.Add(U("0627 0644 0645 062E 0632 0646") & ": " & plan.Entities.Store.Text)
                End If
            End If
        End If

        Dim treeCostId = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_id")
        Dim treeCostName = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_name")
        If treeCostName <> "" Then
            parts.Add(U("0645 0631 0643 0632 0020 0627 0644 062A 0643 0644 0641 0629") & ": " & treeCostName)
        ElseIf treeCostId <> "" Then
            parts.Add(U("0645 0631 0643 0632 0020 0627 0644 062A 0643 0644 0641 0629") & ": " & treeCostId)
        End If

        Dim shippingCompany = SilaSqlFilterBuilder.GetFilterValue(plan, "shipping_company_name")
        If shippingCompany <> "" Then
            parts.Add(U("0634 0631 0643 0629 0020 0627 0644 0634 062D 0646") & ": " & shippingCompany)
        End If

        Dim workOrderId = SilaSqlFilterBuilder.GetFilterValue(plan, "work_order_id")
        If workOrderId <> "" Then
            parts.Add(U("0623 0645 0631 0020 0627 0644 0639 0645 0644") & ": " & workOrderId)
        End If

        Return String.Join(U("060C 0020"), parts.ToArray())
    End Function

    ''' <summary>
    ''' Tries rules in a fixed order: the inventory value report, inventory analytics measures,
    ''' measures with their own logic, item and account list reports, a per-measure table, then a
    ''' per-domain table, and finally a generic title. Domain, measure and shape are compared
    ''' trimmed and lower-cased, and a Nothing field is treated as "".
    ''' </summary>
    Public Shared Function BuildTitle(plan As SilaQueryPlan) As String
        ' A Nothing plan goes straight to a fixed default title.
        If plan Is Nothing Then Return U("0627 0644 062A 0642 0631 064A 0631")

        Dim domain = (plan.Domain & "").Trim().ToLowerInvariant()
        Dim measure = (plan.Measure & "").Trim().ToLowerInvariant()
        Dim queryShape = (plan.QueryShape & "").Trim().ToLowerInvariant()

        If measure = "inventory_value_report" Then
            Return BuildInventoryValueReportTitle(plan)
        End If

        ' Only the measures listed here return; an analytics measure that is not listed falls
        ' through to the general switches below.
        If SilaBusinessRules.IsInventoryAnalyticsMeasure(measure) Then
            Select Case measure
                Case "least_sold_items"
                    Return A("2KfZhNij2LXZhtin2YEg2KfZhNij2YLZhCDZhdio2YrYudmL2Kc=")
                Case "most_sold_items"
                    Return A("2KfZhNij2LXZhtin2YEg2KfZhNij2YPYq9ixINmF2KjZiti52YvYpw==")
                Case "unsold_items"
                    Return A("2KfZhNij2LXZhtin2YEg2KfZhNiq2Yog2YTZhSDYqtio2Lk=")
                Case "slow_moving_items", "stagnant_items"
                    Return A("2KfZhNij2LXZhtin2YEg2KfZhNio2LfZitim2Kkg2KfZhNit2LHZg9ipIDIwMjY=")
                Case "overstock_slow_moving"
                    Return A("2KfZhNij2LXZhtin2YEg2LDYp9iqINix2LXZitivINmF2LHYqtmB2Lkg2YjYrdix2YPYqSDYqNi32YrYptip")
                Case "low_stock_items"
                    Return A("2KfZhNij2LXZhtin2YEg2YXZhtiu2YHYttipINin2YTYsdi12YrYrw==")
                Case "out_of_stock_items"
                    Return A("2KfZhNij2LXZhtin2YEg2KfZhNmG2KfZgdiv2Kkg2YXZhiDYp9mE2YXYrtiy2YY=")
                Case "item_profitability"
                    ' The user text is normalized, lower-cased and searched for either of two
                    ' fixed terms; a match picks the first title, otherwise the second is used.
                    If VelratoCanonicalTerms.ContainsAny(VelratoCanonicalTerms.NormalizeArabic(plan.UserText & "").ToLowerInvariant(), New String() {A("2LHYqNitINi12YbZgQ=="), A("2KPZsdio2KfYrSDYtdmG2YE=")}) Then
                        Return A("2LHYqNit2YrYqSDYp9mE2KPYtdmG2KfZgSDYrdiz2Kgg2LXZhtmB")
                    End If
                    Return A("2LHYqNit2YrYqSDYp9mE2KPYtdmG2KfZgSDYrdiz2Kgg2YHYp9iq2YjYsdip")
            End Select
        End If

        Select Case measure
            Case "customer_contacts" : Return A("2KPYsdmC2KfZhSDYqtmI2KfYtdmEINin2YTYudmF2YTYp9ih")
            Case "account_group_balance_report"
                ' The group scope is taken from the user's words first and read from the filters
                ' only when detection returns "", so text wins over filters.
                Dim groupScope = SilaBusinessRules.DetectAccountGroupScopeValue(plan.UserText)
                If groupScope = "" Then
                    groupScope = ExtractAccountGroupScopeFromFilters(plan)
                End If
                If groupScope <> "" Then
                    Return A("2KrZgtix2YrYsQ==") & " " & groupScope
                End If
                Return A("2KrZgtix2YrYsSDYo9ix2LXYr9ipINin2YTYrdiz2KfYqNin2Ko=")
            Case "sales_invoice_profit_report"
                Return A("2KrZgtix2YrYsSDYo9ix2KjYp9itINmB2YjYp9iq2YrYsSDYp9mE2YXYqNmK2LnYp9iq")
            Case "invoice_movement_report"
                ' The document kind picks a title through case-insensitive comparisons; any other
                ' value, including "", gets the closing generic title.
                Dim invoiceKind = SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_document_kind")
                If String.Equals(invoiceKind, "sales", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2YHZiNin2KrZitixINin2YTZhdio2YrYudin2Ko=")
                ElseIf String.Equals(invoiceKind, "purchases", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2YHZiNin2KrZitixINin2YTZhdi02KrYsdmK2KfYqg==")
                ElseIf String.Equals(invoiceKind, "sales_return", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2YHZiNin2KrZitixINin2YTZhdio2YrYudin2Kog2KfZhNmF2LHYqtis2LnYqQ==")
                ElseIf String.Equals(invoiceKind, "purchase_return", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2YXYsdiv2YjYr9in2Kog2KfZhNmF2LTYqtix2YrYp9iq")
                ElseIf String.Equals(invoiceKind, "sales_preliminary", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2YHZiNin2KrZitixINin2YTZhdio2YrYudin2Kog2KfZhNmF2KjYr9im2YrYqQ==")
                ElseIf String.Equals(invoiceKind, "purchase_preliminary", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2YHZiNin2KrZitixINin2YTZhdi02KrYsdmK2KfYqiDYp9mE2YXYqNiv2KbZitip")
                ElseIf String.Equals(invoiceKind, "opening_inventory", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2KfZhNix2LXZitivINin2YTYp9mB2KrYqtin2K3Zig==")
                ElseIf String.Equals(invoiceKind, "inventory_transfer", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2KfZhNmF2K7YstmI2YYg2YjZhtin2YLZhCDYqNmK2YY=")
                ElseIf String.Equals(invoiceKind, "manufacturing", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2KfZhNiq2LXZhtmK2Lk=")
                ElseIf String.Equals(invoiceKind, "material_issue", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2LXYsdmBINij2YXYsSDYtNi62YQ=")
                ElseIf String.Equals(invoiceKind, "material_receipt", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2KfYs9iq2YTYp9mFINij2YXYsSDYtNi62YQ=")
                ElseIf String.Equals(invoiceKind, "supply_order", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2K3YsdmD2Kkg2KPZhdixINiq2YjYsdmK2K8=")
                ElseIf String.Equals(invoiceKind, "purchase_order", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2KPZhdixINmC2YrYryDYp9mE2KrZhtmB2YrYsw==")
                End If
                Return A("2K3YsdmD2Kkg2KfZhNmF2LPYqtmG2K/Yp9iq")
        End Select

        ' Item and inventory list reports use the first recognized filter as the title suffix.
        ' Without one, the requested-field labels follow a colon, and failing that a fixed list
        ' title is returned.
        If queryShape = "list_report" AndAlso (domain = "items" OrElse domain = "inventory") Then
            Dim primaryFilter = DescribePrimaryFilter(plan)
            If primaryFilter <> "" Then
                If primaryFilter.StartsWith(A("2KfZhNix2LXZitiv") & " ", StringComparison.OrdinalIgnoreCase) OrElse
                   primaryFilter.StartsWith(A("") & " ", StringComparison.OrdinalIgnoreCase) Then
                    Return A("") & " " & primaryFilter
                End If
                Return A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgSDYrdiz2Kg=") & " " & primaryFilter
            End If
            Dim fieldsSummary = BuildRequestedFieldsSummary(plan)
            If fieldsSummary <> "" Then
                Return A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgQ==") & ": " & fieldsSummary
            End If
            Return A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgQ==")
        End If

        ' Account list reports try the filter description first and the requested-field labels
        ' second.
        If queryShape = "list_report" AndAlso domain = "accounts" Then
            If measure = "debtor_customers" Then
                Return A("")
            End If
            Dim accountFilter = DescribePrimaryFilter(plan)
            If accountFilter <> "" Then
                Return A("2KrZgtix2YrYsSDYp9mE2K3Ys9in2KjYp9iqINit2LPYqA==") & " " & accountFilter
            End If
            Dim accountFieldsSummary = BuildRequestedFieldsSummary(plan)
            If accountFieldsSummary <> "" Then
                Return A("") & ": " & accountFieldsSummary
            End If
            Return A("")
        End If

        Select Case measure
            Case "account_balance"
                ' GetPrimaryAccountName prefers the account entity over the customer entity, and
                ' Name over Text within each.
                Dim balanceAccountName = GetPrimaryAccountName(plan)
                Return If(balanceAccountName = "", A("2LHYtdmK2K8g2KfZhNit2LPYp9ioINin2YTYrdin2YTZig=="), A("") & " " & balanceAccountName)
            Case "account_statement_with_items"
                Dim itemsAccountName = GetPrimaryAccountName(plan)
                ' The account name, when found, is appended after a single space.
                Dim itemsStatementTitle = U("0643 0634 0641 0020 0627 0644 062D 0633 0627 0628 0020 0627 0644 0645 0641 0635 0644 0020 0628 0627 0644 0623 0635 0646 0627 0641")
                Return If(itemsAccountName = "", itemsStatementTitle, itemsStatementTitle & " " & itemsAccountName)
            Case "account_statement"
                Dim statementAccountName = GetPrimaryAccountName(plan)
                Return If(statementAccountName = "", A("2YPYtNmBINin2YTYrdiz2KfYqA=="), A("2YPYtNmBINit2LPYp9io") & " " & statementAccountName)
            Case "debtor_customers_count" : Return A("2LnYr9ivINin2YTYudmF2YTYp9ihINin2YTZhdiv2YrZhtmK2YY=")
            Case "debtor_customers_total_balance" : Return A("")
            Case "debtor_customers" : Return A("2LnZhdmE2KfYoSDYudmE2YrZh9mFINmF2K/ZitmG")
            Case "total_sales_value" : Return A("2KXYrNmF2KfZhNmKINmC2YrZhdipINin2YTZhdio2YrYudin2Ko=")
            Case "sales_invoice_count" : Return A("2LnYr9ivINmB2YjYp9iq2YrYsSDYp9mE2YXYqNmK2LnYp9iq")
            Case "sales_lines" : Return A("2KrZgdin2LXZitmEINmB2YjYp9iq2YrYsSDYp9mE2YXYqNmK2LnYp9iq")
            Case "item_count" : Return A("2LnYr9ivINin2YTYo9i12YbYp9mB")
            Case "item_balance"
                ' The item_balance and item_details titles depend on whether the query shape is
                ' list_report.
                Return If(queryShape = "list_report", A("2KPYsdi12K/YqSDYp9mE2KPYtdmG2KfZgQ=="), A("2LHYtdmK2K8g2KfZhNi12YbZgQ=="))
            Case "item_price" : Return A("2LPYudixINi12YbZgQ==")
            Case "item_details"
                Return If(queryShape = "list_report", A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgQ=="), A("2KrZgdin2LXZitmEINi12YbZgQ=="))
            Case "item_movement"
                ' Generic inventory movement requests are titled by store and the others by item.
                ' In both cases the entity Name is used when non-empty, otherwise its Text, and
                ' the trimmed suffix is joined with " - ".
                If SilaBusinessRules.IsGenericInventoryMovementRequest(plan) Then
                    Dim storeScope = ""
                    If plan.Entities IsNot Nothing AndAlso plan.Entities.Store IsNot Nothing Then
                        storeScope = If(plan.Entities.Store.Name & "" <> "", plan.Entities.Store.Name, plan.Entities.Store.Text)
                    End If
                    Return If(String.IsNullOrWhiteSpace(storeScope), A("2K3YsdmD2Kkg2KfZhNmF2K7YstmI2YY="), A("2K3YsdmD2Kkg2KfZhNmF2K7YstmI2YY=") & " - " & storeScope.Trim())
                Else
                    Dim itemScope = ""
                    If plan.Entities IsNot Nothing AndAlso plan.Entities.Item IsNot Nothing Then
                        itemScope = If(plan.Entities.Item.Name & "" <> "", plan.Entities.Item.Name, plan.Entities.Item.Text)
                    End If
                    Return If(String.IsNullOrWhiteSpace(itemScope), A("2K3YsdmD2Kkg2KfZhNim2LHZitiz2Kkg2KfZhNi12YbZgSDYp9mE2YXYrdiv2K/YqQ=="), A("2K3YsdmD2Kkg2KfZhNim2LHZitiz2Kkg2YTZhNi12YbZgSDYp9mE2YXYrdiv2K8=") & " - " & itemScope.Trim())
                End If
            Case "top_debtors" : Return A("2KPYudmE2Ykg2KfZhNmF2K/ZitmG2YrZhg==")
            Case "purchase_total" : Return A("2KXYrNmF2KfZhNmKINin2YTZhdi02KrYsdmK2KfYqg==")
            Case "inventory_value" : Return A("2YLZitmF2Kkg2KfZhNmF2K7YstmI2YY=")
            Case "journal_movement_report" : Return U("062D 0631 0643 0627 062A 0020 0642 064A 0648 062F 0020 0645 062D 0627 0633 0628 064A 0629 0020 0645 0641 0635 0644 0629")
            Case "journal_movement_group_report" : Return U("062D 0631 0643 0627 062A 0020 0642 064A 0648 062F 0020 0645 062D 0627 0633 0628 064A 0629 0020 0636 0645 0646 0020 0645 062C 0645 0648 0639 0627 062A 0020 0645 062A 0639 062F 062F 0629")
            Case "receipt_movement_report"
                ' receipt_book_type picks the base title: payment-style values choose one base,
                ' receipt-style values another, and anything else keeps the default. A non-blank
                ' document_type_name is then appended after " - ".
                Dim reportMode = SilaSqlFilterBuilder.GetFilterValue(plan, "receipt_book_type")
                Dim titleBase = A("2KrZgtix2YrYsSDYrdix2YPYqSDYp9mE2KXZiti12KfZhNin2Ko=")
                If String.Equals(reportMode, "payment", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(reportMode, "sarf", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(reportMode, U("0635 0631 0641"), StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(reportMode, U("0635 0631 0641"), StringComparison.OrdinalIgnoreCase) Then
                    titleBase = A("2KrZgtix2YrYsSDYpdmK2LXYp9mE2KfYqiDYr9mB2Lk=")
                ElseIf String.Equals(reportMode, "receipt", StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(reportMode, "qabd", StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(reportMode, U("0642 0628 0636"), StringComparison.OrdinalIgnoreCase) Then
                    titleBase = A("2KrZgtix2YrYsSDYpdmK2LXYp9mE2KfYqiDZgtio2LY=")
                End If

                Dim typeName = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type_name")
                If Not String.IsNullOrWhiteSpace(typeName) Then
                    titleBase &= " - " & typeName.Trim()
                End If
                Return titleBase
            Case Else
                ' Unmatched measures fall back to a title by domain; an unknown domain drops to
                ' the generic title after the outer Select.
                Select Case domain
                    Case "sales" : Return A("2KrZgtix2YrYsSDYp9mE2YXYqNmK2LnYp9iq")
                    Case "purchases" : Return A("2KrZgtix2YrYsSDYp9mE2YXYtNiq2LHZitin2Ko=")
                    Case "items", "inventory" : Return A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgQ==")
                    Case "accounts" : Return A("2KrZgtix2YrYsSDYp9mE2K3Ys9in2KjYp9iq")
                    Case "journals" : Return U("062D 0631 0643 0627 062A 0020 0642 064A 0648 062F 0020 0645 062D 0627 0633 0628 064A")
                    Case "receipts" : Return A("2KrZgtix2YrYsSDYrdix2YPYqSDYp9mE2KXZiti12KfZhNin2Ko=")
                End Select
        End Select

        Return A("2KrZgtix2YrYsSDYudin2YU=")
    End Function

    ''' <summary>
    ''' Delegates to BuildPdfVisibleTitle, which changes only the item list titles and otherwise
    ''' reuses BuildTitle.
    ''' </summary>
    Public Shared Function BuildPdfReportTitle(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Return BuildPdfVisibleTitle(plan)
    End Function

    ''' <summary>
    ''' The result depends on wasTruncated alone: a fixed notice when True and "" when False.
    ''' </summary>
    Public Shared Function BuildPdfReportSubtitle(plan As SilaQueryPlan, rowCount As Integer,
                                                  appliedRowCap As Integer?, wasTruncated As Boolean,
                                                  Optional logContext As SilaAiLogContext = Nothing) As String
        Dim subtitle = ""

        If wasTruncated Then
            subtitle = A("2KrZhSDYqtmC2YTZiti1INin2YTYqtmC2LHZitixINit2LPYqCDYp9mE2K3YryDYp9mE2KLZhdmG")
        End If

        If subtitle = "" Then
            Return ""
        End If

        Return subtitle
    End Function

    ''' <summary>
    ''' Builds the title, replaces it with a fixed fallback when it is blank and the table has
    ''' columns, then passes it on. BuildTelegramReportCaption recomputes BuildTitle and uses the
    ''' passed title only when that result is blank.
    ''' </summary>
    Public Shared Function BuildDocumentCaption(plan As SilaQueryPlan, dt As DataTable) As String
        Dim title = BuildTitle(plan)
        If String.IsNullOrWhiteSpace(title) AndAlso dt IsNot Nothing AndAlso dt.Columns.Count > 0 Then
            title = A("2YbYqtmK2KzYqSDYp9mE2KrZgtix2YrYsQ==")
        End If
        Return BuildTelegramReportCaption(plan, title)
    End Function

    ''' <summary>
    ''' Tries BuildTitle, then the trimmed fallback, then a fixed default, and reduces the result to
    ''' one line through CleanTelegramReportCaption.
    ''' </summary>
    Public Shared Function BuildTelegramReportCaption(plan As SilaQueryPlan, Optional fallbackTitle As String = "") As String
        Dim caption = BuildTitle(plan)
        If String.IsNullOrWhiteSpace(caption) Then
            caption = (fallbackTitle & "").Trim()
        End If
        If String.IsNullOrWhiteSpace(caption) Then
            caption = A("2YbYqtmK2KzYqSDYp9mE2KrZgtix2YrYsQ==")
        End If
        Return CleanTelegramReportCaption(caption)
    End Function

    ''' <summary>
    ''' Returns the trimmed value of the first non-null filter whose field is one of the three
    ''' account group names. A matching filter with an empty value returns "" and ends the search.
    ''' </summary>
    Private Shared Function ExtractAccountGroupScopeFromFilters(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return ""
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            Select Case (filter.Field & "").Trim().ToLowerInvariant()
                Case "account_group", "tree_name_3", "account_tree_level_3"
                    Return (filter.Value & "").Trim()
            End Select
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Reduces text to a one-line caption. After normalization, CRLF becomes " | ", spacing around
    ''' pipes is unified and only the part before the first " | " is kept; label segments and extra
    ''' whitespace are then removed. Example: "Title", CRLF, "second line" becomes "Title | second
    ''' line" and then "Title".
    ''' </summary>
    Public Shared Function CleanTelegramReportCaption(text As String) As String
        Dim value = NormalizeOutgoingText(text)
        If value = "" Then Return ""

        value = value.Replace(ChrW(13) & ChrW(10), " | ")
        value = Regex.Replace(value, "\s*\|\s*", " | ")

        Dim markerIndex = value.IndexOf(" | ", StringComparison.Ordinal)
        ' The cut happens only when the marker is past the first character, so a caption that
        ' begins with a pipe keeps all of its text.
        If markerIndex > 0 Then
            value = value.Substring(0, markerIndex).Trim()
        End If

        ' These patterns remove everything from a "-" or "|" followed by one of three fixed labels
        ' and a colon through the end of the text. After the cut, usually no pipe is left, so the
        ' dash form is what normally matches.
        value = Regex.Replace(value, "\s*[-|]\s*عدد\s+الصفوف\s*:\s*.+$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        value = Regex.Replace(value, "\s*[-|]\s*وقت\s+التنفيذ\s*:\s*.+$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        value = Regex.Replace(value, "\s*[-|]\s*حد\s+الأمان\s*:\s*.+$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        value = Regex.Replace(value, "\s+", " ").Trim()

        Return value
    End Function

    ''' <summary>
    ''' Normalizes, replaces each angle-bracket tag with a space, decodes entities a second time and
    ''' collapses all whitespace, line breaks included, into single spaces. Example:
    ''' "&lt;b&gt;A&lt;/b&gt;&amp;amp;B" becomes "A &amp;B".
    ''' </summary>
    Public Shared Function ToPlainText(text As String) As String
        Dim cleaned = NormalizeOutgoingText(text)
        cleaned = Regex.Replace(cleaned, "<[^>]+>", " ")
        cleaned = WebUtility.HtmlDecode(cleaned)
        Return Regex.Replace(cleaned, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Incoming and outgoing normalization share NormalizeVisibleText, so both directions follow
    ''' the same repair rules.
    ''' </summary>
    Public Shared Function NormalizeIncomingText(text As String, Optional logContext As SilaAiLogContext = Nothing) As String
        Return NormalizeVisibleText(text, logContext)
    End Function

    Public Shared Function NormalizeOutgoingText(text As String, Optional logContext As SilaAiLogContext = Nothing) As String
        Return NormalizeVisibleText(text, logContext)
    End Function

    ''' <summary>
    ''' Decodes a space- or tab-separated list of hexadecimal code points, so "0041 0042" gives
    ''' "AB". Tokens that do not parse as hex are skipped silently, and blank input gives "". Each
    ''' value goes through ChrW, which accepts values only up to FFFF and throws for larger ones.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim value = (hexText & "").Trim()
        If value = "" Then
            Return ""
        End If

        Dim tokens = value.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New StringBuilder()
        For Each token In tokens
            Dim codePoint As Integer
            If Integer.TryParse(token, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codePoint) Then
                builder.Append(ChrW(codePoint))
            End If
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Decodes Base64 into UTF-8 text, so "QUI=" gives "AB". Blank input, or any decoding failure
    ''' such as a length that is not a multiple of four, returns "" instead of throwing.
    ''' </summary>
    Private Shared Function A(base64Text As String) As String
        If String.IsNullOrWhiteSpace(base64Text) Then
            Return ""
        End If

        Try
            Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(base64Text.Trim()))
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Step order matters. Break tags become CRLF before entity decoding, so an encoded
    ''' "&amp;lt;br&amp;gt;" is left as literal text. Non-breaking spaces become plain spaces, and
    ''' mojibake repair then runs on the decoded text. A repair result showing corruption that the
    ''' decoded input lacked is replaced by the trimmed input. When logContext is present, both that
    ''' rejection and any corruption still left are logged with the request id and stage.
    ''' </summary>
    Private Shared Function NormalizeVisibleText(text As String, logContext As SilaAiLogContext) As String
        ' Nothing is treated as "", so callers never get Nothing back.
        Dim value = If(text, "")

        value = value.Replace("<br/>", ChrW(13) & ChrW(10)) _
                     .Replace("<br />", ChrW(13) & ChrW(10)) _
                     .Replace("<br>", ChrW(13) & ChrW(10))
        value = value.Replace(ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10), ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10))

        value = value.Replace(ChrW(160), " ")
        value = WebUtility.HtmlDecode(value)

        Dim repaired = TryRepairArabicMojibake(value, logContext)

        repaired = repaired.Trim()

        If ContainsVisibleArabicCorruption(repaired) AndAlso
           Not ContainsVisibleArabicCorruption(value) Then
            If logContext IsNot Nothing Then
                SilaAiRuntimeLogger.WriteRuntimeEvent(
                    "NORMALIZATION_WARNING",
                    "تم رفض نتيجة تطبيع قد تتلف النص العربي.",
                    New Dictionary(Of String, Object) From {{"request_id", logContext.RequestId}, {"stage", logContext.CurrentStage}, {"reason", "repair_candidate_rejected"}})
            End If
            repaired = value.Trim()
        End If

        If logContext IsNot Nothing AndAlso ContainsVisibleArabicCorruption(repaired) Then
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "NORMALIZATION_WARNING",
                "لا يزال النص يحتوي مؤشرات تلف ترميز بعد التطبيع.",
                New Dictionary(Of String, Object) From {{"request_id", logContext.RequestId}, {"stage", logContext.CurrentStage}, {"reason", "corruption_remaining"}})
        End If

        Return repaired
    End Function

    ''' <summary>
    ''' Returns the text unchanged unless LooksLikeArabicEncodingIssue flags it. Otherwise it starts
    ''' with the input as the best value and accepts a candidate only if it passes
    ''' IsSafeArabicRepairCandidate against the current best and has fewer suspicious pairs, or the
    ''' same count with a higher score. The comparisons are strict, so the input, which is the first
    ''' candidate, cannot replace itself and ties keep the earlier winner.
    ''' </summary>
    Private Shared Function TryRepairArabicMojibake(value As String, logContext As SilaAiLogContext) As String
        If String.IsNullOrEmpty(value) Then
            Return ""
        End If

        If Not LooksLikeArabicEncodingIssue(value) Then
            Return value
        End If

        Dim bestValue = value
        Dim bestScore = ScoreArabicReadability(value)
        Dim bestSuspiciousCount = CountSuspiciousMojibakePairs(value)

        Dim candidates = BuildArabicRepairCandidates(value)
        For Each candidate In candidates
            If String.IsNullOrWhiteSpace(candidate) Then
                Continue For
            End If

            Dim candidateScore = ScoreArabicReadability(candidate)
            Dim candidateSuspiciousCount = CountSuspiciousMojibakePairs(candidate)

            If Not IsSafeArabicRepairCandidate(value, candidate, bestScore, bestSuspiciousCount, candidateScore, candidateSuspiciousCount) Then
                Continue For
            End If

            If candidateSuspiciousCount < bestSuspiciousCount OrElse
               (candidateSuspiciousCount = bestSuspiciousCount AndAlso candidateScore > bestScore) Then
                bestValue = candidate
                bestScore = candidateScore
                bestSuspiciousCount = candidateSuspiciousCount
            End If
        Next

        Return bestValue
    End Function

    ''' <summary>
    ''' Nothing is treated as "", for which the check returns False.
    ''' </summary>
    Public Shared Function DetectMojibakeArabic(text As String) As Boolean
        Return LooksLikeArabicEncodingIssue(If(text, ""))
    End Function

    ''' <summary>
    ''' Visible corruption means a U+FFFD replacement character, a run of three or more question
    ''' marks, or at least two suspicious mojibake tokens; "" and Nothing return False. Example:
    ''' "a??b" passes the question-mark test and "a???b" fails it.
    ''' </summary>
    Public Shared Function ContainsVisibleArabicCorruption(text As String) As Boolean
        Dim value = If(text, "")
        If value = "" Then
            Return False
        End If

        If value.IndexOf("�"c) >= 0 Then
            Return True
        End If
        If Regex.IsMatch(value, "\?{3,}") Then
            Return True
        End If

        Return CountSuspiciousMojibakePairs(value) >= 2
    End Function

    ''' <summary>
    ''' Collects up to 16 distinct non-blank candidates: the input, the known-pair map result, and
    ''' up to three breadth-first rounds. In each round, every value first reached in the previous
    ''' round is re-encoded with code pages 1256 and 1252 and read back as UTF-8. Only unseen values
    ''' are queued, so the rounds add at most 2, 4 and 8 strings.
    ''' </summary>
    Private Shared Function BuildArabicRepairCandidates(value As String) As List(Of String)
        Dim candidates As New List(Of String)()
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        AddCandidate(candidates, seen, value)
        AddCandidate(candidates, seen, ApplyKnownArabicMojibakeMap(value))

        Dim queue As New Queue(Of String)()
        queue.Enqueue(value)

        Dim codePages = New Integer() {1256, 1252}
        For depth = 1 To 3
            ' The loop stops early once a round adds nothing new, since TryDecodeCodePage returns
            ' its input on failure and AddCandidate rejects strings already seen.
            If queue.Count = 0 Then
                Exit For
            End If

            Dim queueLevelCount = queue.Count
            For levelIndex = 1 To queueLevelCount
                Dim baseValue = queue.Dequeue()

                For Each codePage In codePages
                    Dim repaired = TryDecodeCodePage(baseValue, codePage)
                    If AddCandidate(candidates, seen, repaired) Then
                        queue.Enqueue(repaired)
                    End If
                Next
            Next
        Next

        Return candidates
    End Function

    ''' <summary>
    ''' Rejects blank candidates. A candidate that adds a U+FFFD the original lacked returns here
    ''' and must improve a lot: its suspicious count must be below the best count minus 2 and its
    ''' score more than 20 above the best. A best count of 5 therefore allows at most 2, and a best
    ''' count of 2 or less cannot be beaten. Other candidates must add no question-mark damage and
    ''' keep at least 60 percent, rounded down, of the original's U+0600–U+06FF characters once it
    ''' has three or more: 10 requires 6, and 3 requires 1.
    ''' </summary>
    Private Shared Function IsSafeArabicRepairCandidate(original As String, candidate As String, bestScore As Integer,
                                                        bestSuspiciousCount As Integer, candidateScore As Integer,
                                                        candidateSuspiciousCount As Integer) As Boolean
        If String.IsNullOrWhiteSpace(candidate) Then
            Return False
        End If

        Dim replacementChar = "�"c
        If candidate.IndexOf(replacementChar) >= 0 AndAlso (original & "").IndexOf(replacementChar) < 0 Then
            Return candidateSuspiciousCount < Math.Max(0, bestSuspiciousCount - 2) AndAlso
                   candidateScore > bestScore + 20
        End If

        If IntroducesQuestionMarkDamage(original, candidate) Then
            Return False
        End If

        Dim originalArabicLetters = CountArabicLetters(original)
        If originalArabicLetters >= 3 AndAlso CountArabicLetters(candidate) < Math.Max(1, CInt(Math.Floor(originalArabicLetters * 0.6))) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Replaces each known two-character mojibake pair with a single character and deletes two
    ''' fixed marker sequences. It then collapses all whitespace, line breaks included, to single
    ''' spaces and trims, so this candidate is always one line.
    ''' </summary>
    Private Shared Function ApplyKnownArabicMojibakeMap(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            ' Blank input is returned as is, with Nothing becoming "".
            Return If(value, "")
        End If

        Dim repaired = value
        Dim replacements As New Dictionary(Of String, String)(StringComparer.Ordinal)

        AddMojibakeReplacement(replacements, U("0637 00A7"), U("0627"))
        AddMojibakeReplacement(replacements, U("0637 00A3"), U("0623"))
        AddMojibakeReplacement(replacements, U("0637 00A5"), U("0625"))
        AddMojibakeReplacement(replacements, U("0637 00A8"), U("0628"))
        AddMojibakeReplacement(replacements, U("0637 06BE"), U("062A"))
        AddMojibakeReplacement(replacements, U("0637 00A9"), U("0629"))
        AddMojibakeReplacement(replacements, U("0637 00B1"), U("0631"))
        AddMojibakeReplacement(replacements, U("0637 00B3"), U("0633"))
        AddMojibakeReplacement(replacements, U("0637 00B4"), U("0634"))
        AddMojibakeReplacement(replacements, U("0637 00B5"), U("0635"))
        AddMojibakeReplacement(replacements, U("0637 00B6"), U("0636"))
        AddMojibakeReplacement(replacements, U("0637 00B7"), U("0637"))
        AddMojibakeReplacement(replacements, U("0637 00B8"), U("0638"))
        AddMojibakeReplacement(replacements, U("0637 00B9"), U("0639"))
        AddMojibakeReplacement(replacements, U("0637 00BA"), U("063A"))
        AddMojibakeReplacement(replacements, U("0638 0081"), U("0641"))
        AddMojibakeReplacement(replacements, U("0638 201A"), U("0642"))
        AddMojibakeReplacement(replacements, U("0638 0192"), U("0643"))
        AddMojibakeReplacement(replacements, U("0638 201E"), U("0644"))
        AddMojibakeReplacement(replacements, U("0638 2026"), U("0645"))
        AddMojibakeReplacement(replacements, U("0638 2020"), U("0646"))
        AddMojibakeReplacement(replacements, U("0638 2021"), U("0647"))
        AddMojibakeReplacement(replacements, U("0638 02C6"), U("0648"))
        AddMojibakeReplacement(replacements, U("0638 2030"), U("0649"))
        AddMojibakeReplacement(replacements, U("0638 0679"), U("064A"))
        AddMojibakeReplacement(replacements, "ï»؟", "")
        AddMojibakeReplacement(replacements, "ï»", "")

        For Each pair In replacements
            repaired = repaired.Replace(pair.Key, pair.Value)
        Next

        repaired = Regex.Replace(repaired, "\s+", " ").Trim()
        Return repaired
    End Function

    ''' <summary>
    ''' A null dictionary or an empty key is ignored. A repeated key overwrites the earlier value,
    ''' and a Nothing value becomes "", which deletes the key text when applied.
    ''' </summary>
    Private Shared Sub AddMojibakeReplacement(replacements As IDictionary(Of String, String), key As String, value As String)
        If replacements Is Nothing Then Return
        Dim sourceKey = If(key, "")
        If sourceKey = "" Then Return
        replacements(sourceKey) = If(value, "")
    End Sub

    ''' <summary>
    ''' Adds only non-blank strings not already in seen and reports whether it did;
    ''' BuildArabicRepairCandidates uses the True result to decide what to queue for the next round.
    ''' </summary>
    Private Shared Function AddCandidate(candidates As IList(Of String), seen As ISet(Of String), candidate As String) As Boolean
        If String.IsNullOrWhiteSpace(candidate) OrElse seen.Contains(candidate) Then
            Return False
        End If

        seen.Add(candidate)
        candidates.Add(candidate)
        Return True
    End Function

    ''' <summary>
    ''' Re-encodes the string with the given code page and reads the bytes as UTF-8, which undoes
    ''' UTF-8 text that was wrongly read in that code page. Byte sequences that are not valid UTF-8
    ''' become U+FFFD, which the scoring penalizes. The input is returned instead when encoding
    ''' throws, when the result adds question-mark damage, or when it loses more than 40 percent of
    ''' the U+0600–U+06FF characters.
    ''' </summary>
    Private Shared Function TryDecodeCodePage(value As String, codePage As Integer) As String
        Try
            Dim bytes = Encoding.GetEncoding(codePage).GetBytes(value)
            Dim decoded = Encoding.UTF8.GetString(bytes)
            If IntroducesQuestionMarkDamage(value, decoded) Then
                Return value
            End If

            Dim originalArabicLetters = CountArabicLetters(value)
            If originalArabicLetters >= 3 AndAlso CountArabicLetters(decoded) < Math.Max(1, CInt(Math.Floor(originalArabicLetters * 0.6))) Then
                Return value
            End If

            Return decoded
        Catch
            Return value
        End Try
    End Function

    ''' <summary>
    ''' Flags text that contains any of five Latin-1 marker strings, which also appear in
    ''' GetKnownMojibakeTokens, or at least two known pair occurrences; blank text is never flagged.
    ''' This only decides whether repair is tried; the candidate checks decide whether anything
    ''' changes.
    ''' </summary>
    Private Shared Function LooksLikeArabicEncodingIssue(value As String) As Boolean
        If String.IsNullOrWhiteSpace(value) Then
            Return False
        End If

        If value.Contains("â€") OrElse value.Contains("Ã") OrElse value.Contains("Â") OrElse
           value.Contains("Ø") OrElse value.Contains("Ù") Then
            Return True
        End If

        Return CountSuspiciousMojibakePairs(value) >= 2
    End Function

    ''' <summary>
    ''' Each character scores +3 in U+0600–U+06FF, −80 for U+FFFD, −25 for "?", +1 for other
    ''' letters, digits and whitespace, and 0 for other symbols. Then each suspicious token present
    ''' costs 12, each pair occurrence 9 and each question-mark damage unit 40, and each expected
    ''' phrase present adds 14. Example: "ab ?" starts at 1+1+1−25 = −22. Empty input scores
    ''' Integer.MinValue so it never wins.
    ''' </summary>
    Private Shared Function ScoreArabicReadability(value As String) As Integer
        If String.IsNullOrEmpty(value) Then
            Return Integer.MinValue
        End If

        Dim score = 0
        For Each ch In value
            Select Case AscW(ch)
                Case 1536 To 1791
                    score += 3
                Case &HFFFD
                    score -= 80
                Case Else
                    If ch = "?"c Then
                        score -= 25
                    ElseIf Char.IsLetterOrDigit(ch) Then
                        score += 1
                    ElseIf Char.IsWhiteSpace(ch) Then
                        score += 1
                    End If
            End Select
        Next

        ' Only the presence of each token counts here; repeated occurrences are penalized
        ' separately through CountSuspiciousMojibakePairs.
        Dim suspiciousTokens = New String() {"â€", "Ã", "Â", "Ø", "Ù", "ط§", "ط¹", "ظ„", "ظٹ"}
        For Each token In suspiciousTokens
            If value.Contains(token) Then
                score -= 12
            End If
        Next

        score -= CountSuspiciousMojibakePairs(value) * 9
        score -= CountQuestionMarkDamage(value) * 40

        Dim expectedTokens = New String() {
            U("0627 0644"), U("0623 0635 0646 0627 0641"), U("0627 0644 0625 0644 063A 0627 0621"), U("0627 0644 0625 064A 0631 0627 062F 0627 062A"),
            U("0627 0644 0645 062E 0632 0648 0646"), U("0627 0644 0623 0635 0646 0627 0641"), U("0627 0644 0645 0633 062A 062E 062F 0645"), U("0627 0644 0637 0644 0628 0627 062A"),
            U("0627 0644 0645 0648 0631 062F 064A 0646"), U("0622 062E 0631 0020 0633 0646 0629"), U("0627 0644 0645 0648 0642 0641"), U("0627 0644 0631 0635 064A 062F"),
            U("0645 0639 0644 0642 0629"), U("0627 0644 0635 0646 0641"), U("0627 0644 0641 0626 0629"), U("0627 0644 0633 0639 0631"),
            U("0635 0646 0641"), U("0627 0644 0648 062D 062F 0629"), U("0645 0631 0643 0632"), U("0639 0631 0636 0020 062A"),
            U("0627 0644 0645 062E 0632 0648 0646 0020 0627 0644 062D 0627 0644 064A")
        }
        For Each token In expectedTokens
            If value.Contains(token) Then
                score += 14
            End If
        Next

        Return score
    End Function

    ''' <summary>
    ''' Reports new damage only when the damage score rises and either the candidate has more than
    ''' one extra "?" or the original had no damage. Example: "a?b" to "a??b" (damage 0 to 2)
    ''' returns True by the last rule. "x??" to "x?? ?" (damage 2 to 3, one extra mark) returns
    ''' False.
    ''' </summary>
    Private Shared Function IntroducesQuestionMarkDamage(original As String, candidate As String) As Boolean
        Dim originalDamage = CountQuestionMarkDamage(original)
        Dim candidateDamage = CountQuestionMarkDamage(candidate)
        If candidateDamage <= originalDamage Then
            Return False
        End If

        Dim originalQuestionMarks = CountQuestionMarks(original)
        Dim candidateQuestionMarks = CountQuestionMarks(candidate)
        If candidateQuestionMarks > originalQuestionMarks + 1 Then
            Return True
        End If

        Return candidateDamage > 0 AndAlso originalDamage = 0
    End Function

    ''' <summary>
    ''' Each run of two or more "?" weighs 2 and each "?" separated from the next by whitespace
    ''' weighs 1, matched without overlap. Example: "?? ? ?" scores 2 for the run plus 1 for the "?
    ''' ?" that follows it, so 3.
    ''' </summary>
    Private Shared Function CountQuestionMarkDamage(value As String) As Integer
        If String.IsNullOrEmpty(value) Then
            Return 0
        End If

        Return Regex.Matches(value, "\?{2,}").Count * 2 + Regex.Matches(value, "\?\s+\?").Count
    End Function

    Private Shared Function CountQuestionMarks(value As String) As Integer
        If String.IsNullOrEmpty(value) Then
            Return 0
        End If

        Return Regex.Matches(value, "\?").Count
    End Function

    ''' <summary>
    ''' Counts UTF-16 units in U+0600–U+06FF, the range the scoring rewards. The known pair tokens
    ''' begin with characters in this range, so mis-decoded text is counted as well.
    ''' </summary>
    Private Shared Function CountArabicLetters(value As String) As Integer
        If String.IsNullOrEmpty(value) Then
            Return 0
        End If

        Dim count = 0
        For Each ch In value
            Dim codePoint = AscW(ch)
            If codePoint >= 1536 AndAlso codePoint <= 1791 Then
                count += 1
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' Sums the non-overlapping occurrences of each token from GetKnownMojibakeTokens, each
    ''' searched on its own, plus one per run of U+FFFD. Example: "ÃÃ" counts 2, and three U+FFFD in
    ''' a row count 1.
    ''' </summary>
    Private Shared Function CountSuspiciousMojibakePairs(value As String) As Integer
        If String.IsNullOrWhiteSpace(value) Then
            Return 0
        End If

        Dim count = 0
        For Each token In GetKnownMojibakeTokens()
            If token <> "" Then
                count += Regex.Matches(value, Regex.Escape(token)).Count
            End If
        Next
        count += Regex.Matches(value, "�{1,}").Count

        Return count
    End Function

    ''' <summary>
    ''' The pair entries repeat the keys of ApplyKnownArabicMojibakeMap, so detection and repair
    ''' recognize the same sequences; a new array is built on every call.
    ''' </summary>
    Private Shared Function GetKnownMojibakeTokens() As String()
        Return New String() {
            "â€",
            "Ã",
            "Â",
            "Ø",
            "Ù",
            U("0637 00A7"),
            U("0637 00A3"),
            U("0637 00A5"),
            U("0637 00A8"),
            U("0637 06BE"),
            U("0637 00A9"),
            U("0637 00B1"),
            U("0637 00B3"),
            U("0637 00B4"),
            U("0637 00B5"),
            U("0637 00B6"),
            U("0637 00B7"),
            U("0637 00B8"),
            U("0637 00B9"),
            U("0637 00BA"),
            U("0638 0081"),
            U("0638 201A"),
            U("0638 0192"),
            U("0638 201E"),
            U("0638 2026"),
            U("0638 2020"),
            U("0638 2021"),
            U("0638 02C6"),
            U("0638 2030"),
            U("0638 0679"),
            "ï»"
        }
    End Function

    ''' <summary>
    ''' Returns exactly what NormalizeOutgoingText produces for the input.
    ''' </summary>
    Public Shared Function NormalizeHtml(htmlText As String) As String
        Return NormalizeOutgoingText(htmlText)
    End Function

    ''' <summary>
    ''' Returns exactly what NormalizeOutgoingText produces for the value.
    ''' </summary>
    Public Shared Function Html(value As String) As String
        Return NormalizeOutgoingText(value)
    End Function

    ''' <summary>
    ''' Null and DBNull render as "-". Dates, including non-numeric strings that DateTime.TryParse
    ''' accepts, render as yyyy-MM-dd. Numbers follow ResolveNumericRule, and anything else becomes
    ''' normalized, trimmed text. The numeric guard in TryGetDateValue keeps a string such as "12.5"
    ''' out of the date path even though dates are tested first.
    ''' </summary>
    Public Shared Function FormatCellValue(plan As SilaQueryPlan, columnName As String, value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return "-"
        End If

        Dim dateValue As DateTime
        If TryGetDateValue(value, dateValue) Then
            Return dateValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If

        Dim decimalValue As Decimal
        If TryGetDecimalValue(value, decimalValue) Then
            Dim numericRule = ResolveNumericRule(plan, columnName, value, decimalValue)
            ' The money_2dp rule and any unrecognized rule share the two-decimal default.
            Select Case numericRule
                Case "identifier_integer", "count_integer"
                    Return FormatIdentifierValue(decimalValue)
                Case "quantity_3dp"
                    Return FormatQuantityValue(decimalValue, 3)
                Case "money_3dp"
                    Return FormatMoneyValue(decimalValue, 3)
                Case Else
                    Return FormatMoneyValue(decimalValue, 2)
            End Select
        End If

        Return NormalizeOutgoingText(Convert.ToString(value, CultureInfo.InvariantCulture)).Trim()
    End Function

    ''' <summary>
    ''' Truncates toward zero with no grouping, so 1234.9 gives "1234" and −3.7 gives "-3";
    ''' non-numeric values fall back to normalized text.
    ''' </summary>
    Public Shared Function FormatIdentifierValue(value As Object) As String
        Dim decimalValue As Decimal
        If TryGetDecimalValue(value, decimalValue) Then
            Return Decimal.Truncate(decimalValue).ToString("0", CultureInfo.InvariantCulture)
        End If
        Return NormalizeOutgoingText(Convert.ToString(value, CultureInfo.InvariantCulture)).Trim()
    End Function

    ''' <summary>
    ''' Uses invariant "N" formatting with grouping, so 1234.5 at scale 3 gives "1,234.500"; a
    ''' negative scale is treated as 0.
    ''' </summary>
    Public Shared Function FormatQuantityValue(value As Object, Optional scale As Integer = 3) As String
        Dim decimalValue As Decimal
        If TryGetDecimalValue(value, decimalValue) Then
            Return decimalValue.ToString("N" & Math.Max(0, scale).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        End If
        Return NormalizeOutgoingText(Convert.ToString(value, CultureInfo.InvariantCulture)).Trim()
    End Function

    ''' <summary>
    ''' Formats like FormatQuantityValue but defaults to two decimals, so 1234.5 gives "1,234.50".
    ''' </summary>
    Public Shared Function FormatMoneyValue(value As Object, Optional scale As Integer = 2) As String
        Dim decimalValue As Decimal
        If TryGetDecimalValue(value, decimalValue) Then
            Return decimalValue.ToString("N" & Math.Max(0, scale).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        End If
        Return NormalizeOutgoingText(Convert.ToString(value, CultureInfo.InvariantCulture)).Trim()
    End Function

    Public Shared Sub LogNumericFormatRules(plan As SilaQueryPlan, dt As DataTable, logContext As SilaAiLogContext,
                                            Optional sourceName As String = "")
        If logContext Is Nothing OrElse dt Is Nothing OrElse dt.Columns.Count = 0 Then
            Return
        End If

        Dim observations As New List(Of Dictionary(Of String, Object))()
        For Each column As DataColumn In dt.Columns
            If column Is Nothing Then Continue For

            Dim sampleValue = FindFirstNonNullValue(dt, column)
            If sampleValue Is Nothing OrElse sampleValue Is DBNull.Value Then
                Continue For
            End If

            Dim decimalValue As Decimal
            If Not TryGetDecimalValue(sampleValue, decimalValue) Then
                Continue For
            End If

            observations.Add(New Dictionary(Of String, Object) From {
                {"column_name", column.ColumnName},
                {"rule", ResolveNumericRule(plan, column.ColumnName, sampleValue, decimalValue)}
            })
        Next

        If observations.Count = 0 Then
            Return
        End If
    End Sub

    ''' <summary>
    ''' Expects the single row and single column that the "scalar" shape guarantees, and writes the
    ''' title, CRLF, then the formatted value.
    ''' </summary>
    Private Shared Function BuildScalarText(plan As SilaQueryPlan, dt As DataTable) As String
        Dim title = BuildTitle(plan)
        Dim valueText = FormatCellValue(plan, dt.Columns(0).ColumnName, dt.Rows(0)(0))
        Return NormalizeOutgoingText(title & vbCrLf & valueText)
    End Function

    ''' <summary>
    ''' Writes one "ColumnName: value" line per column under the title, using the raw column name as
    ''' the label.
    ''' </summary>
    Private Shared Function BuildSingleRowText(plan As SilaQueryPlan, dt As DataTable) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(BuildTitle(plan))
        For Each column As DataColumn In dt.Columns
            builder.AppendLine(column.ColumnName & ": " & FormatCellValue(plan, column.ColumnName, dt.Rows(0)(column)))
        Next
        Return NormalizeOutgoingText(builder.ToString())
    End Function

    ''' <summary>
    ''' Writes the title, a row-count line, a header and up to previewRows rows, each header and
    ''' cell cut to 18 characters and joined with " | ". When rows remain, a closing line gives how
    ''' many: 120 rows previewed at 20 ends with "... 100" and a fixed suffix.
    ''' </summary>
    Private Shared Function BuildTablePreview(plan As SilaQueryPlan, dt As DataTable, previewRows As Integer) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(BuildTitle(plan))
        builder.AppendLine(U("0639 062F 062F 0020 0627 0644 0635 0641 0648 0641") & ": " & FormatIdentifierValue(dt.Rows.Count))

        Dim headerParts As New List(Of String)()
        For Each column As DataColumn In dt.Columns
            headerParts.Add(ShortText(column.ColumnName, 18))
        Next
        builder.AppendLine(String.Join(" | ", headerParts.ToArray()))

        ' The loop bound also clamps previewRows to the real count, so a larger value cannot read
        ' past the last row.
        For rowIndex As Integer = 0 To Math.Min(previewRows, dt.Rows.Count) - 1
            Dim rowParts As New List(Of String)()
            For Each column As DataColumn In dt.Columns
                rowParts.Add(ShortText(FormatCellValue(plan, column.ColumnName, dt.Rows(rowIndex)(column)), 18))
            Next
            builder.AppendLine(String.Join(" | ", rowParts.ToArray()))
        Next

        If dt.Rows.Count > previewRows Then
            builder.AppendLine("... " & FormatIdentifierValue(dt.Rows.Count - previewRows) & " " & U("0635 0641 0648 0641 0020 0625 0636 0627 0641 064A 0629"))
        End If

        Return NormalizeOutgoingText(builder.ToString())
    End Function

    ''' <summary>
    ''' Estimates the single-row text as each column name plus its formatted value plus 4
    ''' characters; a null row or column set returns Integer.MaxValue so Classify treats it as too
    ''' long. Values are formatted with no plan, so plan-specific numeric rules do not affect the
    ''' estimate.
    ''' </summary>
    Private Shared Function EstimateRowLength(row As DataRow, columns As DataColumnCollection) As Integer
        If row Is Nothing OrElse columns Is Nothing Then Return Integer.MaxValue
        Dim total = 0
        For Each column As DataColumn In columns
            total += (column.ColumnName & "").Length
            total += FormatCellValue(Nothing, column.ColumnName, row(column)).Length
            total += 4
        Next
        Return total
    End Function

    ''' <summary>
    ''' Picks a format rule from the normalized, lower-cased column name and the plan, and the first
    ''' match wins. The order is identifier, count and quantity names, then account statement debit,
    ''' credit and balance, account statement money, journal money, receipt amounts, invoice totals
    ''' and generic money names. After those come the measure defaults, then whole values as counts
    ''' and everything else as two-decimal money. Examples: "itemid" is identifier_integer; "total"
    ''' is money_3dp in invoices but money_2dp in sales; an unmatched column holding 5 is
    ''' count_integer and one holding 5.25 is money_2dp.
    ''' </summary>
    Private Shared Function ResolveNumericRule(plan As SilaQueryPlan, columnName As String, value As Object, decimalValue As Decimal) As String
        Dim normalizedColumn = VelratoCanonicalTerms.NormalizeArabic(columnName & "").ToLowerInvariant()
        Dim measure = (If(plan IsNot Nothing, plan.Measure & "", "")).Trim().ToLowerInvariant()
        Dim domain = (If(plan IsNot Nothing, plan.Domain & "", "")).Trim().ToLowerInvariant()
        If IsIdentifierColumn(normalizedColumn) Then Return "identifier_integer"
        If IsCountColumn(normalizedColumn) Then Return "count_integer"
        If IsQuantityColumn(normalizedColumn) Then Return "quantity_3dp"

        If normalizedColumn.Contains(U("0627 0644 0631 0635 064A 062F")) Then
            If domain = "accounts" OrElse
               measure = "account_balance" OrElse
               measure = "account_statement" OrElse
               measure = "account_statement_with_items" OrElse
               measure = "debtor_customers" OrElse
               measure = "top_debtors" Then
                Return If(domain = "accounts" AndAlso (measure = "account_statement" OrElse measure = "account_statement_with_items"),
                          "money_3dp",
                          "money_2dp")
            End If
            Return "quantity_3dp"
        End If

        ' Account statements treat debit, credit and balance names, English or the two code-point
        ' tokens, as three-decimal money.
        If domain = "accounts" AndAlso (measure = "account_statement" OrElse measure = "account_statement_with_items") AndAlso
           (normalizedColumn.Contains(U("0645 062F 064A 0646")) OrElse
            normalizedColumn.Contains(U("062F 0627 0626 0646")) OrElse
            normalizedColumn.Contains("debit") OrElse
            normalizedColumn.Contains("credit") OrElse
            normalizedColumn.Contains("balance")) Then
            Return "money_3dp"
        End If

        If domain = "accounts" AndAlso (measure = "account_statement" OrElse measure = "account_statement_with_items") AndAlso
           IsMoneyColumn(normalizedColumn) Then
            Return "money_3dp"
        End If

        ' Journal movement measures widen money detection with extra tokens; two of them end in a
        ' space, so they match only when another word follows.
        If domain = "journals" AndAlso IsJournalMovementMeasure(measure) AndAlso
           (IsMoneyColumn(normalizedColumn) OrElse
            normalizedColumn.Contains(U("0627 0644 062F 0627 0626 0646 0020")) OrElse
            normalizedColumn.Contains(U("0627 0644 0645 062F 064A 0646 0020")) OrElse
            normalizedColumn.Contains(U("0627 0644 0635 0627 0641 064A")) OrElse
            normalizedColumn.Contains(U("0627 0644 0641 0631 0642")) OrElse
            normalizedColumn.Contains(U("0627 0644 0631 0635 064A 062F"))) Then
            Return "money_3dp"
        End If

        ' Receipts and invoices match fixed Arabic words or English words anywhere in the column
        ' name, so "net" also matches longer names that contain it.
        If domain = "receipts" AndAlso
           (normalizedColumn.Contains("القيمة") OrElse normalizedColumn.Contains("الخصم") OrElse normalizedColumn.Contains("amount") OrElse normalizedColumn.Contains("discount")) Then
            Return "money_3dp"
        End If

        If domain = "invoices" AndAlso
           (normalizedColumn.Contains("الإجمالي") OrElse normalizedColumn.Contains("الاجمالي") OrElse
            normalizedColumn.Contains("الخصم") OrElse normalizedColumn.Contains("الصافي") OrElse
            normalizedColumn.Contains("المدفوع") OrElse normalizedColumn.Contains("الربح") OrElse
            normalizedColumn.Contains("المندوب") OrElse normalizedColumn.Contains("total") OrElse
            normalizedColumn.Contains("discount") OrElse normalizedColumn.Contains("net") OrElse
            normalizedColumn.Contains("paid") OrElse normalizedColumn.Contains("profit")) Then
            Return "money_3dp"
        End If

        If IsMoneyColumn(normalizedColumn) Then
            Return "money_2dp"
        End If

        ' Measure defaults apply only to columns that no name rule recognized.
        Select Case measure
            Case "item_count", "sales_invoice_count"
                Return "count_integer"
            Case "item_balance", "item_movement"
                Return "quantity_3dp"
            Case "total_sales_value", "item_price", "purchase_total", "inventory_value", "account_balance"
                Return "money_2dp"
        End Select

        ' As a last resort, whole values count as integers, so 10.00 in an unnamed column prints
        ' as "10".
        If IsIntegralValue(value, decimalValue) Then Return "count_integer"
        Return "money_2dp"
    End Function

    ''' <summary>
    ''' Nothing becomes "" and returns False.
    ''' </summary>
    Private Shared Function IsJournalMovementMeasure(measure As String) As Boolean
        Dim value = (measure & "").Trim()
        Return String.Equals(value, "journal_movement_report", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(value, "journal_movement_group_report", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Describes only the first filter, in plan order, whose field it recognizes, with thresholds
    ''' formatted by kind through FormatComparisonValue. A reorder_needed filter counts only when
    ''' its value is "true"; otherwise the search moves on to later filters. The result is "" when
    ''' nothing matched.
    ''' </summary>
    Private Shared Function DescribePrimaryFilter(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return ""
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            Select Case (filter.Field & "").Trim().ToLowerInvariant()
                Case "item_name"
                    Return U("0627 0633 0645 0020 0627 0644 0635 0646 0641") & " " & DescribeOperator(filter.Operator) & " " & NormalizeOutgoingText(filter.Value)
                Case "item_group"
                    Return U("0645 062C 0645 0648 0639 0629") & " " & NormalizeOutgoingText(filter.Value)
                Case "item_category"
                    Return U("0627 0644 0641 0626 0629") & " " & NormalizeOutgoingText(filter.Value)
                Case "item_classification"
                    Return U("0627 0644 062A 0635 0646 064A 0641") & " " & NormalizeOutgoingText(filter.Value)
                Case "item_balance", "item_melsavel", "stock_qty", "stock_balance"
                    Return U("0627 0644 0631 0635 064A 062F") & " " & DescribeOperator(filter.Operator) & " " & FormatComparisonValue(filter.Value, "quantity")
                Case "item_price"
                    Return U("0627 0644 0633 0639 0631") & " " & DescribeOperator(filter.Operator) & " " & FormatComparisonValue(filter.Value, "money")
                Case "item_cost"
                    Return U("0627 0644 062A 0643 0644 0641 0629") & " " & DescribeOperator(filter.Operator) & " " & FormatComparisonValue(filter.Value, "money")
                Case "item_id"
                    Return U("0631 0642 0645 0020 0627 0644 0635 0646 0641") & " " & DescribeOperator(filter.Operator) & " " & FormatComparisonValue(filter.Value, "identifier")
                Case "reorder_needed"
                    If String.Equals(filter.Value & "", "true", StringComparison.OrdinalIgnoreCase) Then
                        Return U("0627 0644 0635 0646 0641 0020 0627 0644 0645 0637 0644 0648 0628 0020 0637 0644 0628 0647")
                    End If
            End Select
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Item list reports are list_report plans in the items or inventory domain; BuildTitle and
    ''' BuildPdfVisibleTitle repeat the same test inline.
    ''' </summary>
    Private Shared Function IsItemListReport(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim domain = (plan.Domain & "").Trim().ToLowerInvariant()
        Return (plan.QueryShape & "").Trim().ToLowerInvariant() = "list_report" AndAlso
               (domain = "items" OrElse domain = "inventory")
    End Function

    ''' <summary>
    ''' Unlike DescribePrimaryFilter, every recognized filter adds a part, and item names are shown
    ''' as all their expanded terms when expansion gives more than one. Duplicate parts are dropped
    ''' case-insensitively, keeping the first, and "" is returned when no filter matched.
    ''' </summary>
    Private Shared Function BuildItemListFilterSummary(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return ""

        Dim parts As New List(Of String)()
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            Select Case (filter.Field & "").Trim().ToLowerInvariant()
                Case "item_name"
                    Dim names As List(Of String) = SilaBusinessRules.ExpandItemNameSearchTerms(filter.Value)
                    If names.Count > 1 Then
                        parts.Add(U("0627 0633 0645 0020 0627 0644 0635 0646 0641") & " " & DescribeOperator(filter.Operator) & " " & String.Join(" / ", names.ToArray()))
                    Else
                        parts.Add(U("0627 0633 0645 0020 0627 0644 0635 0646 0641") & " " & DescribeOperator(filter.Operator) & " " & NormalizeOutgoingText(filter.Value))
                    End If
                Case "item_balance", "item_melsavel", "stock_qty", "stock_balance"
                    parts.Add(U("0627 0644 0631 0635 064A 062F") & " " & DescribeOperator(filter.Operator) & " " & FormatComparisonValue(filter.Value, "quantity"))
                Case "item_group"
                    parts.Add(U("0627 0644 0645 062C 0645 0648 0639 0629") & " = " & NormalizeOutgoingText(filter.Value))
                Case "item_category"
                    parts.Add(U("0627 0644 0641 0626 0629") & " = " & NormalizeOutgoingText(filter.Value))
                Case "item_classification"
                    parts.Add(U("0627 0644 062A 0635 0646 064A 0641") & " = " & NormalizeOutgoingText(filter.Value))
                Case "item_price"
                    parts.Add(U("0627 0644 0633 0639 0631") & " " & DescribeOperator(filter.Operator) & " " & FormatComparisonValue(filter.Value, "money"))
                Case "item_cost"
                    parts.Add(U("0627 0644 062A 0643 0644 0641 0629") & " " & DescribeOperator(filter.Operator) & " " & FormatComparisonValue(filter.Value, "money"))
            End Select
        Next

        Return String.Join(U("060C 0020"), parts.Distinct(StringComparer.OrdinalIgnoreCase).ToArray())
    End Function

    ''' <summary>
    ''' Only the first item_name filter is used; an empty list is returned when the plan has none.
    ''' </summary>
    Private Shared Function GetItemNameSearchTerms(plan As SilaQueryPlan) As List(Of String)
        Dim terms As New List(Of String)()
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return terms

        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            If String.Equals(filter.Field & "", "item_name", StringComparison.OrdinalIgnoreCase) Then
                terms = SilaBusinessRules.ExpandItemNameSearchTerms(filter.Value)
                Exit For
            End If
        Next

        Return terms
    End Function

    ''' <summary>
    ''' Looks up at most five items that are not deleted and whose name contains any search term,
    ''' ordered by name. Each is formatted as "id - name | label: balance" with three decimals, so
    ''' id 17 with balance 2.5 ends in ": 2.500". Blank terms are skipped and no query runs when
    ''' none remain. An exception ends the lookup and keeps the suggestions already added.
    ''' </summary>
    Private Shared Function BuildItemListFallbackSuggestions(plan As SilaQueryPlan, logContext As SilaAiLogContext) As List(Of String)
        Dim suggestions As New List(Of String)()
        Dim searchTerms = GetItemNameSearchTerms(plan)
        If searchTerms.Count = 0 Then
            Return suggestions
        End If

        Try
            Dim whereParts As New List(Of String)()
            For Each term In searchTerms
                If Not String.IsNullOrWhiteSpace(term) Then
                    whereParts.Add("i.ItemName LIKE " & BuildItemNameLikePattern(term.Trim()))
                End If
            Next

            If whereParts.Count = 0 Then
                Return suggestions
            End If

            ' The LIKE clauses are ORed, so an item matching any one term qualifies.
            Dim dt = SilaSqlExecutor.Execute(
                "SELECT TOP 5" & vbCrLf &
                "    i.ItemID," & vbCrLf &
                "    i.ItemName," & vbCrLf &
                "    CAST(ISNULL(i.ItemMelsavel, 0) AS DECIMAL(38,3)) AS ItemMelsavel" & vbCrLf &
                "FROM TblItem i" & vbCrLf &
                "WHERE ISNULL(i.Del, 0) <> 1" & vbCrLf &
                "  AND (" & String.Join(" OR ", whereParts.ToArray()) & ")" & vbCrLf &
                "ORDER BY i.ItemName ASC",
                logContext)

            If dt Is Nothing Then
                Return suggestions
            End If

            For Each row As DataRow In dt.Rows
                Dim itemId = Convert.ToString(row("ItemID"), CultureInfo.InvariantCulture)
                Dim itemName = Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture)
                Dim itemMelsavel = Convert.ToDecimal(row("ItemMelsavel"), CultureInfo.InvariantCulture).ToString("N3", CultureInfo.InvariantCulture)
                suggestions.Add(itemId & " - " & NormalizeOutgoingText(itemName) & " | " & U("0627 0644 0631 0635 064A 062F") & ": " & itemMelsavel)
            Next
        Catch ex As Exception
        End Try

        Return suggestions
    End Function

    ''' <summary>
    ''' Builds an N-prefixed LIKE literal with % at both ends. The term is split on apostrophes,
    ''' each piece goes through EscapeSqlLikeValue, and the pieces are rejoined around NCHAR(39), so
    ''' the apostrophe reaches the pattern as a character rather than a quote. Example: O'Neil, with
    ''' pieces left unchanged by the escape, gives N'%O' + NCHAR(39) + N'Neil%'.
    ''' </summary>
    Private Shared Function BuildItemNameLikePattern(term As String) As String
        Dim escapedPieces As New List(Of String)()
        For Each piece In (term & "").Split("'"c)
            escapedPieces.Add(VelratoCanonicalTerms.EscapeSqlLikeValue(piece))
        Next
        Return "N'%" & String.Join("' + NCHAR(39) + N'", escapedPieces.ToArray()) & "%'"
    End Function

    ''' <summary>
    ''' PDF titles follow BuildTitle except for item and inventory list reports. For those, the
    ''' primary filter is used when present; otherwise item_balance has its own title and other
    ''' measures get a general list title. A Nothing plan goes to BuildTitle, which returns its
    ''' default.
    ''' </summary>
    Private Shared Function BuildPdfVisibleTitle(plan As SilaQueryPlan) As String
        If plan Is Nothing Then Return BuildTitle(plan)

        Dim domain = (plan.Domain & "").Trim().ToLowerInvariant()
        Dim measure = (plan.Measure & "").Trim().ToLowerInvariant()
        Dim queryShape = (plan.QueryShape & "").Trim().ToLowerInvariant()

        If measure = "inventory_value_report" Then
            Return BuildInventoryValueReportTitle(plan)
        End If

        If queryShape = "list_report" AndAlso (domain = "items" OrElse domain = "inventory") Then
            Dim primary = DescribePrimaryFilter(plan)
            If primary <> "" Then
                If primary.StartsWith(A("2KfZhNix2LXZitiv") & " ", StringComparison.OrdinalIgnoreCase) OrElse
                   primary.StartsWith(A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgSDYrdiz2Kg") & " ", StringComparison.OrdinalIgnoreCase) Then
                    Return A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgSDYrdiz2Kg=") & " " & primary
                End If
                Return A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgSDYrdiz2Kg=") & " " & primary
            End If

            If measure = "item_balance" Then
                Return A("2KPYsdi12K/YqSDYp9mE2KPYtdmG2KfZgQ==")
            End If
            Return A("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgQ==")
        End If

        Return BuildTitle(plan)
    End Function

    ''' <summary>
    ''' The valuation basis comes from the inventory_value_basis filter, or from the user's text
    ''' when that is "", and its label is appended after the fixed heading.
    ''' </summary>
    Private Shared Function BuildInventoryValueReportTitle(plan As SilaQueryPlan) As String
        Dim basis = SilaSqlFilterBuilder.GetFilterValue(plan, "inventory_value_basis")
        If basis = "" AndAlso plan IsNot Nothing Then
            basis = SilaBusinessRules.DetectInventoryValueBasis(plan.UserText)
        End If
        Return U("062A 0642 0631 064A 0631 0020 0642 064A 0645 0629 0020 0627 0644 0645 062E 0632 0648 0646") & " " & SilaBusinessRules.GetInventoryValueBasisLabel(basis)
    End Function

    ''' <summary>
    ''' Maps each requested field, after NormalizeItemFieldName, to a short label. Unrecognized
    ''' fields are dropped and repeated labels removed case-insensitively, keeping the first
    ''' position; a missing or empty list returns "".
    ''' </summary>
    Private Shared Function BuildRequestedFieldsSummary(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.RequestedFields Is Nothing OrElse plan.RequestedFields.Count = 0 Then Return ""

        Dim labels As New List(Of String)()
        For Each field In plan.RequestedFields
            Select Case SilaBusinessRules.NormalizeItemFieldName(field)
                Case "item_name" : labels.Add(A("2KfYs9mF"))
                Case "item_id" : labels.Add(A("2LHZgtmF"))
                Case "item_price" : labels.Add(A("2LPYudix"))
                Case "item_group" : labels.Add(A("2YXYrNmF2YjYudipINin2YTYtdmG2YE="))
                Case "item_category" : labels.Add(U("0627 0644 0641 0626 0629"))
                Case "item_classification" : labels.Add(U("0627 0644 062A 0635 0646 064A 0641"))
                Case "item_cost" : labels.Add(A("2KrZg9mE2YHYqSDYp9mE2LXZhtmB"))
                Case "item_balance" : labels.Add(A("2KfZhNix2LXZitiv"))
            End Select
        Next

        labels = labels.Distinct(StringComparer.OrdinalIgnoreCase).ToList()
        Return String.Join(U("060C 0020"), labels.ToArray())
    End Function

    ''' <summary>
    ''' Prefers the account over the customer, and Name over Text within each, returning the first
    ''' value that is non-empty after normalization, or "".
    ''' </summary>
    Private Shared Function GetPrimaryAccountName(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.Entities Is Nothing Then Return ""
        If plan.Entities.Account IsNot Nothing Then
            Dim name = NormalizeOutgoingText(plan.Entities.Account.Name & "")
            If name <> "" Then Return name
            name = NormalizeOutgoingText(plan.Entities.Account.Text & "")
            If name <> "" Then Return name
        End If
        If plan.Entities.Customer IsNot Nothing Then
            Dim name = NormalizeOutgoingText(plan.Entities.Customer.Name & "")
            If name <> "" Then Return name
            name = NormalizeOutgoingText(plan.Entities.Customer.Text & "")
            If name <> "" Then Return name
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Matches the trimmed, lower-cased operator; "=", "like" and any other operator share the
    ''' default label.
    ''' </summary>
    Private Shared Function DescribeOperator(operatorValue As String) As String
        Select Case (operatorValue & "").Trim().ToLowerInvariant()
            Case ">" : Return U("0623 0643 0628 0631 0020 0645 0646")
            Case ">=" : Return U("0623 0643 0628 0631 0020 0623 0648 0020 0645 0633 0627 0648 0020")
            Case "<" : Return U("0623 0642 0644 0020 0645 0646")
            Case "<=" : Return U("0623 0642 0644 0020 0623 0648 0020 0645 0633 0627 0648 0020")
            Case "<>" : Return U("0644 064A 0633 062A 0020")
            Case "between" : Return U("0645 0627 0020 0628 064A 0646")
            Case Else : Return U("0627 0644 0645 0639 0627 064A 064A 0631")
        End Select
    End Function

    ''' <summary>
    ''' Parses with NumberStyles.Any under the invariant culture. Identifiers are truncated and
    ''' money gets two decimals; other kinds print whole numbers without decimals and fractions with
    ''' three. So "1,000" as a quantity gives "1000" and "2.5" gives "2.500"; text that does not
    ''' parse is just normalized.
    ''' </summary>
    Private Shared Function FormatComparisonValue(value As String, valueKind As String) As String
        Dim numericValue As Decimal
        If Decimal.TryParse(If(value & "", ""), NumberStyles.Any, CultureInfo.InvariantCulture, numericValue) Then
            Select Case valueKind
                Case "identifier"
                    Return FormatIdentifierValue(numericValue)
                Case "money"
                    Return FormatMoneyValue(numericValue)
                Case Else
                    If numericValue = Decimal.Truncate(numericValue) Then
                        Return FormatIdentifierValue(numericValue)
                    End If
                    Return FormatQuantityValue(numericValue)
            End Select
        End If
        Return NormalizeOutgoingText(value)
    End Function

    ''' <summary>
    ''' These are substring tests on the normalized name, so any name containing "number", such as
    ''' "invoicenumber", counts as an identifier; "" never matches.
    ''' </summary>
    Private Shared Function IsIdentifierColumn(normalizedColumn As String) As Boolean
        Return normalizedColumn <> "" AndAlso
               (normalizedColumn.Contains(U("0631 0642 0645")) OrElse
                normalizedColumn.Contains("number") OrElse
                normalizedColumn.Contains("itemid") OrElse
                normalizedColumn.Contains("treeid") OrElse
                normalizedColumn.Contains("fatoraid") OrElse
                normalizedColumn.Contains("documentid") OrElse
                normalizedColumn.Contains("lineid") OrElse
                normalizedColumn.Contains("documenttype") OrElse
                normalizedColumn.Contains("canonicaldocumenttype"))
    End Function

    ''' <summary>
    ''' Any name containing "count" or the code-point token counts, for example "itemcount".
    ''' </summary>
    Private Shared Function IsCountColumn(normalizedColumn As String) As Boolean
        Return normalizedColumn <> "" AndAlso
               (normalizedColumn.Contains(U("0639 062F 062F")) OrElse normalizedColumn.Contains("count"))
    End Function

    ''' <summary>
    ''' Quantity names win over money names, because ResolveNumericRule checks this before
    ''' IsMoneyColumn.
    ''' </summary>
    Private Shared Function IsQuantityColumn(normalizedColumn As String) As Boolean
        Return normalizedColumn <> "" AndAlso
               (normalizedColumn.Contains(U("0643 0645 064A")) OrElse
                normalizedColumn.Contains(U("0627 0644 0631 0635 064A 062F")) OrElse
                normalizedColumn.Contains(U("0648 0627 0631 062F")) OrElse
                normalizedColumn.Contains("quantity") OrElse
                normalizedColumn.Contains("runningbalance"))
    End Function

    ''' <summary>
    ''' "value" also matches, so a column such as "inventoryvalue" is treated as money.
    ''' </summary>
    Private Shared Function IsMoneyColumn(normalizedColumn As String) As Boolean
        Return normalizedColumn <> "" AndAlso
               (normalizedColumn.Contains(U("0633 0639 0631")) OrElse
                normalizedColumn.Contains(U("0627 0644 0645 0628 0644 063A")) OrElse
                normalizedColumn.Contains(U("0627 0644 0642 064A 0645 0629")) OrElse
                normalizedColumn.Contains(U("0627 0644 0625 062C 0645 0627 0644 064A")) OrElse
                normalizedColumn.Contains(U("0627 0644 062E 0635 0645")) OrElse
                normalizedColumn.Contains(U("0627 0644 0635 0627 0641 064A")) OrElse
                normalizedColumn.Contains(U("0627 0644 0645 062F 0641 0648 0639")) OrElse
                normalizedColumn.Contains("price") OrElse
                normalizedColumn.Contains("total") OrElse
                normalizedColumn.Contains("amount") OrElse
                normalizedColumn.Contains("value"))
    End Function

    ''' <summary>
    ''' Booleans are refused so True does not become 1. Integer and floating types convert directly,
    ''' and a conversion that throws, such as a Double outside the Decimal range, falls back to
    ''' parsing the string. Other values are parsed with NumberStyles.Any under the invariant
    ''' culture, so "1,234.5" gives 1234.5 and "abc" returns False with 0.
    ''' </summary>
    Private Shared Function TryGetDecimalValue(value As Object, ByRef decimalValue As Decimal) As Boolean
        decimalValue = 0D
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        If TypeOf value Is Boolean Then Return False
        Try
            If TypeOf value Is Byte OrElse TypeOf value Is Int16 OrElse TypeOf value Is Int32 OrElse
               TypeOf value Is Int64 OrElse TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse
               TypeOf value Is Single Then
                decimalValue = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                Return True
            End If
        Catch
        End Try
        Return Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, decimalValue)
    End Function

    ''' <summary>
    ''' Real DateTime values pass directly. Other values are parsed only when they are not numeric,
    ''' and the parse uses the current culture since none is passed.
    ''' </summary>
    Private Shared Function TryGetDateValue(value As Object, ByRef dateValue As DateTime) As Boolean
        dateValue = DateTime.MinValue
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        If TypeOf value Is DateTime Then
            dateValue = CType(value, DateTime)
            Return True
        End If
        Return Not TryGetDecimalValue(value, Nothing) AndAlso DateTime.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), dateValue)
    End Function

    ''' <summary>
    ''' Scans rows in order and returns the first value that is neither Nothing nor DBNull, or
    ''' Nothing when there is none.
    ''' </summary>
    Private Shared Function FindFirstNonNullValue(dt As DataTable, column As DataColumn) As Object
        If dt Is Nothing OrElse column Is Nothing Then
            Return Nothing
        End If

        For Each row As DataRow In dt.Rows
            If row IsNot Nothing AndAlso row(column) IsNot Nothing AndAlso row(column) IsNot DBNull.Value Then
                Return row(column)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Byte through Int64 are integral by type; other values count when their decimal has no
    ''' fractional part, so 3.0 qualifies and 3.5 does not.
    ''' </summary>
    Private Shared Function IsIntegralValue(value As Object, decimalValue As Decimal) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        If TypeOf value Is Byte OrElse TypeOf value Is Int16 OrElse TypeOf value Is Int32 OrElse TypeOf value Is Int64 Then
            Return True
        End If
        Return decimalValue = Decimal.Truncate(decimalValue)
    End Function

    ''' <summary>
    ''' Normalizes first, then cuts text longer than maxLength to maxLength minus 3 characters,
    ''' trims the end and adds "...". A 25-character value with a limit of 18 keeps 15 characters
    ''' and ends at most 18 long. Math.Max keeps at least one character for limits below 4.
    ''' </summary>
    Private Shared Function ShortText(value As String, maxLength As Integer) As String
        Dim normalized = NormalizeOutgoingText(value)
        If normalized.Length <= maxLength Then Return normalized
        Return normalized.Substring(0, Math.Max(1, maxLength - 3)).TrimEnd() & "..."
    End Function

End Class
