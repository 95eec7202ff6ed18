' Turns a loosely filled query plan for a user's Arabic or English reporting request into a
' consistent plan: it cleans the fields, fills defaults, and reads further filters, entities and
' report settings out of the user text using keyword lists and regular expressions. Normalize, the
' only public member, trims and whitelists the basic fields and then runs a fixed chain of intent
' appliers that may rewrite domain, measure, action and query shape. It then lets the metrics
' catalog settle the measure and passes the plan to the item, account, receipt and invoice
' appliers before setting the limit and clamping confidence. Every helper changes the shared plan
' in place, so the order of the calls decides the outcome, and EnsureFilter never adds a field the
' plan already has, so the first step to add a filter for a field is the one that counts. Entities
' that still need a lookup are tracked in NeedsResolution through AddNeedResolution and
' RemoveNeedResolution.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Holds only Shared members, and the private constructor stops instances, so each call works
''' solely on the plan passed to Normalize and on the read-only keyword tables below.
''' </summary>
Public NotInheritable Class SilaQueryPlanNormalizer

    ''' <summary>
    ''' Maps each canonical action key to the English and Arabic words that signal it.
    ''' NormalizeAction walks the pairs in enumeration order and returns the first key whose
    ''' synonyms match, so a word listed under two keys resolves to whichever of those keys is
    ''' enumerated first. For example, حركة is listed under both detail and movement. The
    ''' OrdinalIgnoreCase comparer governs only key lookup, which NormalizeAction does not use.
    ''' </summary>
    Private Shared ReadOnly ActionSynonyms As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"aggregate", {"aggregate", "sum", "summary", "total", "اجمالي", "إجمالي", "مجموع"}},
        {"detail", {"detail", "details", "تفصيل", "تفاصيل", "بنود", "حركة"}},
        {"list", {"list", "عرض", "اعرض", "هات", "اعطني", "أعطني", "قائمة", "تقرير"}},
        {"count", {"count", "عدد", "كم"}},
        {"balance", {"balance", "رصيد", "صافي"}},
        {"statement", {"statement", "كشف حساب", "بيان حساب"}},
        {"movement", {"movement", "حركة", "تحرك"}},
        {"ranking", {"ranking", "top", "اكبر", "أكبر", "اعلى", "أعلى"}},
        {"lookup", {"lookup", "search", "ابحث", "أبحث", "سعر"}}
    }

    ''' <summary>
    ''' Item nouns with and without the definite article. ExtractTextAfterKeywords reads the item
    ''' name that follows one of them, both in NormalizeItemCandidate and in
    ''' ApplySalesInvoiceProfitIntent.
    ''' </summary>
    Private Shared ReadOnly ItemKeywords() As String = {
        "الصنف", "صنف", "المنتج", "منتج", "المادة", "مادة"
        }

    ''' <summary>
    ''' Store and warehouse nouns, definite and bare. They are used to pull the store name out of
    ''' the text for item plans (NormalizeStoreCandidate) and invoice plans
    ''' (NormalizeInvoiceEntityCandidates).
    ''' </summary>
    Private Shared ReadOnly StoreKeywords() As String = {
        "المخزن", "مخزن", "المستودع", "مستودع"
        }

    ''' <summary>
    ''' Cues after which NormalizeItemCandidate looks for a barcode; the value found is kept only if
    ''' SilaBusinessRules.IsLikelyBarcodeValue accepts it.
    ''' </summary>
    Private Shared ReadOnly BarcodeKeywords() As String = {
        "الباركود", "باركود", "barcode"
        }

    ''' <summary>
    ''' Words for report, list, accounts, customers, debtors and creditors. When the text contains
    ''' one, NormalizeAccountCandidate treats the request as a broad account report and does not
    ''' extract a single account name from the text.
    ''' </summary>
    Private Shared ReadOnly AccountGenericReportCues() As String = {
        "تقرير", "قائمة", "الحسابات", "العملاء", "المدينون", "المدينين", "الدائنون", "الدائنين"
        }

    ''' <summary>
    ''' Private so the class cannot be instantiated; callers use only the Shared Normalize.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Cleans the plan in place and returns it: the same instance comes back when one is passed,
    ''' and a Nothing plan is replaced, so the result is never Nothing. The steps run in a fixed
    ''' order because later ones read what earlier ones wrote, so moving a call can change the
    ''' result.
    ''' </summary>
    Public Shared Function Normalize(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaQueryPlan
        ' Called before the Nothing check, so the schema reference is requested even when no plan
        ' was given.
        Call SilaSchemaCatalog.EnsureSchemaReferenceLoaded(logContext)

        ' A missing plan becomes an empty one, which every step below then fills with defaults.
        If plan Is Nothing Then
            plan = New SilaQueryPlan()
        End If

        ' Overwritten on every call, whatever version the incoming plan carried.
        plan.Version = "1.0"
        ' Every text-based step below reads this trimmed copy; a Nothing text becomes an empty
        ' string, so the matchers never receive Nothing.
        plan.UserText = If(plan.UserText, "").Trim()
        ' A blank intent becomes query; any other value is only trimmed, not lowercased.
        plan.IntentType = NormalizeValue(plan.IntentType, "query")
        ' The catalog receives the user text as well as the proposed domain, so the wording can
        ' influence the domain it returns.
        plan.Domain = VelratoDomainCatalog.NormalizeDomain(plan.Domain, plan.UserText)

        ' The two text tests override the catalog's domain. The receipt test runs first, so text
        ' that passes both tests ends up in the receipts domain.
        If SilaBusinessRules.IsReceiptReportText(plan.UserText) Then
            plan.Domain = "receipts"
        ElseIf SilaBusinessRules.IsInvoiceReportText(plan.UserText) Then
            plan.Domain = "invoices"
        End If

        ' Action has to be settled first because NormalizeDetailLevel falls back on it. With a
        ' blank detail level, action list gives list, statement gives detail, and count gives
        ' summary.
        plan.Action = NormalizeAction(plan.Action, plan.UserText)
        plan.DetailLevel = NormalizeDetailLevel(plan.DetailLevel, plan.Action)
        ' Both values are whitelisted: an unknown query shape becomes an empty string, and an
        ' unknown output preference becomes auto.
        plan.QueryShape = NormalizeQueryShape(plan.QueryShape)
        plan.OutputPreference = NormalizeOutputPreference(plan.OutputPreference)

        ' EnsureDefaults runs before the NormalizeEntity calls, which silently skip any reference
        ' that is still Nothing.
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        ' Each slot's EntityType is forced to the slot name, so a reference cannot stay labelled
        ' with another type. Text fields are trimmed, while Id and Resolved stay as given.
        NormalizeEntity(plan.Entities.Customer, "customer")
        NormalizeEntity(plan.Entities.Item, "item")
        NormalizeEntity(plan.Entities.Invoice, "invoice")
        NormalizeEntity(plan.Entities.Account, "account")
        NormalizeEntity(plan.Entities.Store, "store")
        NormalizeEntity(plan.Entities.CostCenter, "cost_center")
        NormalizeEntity(plan.Entities.Barcode, "barcode")

        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        ' Nothing entries are skipped but left in the list, and the later loops over Filters in
        ' this class also skip them. Field and operator are lowercased and a blank operator
        ' becomes =. Values are only trimmed, so their case survives.
        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            filterItem.Field = If(filterItem.Field, "").Trim().ToLowerInvariant()
            filterItem.Operator = NormalizeValue(filterItem.Operator, "=").ToLowerInvariant()
            filterItem.Value = If(filterItem.Value, "").Trim()
            filterItem.ValueTo = If(filterItem.ValueTo, "").Trim()
        Next

        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        ' Entries are trimmed and lowercased, and blank ones are dropped; duplicates are kept.
        NormalizeStringList(plan.RequestedFields)

        If plan.DateRange Is Nothing Then plan.DateRange = New VelratoPlanDateRange()
        ' Kind defaults to none and is lowercased, while From and To are only trimmed. The
        ' resolver's result then replaces the whole DateRange object, so its values win over the
        ' model's.
        plan.DateRange.Kind = NormalizeValue(plan.DateRange.Kind, "none").ToLowerInvariant()
        plan.DateRange.From = If(plan.DateRange.From, "").Trim()
        plan.DateRange.To = If(plan.DateRange.To, "").Trim()
        plan.DateRange = SilaDateRangeResolver.Resolve(plan.UserText, plan.DateRange, logContext)

        If plan.GroupBy Is Nothing Then plan.GroupBy = New List(Of String)()
        NormalizeStringList(plan.GroupBy)
        ' For a sales plan with no grouping yet, wording such as حسب العميل or لكل عميل (by
        ' customer, per customer) adds a customer grouping. A GroupBy list that already has
        ' entries is not extended here.
        If String.Equals(plan.Domain, "sales", StringComparison.Ordinal) AndAlso plan.GroupBy.Count = 0 AndAlso
           VelratoCanonicalTerms.ContainsAny(plan.UserText, {"حسب العميل", "لكل عميل", "بالعميل", "للعملاء"}) Then
            plan.GroupBy.Add("customer")
        End If
        If plan.Sort Is Nothing Then plan.Sort = New List(Of VelratoPlanSort)()
        ' Any direction other than an ascending word, including a blank one, becomes desc.
        For Each sortItem In plan.Sort
            If sortItem Is Nothing Then Continue For
            sortItem.Field = If(sortItem.Field, "").Trim().ToLowerInvariant()
            sortItem.Direction = NormalizeSortDirection(sortItem.Direction)
        Next

        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()
        ' Same clean-up as RequestedFields. The resolution markers are later added and removed
        ' case-insensitively by AddNeedResolution and RemoveNeedResolution.
        NormalizeStringList(plan.NeedsResolution)

        If plan.Ambiguities Is Nothing Then plan.Ambiguities = New List(Of VelratoPlanAmbiguity)()
        ' Ambiguities is only created when missing, and its entries are not inspected.
        ' FollowupMode gets none only when it is blank.
        If String.IsNullOrWhiteSpace(plan.FollowupMode) Then plan.FollowupMode = "none"

        ' Cost-center extraction comes first, so the cost center is captured before the account
        ' and item clean-ups below cut cost-center phrases out of their candidates.
        ApplyReportParameterExtraction(plan, logContext)
        ' Each of these four appliers returns early unless its cue matches, and when it fires it
        ' overwrites domain, measure, action and query shape, so if two fire the later one wins.
        ' The inventory value applier runs before the analytics one, and the analytics applier
        ' returns early for the inventory value measures, so the two do not compete.
        ApplyInventoryValueReportIntent(plan, logContext)
        ApplyInventoryAnalyticsIntent(plan, logContext)
        ApplySalesInvoiceProfitIntent(plan, logContext)
        ApplyJournalMovementReportIntent(plan, logContext)

        ' Runs after the intent appliers so the catalog sees the domain, action and detail level
        ' they chose.
        plan.Measure = VelratoBusinessMetricsCatalog.NormalizeMeasure(plan.Measure, plan.Domain, plan.Action, plan.UserText, plan.DetailLevel)
        Dim measureDefinition = VelratoBusinessMetricsCatalog.GetDefinition(plan.Measure)
        ' The definition only fills gaps. Domain replaces unknown; action replaces blank or
        ' lookup, which is the NormalizeAction fallback; detail level replaces blank or summary,
        ' which is the NormalizeDetailLevel fallback. Explicit choices are therefore kept.
        If measureDefinition IsNot Nothing Then
            If plan.Domain = "unknown" Then plan.Domain = measureDefinition.Domain
            If String.IsNullOrWhiteSpace(plan.Action) OrElse plan.Action = "lookup" Then plan.Action = measureDefinition.DefaultAction
            If String.IsNullOrWhiteSpace(plan.DetailLevel) OrElse plan.DetailLevel = "summary" Then plan.DetailLevel = measureDefinition.DefaultDetailLevel
        End If

        ' Each domain applier returns early unless the domain is its own (items or inventory,
        ' accounts, receipts, invoices), and none of them changes the domain. At most one of the
        ' four does work for a given plan, and a sales plan passes through all four unchanged.
        ApplyItemDomainSemantics(plan, logContext)
        ApplyAccountDomainSemantics(plan, logContext)
        ApplyReceiptDomainSemantics(plan, logContext)
        ApplyInvoiceDomainSemantics(plan, logContext)
        ' Placed last because it keys on the item_movement measure or the movement action, which
        ' the item applier may have just set.
        ApplyInventoryMovementReportFilters(plan, logContext)

        ' Only an absent or non-positive limit is replaced. A limit set by the model or by an
        ' applier is kept, such as 50 for analytics or 1 for an item id lookup.
        If plan.Limit Is Nothing OrElse plan.Limit <= 0 Then
            ' Report-style plans are left with no limit, and other plans take the business
            ' default. For example, query shape list_report with Limit 0 ends with Limit Nothing.
            If ShouldDeferExecutionLimit(plan) Then
                plan.Limit = Nothing
            Else
                plan.Limit = SilaBusinessRules.GetDefaultLimit(plan)
            End If
        End If

        ' Confidence is clamped to the range 0 to 1, with 0.5 when it is missing: -0.2 becomes 0,
        ' 1.3 becomes 1, and 0.8 stays 0.8.
        If plan.Confidence Is Nothing Then
            plan.Confidence = 0.5D
        ElseIf plan.Confidence < 0D Then
            plan.Confidence = 0D
        ElseIf plan.Confidence > 1D Then
            plan.Confidence = 1D
        End If

        Return plan
    End Function

    ''' <summary>
    ''' Decides whether Normalize should leave the limit unset. Returns True for the list_report,
    ''' movement_report and statement shapes, or for a list action unless RequiresSingleEntity is
    ''' True; a Nothing RequiresSingleEntity counts as False. Shape and action are compared trimmed
    ''' and lowercased.
    ''' </summary>
    Private Shared Function ShouldDeferExecutionLimit(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False

        Dim queryShape = (If(plan.QueryShape, "")).Trim().ToLowerInvariant()
        If queryShape = "list_report" OrElse queryShape = "movement_report" OrElse queryShape = "statement" Then
            Return True
        End If

        Dim actionValue = (If(plan.Action, "")).Trim().ToLowerInvariant()
        ' For example, action list with RequiresSingleEntity Nothing returns True, while action
        ' list with RequiresSingleEntity True falls through to False.
        If actionValue = "list" AndAlso Not If(plan.RequiresSingleEntity, False) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Turns a recognised inventory analytics request into a PDF list report in the inventory
    ''' domain that does not require a single entity. The measure is read from the user text alone,
    ''' not from the plan's existing measure.
    ''' </summary>
    Private Shared Sub ApplyInventoryAnalyticsIntent(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        Dim measure = SilaBusinessRules.DetectInventoryAnalyticsMeasure(plan.UserText)
        ' When nothing is detected, or the measure is one of the inventory value measures, the
        ' plan is left to ApplyInventoryValueReportIntent and the later steps.
        If String.IsNullOrWhiteSpace(measure) _
           OrElse String.Equals(measure, "inventory_value", StringComparison.OrdinalIgnoreCase) _
           OrElse String.Equals(measure, "inventory_value_report", StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        plan.Domain = "inventory"
        plan.Measure = measure
        ' The least-sold, most-sold and profitability measures are rankings; every other analytics
        ' measure is a plain list.
        plan.Action = If(String.Equals(measure, "least_sold_items", StringComparison.OrdinalIgnoreCase) OrElse
                         String.Equals(measure, "most_sold_items", StringComparison.OrdinalIgnoreCase) OrElse
                         String.Equals(measure, "item_profitability", StringComparison.OrdinalIgnoreCase), "ranking", "list")
        plan.QueryShape = "list_report"
        plan.DetailLevel = "list"
        plan.RequiresSingleEntity = False
        plan.OutputPreference = "pdf"

        ' A count found in the text wins over any existing limit. Otherwise an existing positive
        ' limit is kept and a missing one becomes 50. For example, 'top 20' sets 20 even if the
        ' plan already had 100.
        Dim limit = ExtractInventoryAnalyticsLimit(plan.UserText)
        If limit > 0 Then
            plan.Limit = limit
        ElseIf plan.Limit Is Nothing OrElse plan.Limit <= 0 Then
            plan.Limit = 50
        End If

        ' Out-of-stock means a zero balance and the slow-moving family means a positive balance.
        ' EnsureFilter leaves any item_balance filter already on the plan as it is.
        If String.Equals(measure, "out_of_stock_items", StringComparison.OrdinalIgnoreCase) Then
            EnsureFilter(plan, "item_balance", "=", "0")
        End If
        If String.Equals(measure, "slow_moving_items", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(measure, "stagnant_items", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(measure, "overstock_slow_moving", StringComparison.OrdinalIgnoreCase) Then
            EnsureFilter(plan, "item_balance", ">", "0")
        End If

        Dim soldOperator = ""
        Dim soldValue = ""
        ' A comparison on sales in the text becomes a sold_qty filter, for example > 10.
        If TryExtractSoldQuantityFilter(plan.UserText, soldOperator, soldValue) Then
            EnsureFilter(plan, "sold_qty", soldOperator, soldValue)
        End If

        ' Drops item_name filters whose value is only the wording of the analytics request, so a
        ' phrase meaning slow moving is not searched for as an item name.
        RemoveInventoryAnalyticsSemanticNameFilters(plan, measure, logContext)
    End Sub

    ''' <summary>
    ''' Switches to the inventory value report when the text asks for one or the measure already
    ''' names it, and fixes its report settings.
    ''' </summary>
    Private Shared Sub ApplyInventoryValueReportIntent(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If Not SilaBusinessRules.IsInventoryValueReportRequestText(plan.UserText) AndAlso
           Not String.Equals(plan.Measure, "inventory_value_report", StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        plan.Domain = "inventory"
        plan.Measure = "inventory_value_report"
        plan.Action = "list"
        plan.QueryShape = "list_report"
        plan.DetailLevel = "list"
        plan.RequiresSingleEntity = False
        plan.OutputPreference = "pdf"

        ' An existing inventory_value_basis filter value is reused; only when it is empty is the
        ' basis read from the text. The chosen value is normalized before EnsureFilter, which
        ' leaves an existing filter for that field in place.
        Dim basisValue = SilaSqlFilterBuilder.GetFilterValue(plan, "inventory_value_basis")
        If basisValue = "" Then
            basisValue = SilaBusinessRules.DetectInventoryValueBasis(plan.UserText)
        End If

        EnsureFilter(plan, "inventory_value_basis", "=", SilaBusinessRules.NormalizeInventoryValueBasis(basisValue))
        ApplyInventoryValueReportBalanceFilters(plan)
    End Sub

    ''' <summary>
    ''' Adds balance and reorder filters for the inventory value report from the wording.
    ''' </summary>
    Private Shared Sub ApplyInventoryValueReportBalanceFilters(plan As SilaQueryPlan)
        If plan Is Nothing Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, "")).ToLowerInvariant()
        If normalizedText = "" Then Return

        ' Negative, positive and zero balance wording are tested in that order, and only the first
        ' match adds an item_balance filter. A text that mentions both negative and positive
        ' balances gets only the < 0 filter.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {
            "الأرصدة السالبة", "الارصدة السالبة", "أرصدة سالبة", "ارصدة سالبة",
            "رصيد سالب", "بالسالب"
        }) Then
            EnsureFilter(plan, "item_balance", "<", "0")
        ElseIf VelratoCanonicalTerms.ContainsAny(normalizedText, {
            "الأرصدة الموجبة", "الارصدة الموجبة", "أرصدة موجبة", "ارصدة موجبة",
            "رصيد موجب", "بالموجب"
        }) Then
            EnsureFilter(plan, "item_balance", ">", "0")
        ElseIf VelratoCanonicalTerms.ContainsAny(normalizedText, {
            "الأرصدة الصفرية", "الارصدة الصفرية", "أرصدة صفرية", "ارصدة صفرية",
            "رصيد صفر", "الرصيد صفر"
        }) Then
            EnsureFilter(plan, "item_balance", "=", "0")
        End If

        ' Reorder wording (حد الطلب, إعادة الطلب) is checked on its own, so it can sit alongside
        ' any balance filter.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {
            "حد الطلب", "إعادة الطلب", "اعادة الطلب", "عند حد الطلب"
        }) Then
            EnsureFilter(plan, "reorder_needed", "=", "true")
        End If
    End Sub

    ''' <summary>
    ''' Activates the journal movement report when the text asks for it or the measure is either of
    ''' the two journal movement measures.
    ''' </summary>
    Private Shared Sub ApplyJournalMovementReportIntent(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If Not SilaBusinessRules.IsJournalMovementReportRequestText(plan.UserText) AndAlso
           Not String.Equals(plan.Measure, "journal_movement_report", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(plan.Measure, "journal_movement_group_report", StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        ' The group variant is chosen by text or by the incoming measure. It is a summary report,
        ' while the plain variant is a detail report.
        Dim groupReport = SilaBusinessRules.IsJournalMovementGroupReportRequestText(plan.UserText) OrElse
                          String.Equals(plan.Measure, "journal_movement_group_report", StringComparison.OrdinalIgnoreCase)
        plan.Domain = "journals"
        plan.Measure = If(groupReport, "journal_movement_group_report", "journal_movement_report")
        plan.Action = "list"
        plan.QueryShape = "list_report"
        plan.DetailLevel = If(groupReport, "summary", "detail")
        plan.RequiresSingleEntity = False
        plan.OutputPreference = "pdf"

        ' Filters are read from the text first; then an account candidate is filled only if the
        ' plan has none.
        ApplyJournalMovementTextFilters(plan)
        NormalizeJournalMovementAccountCandidate(plan, logContext)
    End Sub

    ''' <summary>
    ''' Reads journal-specific filters from the normalized wording: a document type number, the
    ''' waiting and deleted flags, a work order number and a currency.
    ''' </summary>
    Private Shared Sub ApplyJournalMovementTextFilters(plan As SilaQueryPlan)
        If plan Is Nothing Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return

        ' The pattern is built from U literals: either of two alternatives, whitespace, a third
        ' literal, optional spaces and a run of digits. The digits become the document_type filter
        ' value.
        Dim qaidTypeMatch = Regex.Match(
            normalizedText,
            "(?:" & U("0646 0648 0639 0020 0627 0644 0642 0627 0626 0650 0640 0640 0640 0640 0640 0640 0640 0640 0640 0640 0640") & "|" & U("0646 0648 0639 0020 0627 0644 0642 0635 0645 0640 0640 0640 0640 0640 0640 0640 0640 0640 0640 0640 0640") & ")\s+" & U("0631 0642 0645") & "\s*(\d+)",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If qaidTypeMatch.Success Then
            EnsureFilter(plan, "document_type", "=", qaidTypeMatch.Groups(1).Value)
        End If

        ' A text holding one of the listed literals gets document_wait = 1; the next check adds
        ' deleted = 1 in the same way.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {U("0627 0644 0645 0639 0644 0642 0629"), U("0645 0639 0644 0642 0629"), U("قيود منتظرة"), U("قيود معلقة")}) Then
            EnsureFilter(plan, "document_wait", "=", "1")
        End If

        If VelratoCanonicalTerms.ContainsAny(normalizedText, {U("0627 0644 0645 062d 0630 0648 0641 0629"), U("0645 062d 0630 0648 0641 0629"), U("محذوف")}) Then
            EnsureFilter(plan, "deleted", "=", "1")
        End If

        ' Matches a U-built cue, the literal amramal or work order, an optional U literal, and
        ' then digits, which become work_order_id.
        Dim workOrderMatch = Regex.Match(
            normalizedText,
            "(?:" & U("0623 0645 0631 0020 0627 0644 0639 0645 0644") & "|" & U("0627 0645 0631 0020 0627 0644 0639 0645 0644") & "|amramal|work\s*order)\s*(?:" & U("0631 0642 0645") & "\s*)?(\d+)",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If workOrderMatch.Success Then
            EnsureFilter(plan, "work_order_id", "=", workOrderMatch.Groups(1).Value)
        End If

        Dim currencyFilter As VelratoPlanFilter = Nothing
        ' The currency filter detected by the semantic parser is copied with its field, value and
        ' upper bound; a Nothing operator becomes =.
        If SilaSemanticParser.TryDetectStatementCurrencyFilter(plan.UserText, currencyFilter) AndAlso currencyFilter IsNot Nothing Then
            EnsureFilter(plan, currencyFilter.Field, If(currencyFilter.Operator, "="), currencyFilter.Value, currencyFilter.ValueTo)
        End If
    End Sub

    ''' <summary>
    ''' Fills the account entity for journal reports from the text when the plan has no
    ''' user-supplied account, and marks it for resolution.
    ''' </summary>
    Private Shared Sub NormalizeJournalMovementAccountCandidate(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()

        If plan.Entities.Account Is Nothing Then
            plan.Entities.Account = New VelratoEntityRef("account")
        End If

        ' A user value that is already present is left exactly as it is, with no cleaning and no
        ' resolution marker added here.
        If plan.Entities.Account.HasUserValue() Then
            Return
        End If

        ' The account label is the text that follows the first of the listed keywords found.
        Dim accountText = VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, {
            U("0645 062d 0633 0627 0628"),
            U("0639 0646 0020 0627 0644 062d 0633 0627 0628"),
            U("0627 0644 062d 0633 0627 0628"),
            U("合计")
        })
        ' CleanInvoiceEntityText drops noise words, dates, number ranges and digits-only
        ' leftovers. An empty result means nothing usable was found, and the account stays empty.
        accountText = CleanInvoiceEntityText(accountText)
        If accountText = "" Then Return

        plan.Entities.Account.EntityType = "account"
        plan.Entities.Account.Text = accountText
        AddNeedResolution(plan, "account")
    End Sub

    ''' <summary>
    ''' Removes item_name contains filters that merely restate the analytics request, for the
    ''' measures that have known phrasings.
    ''' </summary>
    Private Shared Sub RemoveInventoryAnalyticsSemanticNameFilters(plan As SilaQueryPlan, measure As String, logContext As SilaAiLogContext)
        If plan Is Nothing OrElse plan.Filters Is Nothing OrElse plan.Filters.Count = 0 Then Return

        Dim semanticTerms As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Each measure family has its own phrase set: stagnant or slow moving, unsold, least sold,
        ' and most sold. Phrases are normalized the same way as the filter values so spelling
        ' variants compare equal. Any other measure leaves the set empty and the method stops.
        Select Case If(measure, "").Trim().ToLowerInvariant()
            Case "slow_moving_items", "stagnant_items", "overstock_slow_moving"
                For Each semanticTerm In {"راكدة", "راكده", "بطيئة الحركة", "بطيئه الحركه", "بطيئة", "بطيئه"}
                    semanticTerms.Add(VelratoCanonicalTerms.NormalizeArabic(semanticTerm))
                Next
            Case "unsold_items"
                For Each semanticTerm In {"لم تبع", "ما انباعت", "بدون مبيعات", "غير مباعة", "غير مباعه"}
                    semanticTerms.Add(VelratoCanonicalTerms.NormalizeArabic(semanticTerm))
                Next
            Case "least_sold_items"
                For Each semanticTerm In {"الأقل مبيعا", "الاقل مبيعا", "أقل مبيعا", "اقل مبيعا"}
                    semanticTerms.Add(VelratoCanonicalTerms.NormalizeArabic(semanticTerm))
                Next
            Case "most_sold_items"
                For Each semanticTerm In {"الأكثر مبيعا", "الاكثر مبيعا", "أكثر مبيعا", "اكثر مبيعا"}
                    semanticTerms.Add(VelratoCanonicalTerms.NormalizeArabic(semanticTerm))
                Next
        End Select

        If semanticTerms.Count = 0 Then Return

        Dim removedValues As New List(Of String)
        ' Walks backwards so RemoveAt does not shift the entries still to be visited. Only an
        ' exact normalized match is removed: for slow_moving_items, a value of راكدة goes, but
        ' راكدة جدا stays.
        For filterIndex = plan.Filters.Count - 1 To 0 Step -1
            Dim filterItem = plan.Filters(filterIndex)
            If filterItem Is Nothing Then Continue For
            If Not String.Equals(filterItem.Field, "item_name", StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not String.Equals(filterItem.Operator, "contains", StringComparison.OrdinalIgnoreCase) Then Continue For

            Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(If(filterItem.Value, ""))
            If Not semanticTerms.Contains(normalizedValue) Then Continue For

            removedValues.Add(filterItem.Value)
            plan.Filters.RemoveAt(filterIndex)
        Next

    End Sub

    ''' <summary>
    ''' Reads a result count for analytics reports: a number after most, least, highest or top, or
    ''' else a number before an items noun. Returns 0 when none is found and caps the count at 200.
    ''' For example, 'top 20' gives 20 and 'اكثر 300 صنف' gives 200.
    ''' </summary>
    Private Shared Function ExtractInventoryAnalyticsLimit(userText As String) As Integer
        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalizedText = "" Then Return 0

        Dim match = Regex.Match(
            normalizedText,
            "(?:اكثر|أكثر|اقل|أقل|اعلى|أعلى|top)\s+(\d{1,3})",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' The second pattern is tried only when the first finds nothing.
        If Not match.Success Then
            match = Regex.Match(
                normalizedText,
                "(\d{1,3})\s+(?:اصناف|أصناف|صنف|item|items)",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        End If
        If match.Success Then
            Dim parsedValue = 0
            ' A zero count fails the > 0 test and the method returns 0, which the caller reads as
            ' no count given.
            If Integer.TryParse(match.Groups(1).Value, NumberStyles.Integer, CultureInfo.InvariantCulture, parsedValue) AndAlso parsedValue > 0 Then
                Return Math.Min(parsedValue, 200)
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Looks for a sales comparison such as مبيعاتها اكثر من 10 and returns it as an operator and a
    ''' value. The out parameters are cleared first, so they are empty whenever the result is False.
    ''' </summary>
    Private Shared Function TryExtractSoldQuantityFilter(userText As String, ByRef operatorValue As String, ByRef value As String) As Boolean
        operatorValue = ""
        value = ""

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalizedText = "" Then Return False

        Dim match = Regex.Match(
            normalizedText,
            "مبيعات(?:ها|ه)?\s*(اكبر من|أكبر من|اكثر من|أكثر من|اقل من|أقل من|اصغر من|أصغر من|فوق|تحت|يساوي|=|>|<)\s*(\d+(?:\.\d+)?)",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then
            Return False
        End If

        ' Greater-than words map to >, less-than words map to <, and the equals word or = maps to
        ' =. For example, مبيعاتها اكثر من 10 gives (>, 10) and مبيعات تحت 5 gives (<, 5).
        Select Case match.Groups(1).Value.Trim()
            Case "اكبر من", "أكبر من", "اكثر من", "أكثر من", "فوق", ">"
                operatorValue = ">"
            Case "اقل من", "أقل من", "اصغر من", "أصغر من", "تحت", "<"
                operatorValue = "<"
            Case Else
                operatorValue = "="
        End Select
        ' The value may include a decimal part, such as 2.5, and is returned as text without
        ' parsing.
        value = match.Groups(2).Value
        Return True
    End Function

    ''' <summary>
    ''' Shapes an items or inventory plan. It reads the item, barcode and store candidates and any
    ''' explicit column list from the text, then lets the business rules pick the query shape from
    ''' the result. Finally it sets action, detail level, measure, filters and sorting for that
    ''' shape.
    ''' </summary>
    Private Shared Sub ApplyItemDomainSemantics(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        Dim domainValue = (If(plan.Domain, "")).Trim().ToLowerInvariant()
        If domainValue <> "items" AndAlso domainValue <> "inventory" Then Return

        ' Order matters: the id detection can set the item id and the single_lookup shape before
        ' NormalizeItemCandidate looks at the item. The shape and fields below are computed from
        ' the plan after all four steps have changed it.
        ApplyItemDetailByIdDetection(plan, logContext)
        NormalizeItemCandidate(plan, logContext)
        NormalizeStoreCandidate(plan, logContext)
        ApplyExplicitItemColumnClause(plan, logContext)

        Dim queryShape = SilaBusinessRules.DetermineItemQueryShape(plan)
        plan.QueryShape = queryShape
        Dim genericInventoryMovementRequest = SilaBusinessRules.IsGenericInventoryMovementRequest(plan)
        Dim semanticInventoryAnalytics = SilaBusinessRules.IsInventoryAnalyticsMeasure(plan.Measure)
        Dim inventoryValueReport = String.Equals(If(plan.Measure, ""), "inventory_value_report", StringComparison.OrdinalIgnoreCase)
        ' A single item is required for single lookups, and for movement reports that
        ' IsGenericInventoryMovementRequest does not treat as generic.
        plan.RequiresSingleEntity = (queryShape = "single_lookup") OrElse (queryShape = "movement_report" AndAlso Not genericInventoryMovementRequest)

        ' List and aggregate plans get filters read from the text before the requested fields are
        ' computed.
        If queryShape = "list_report" OrElse queryShape = "aggregate" Then
            EnsureItemListFilters(plan, logContext)
        End If
        ' For list reports, the requested fields are passed through the business rules' report
        ' field selection before being stored on the plan.
        Dim requestedFields = SilaBusinessRules.GetRequestedItemFields(plan)
        Dim requestedFieldsBeforeReportDefaults = New List(Of String)(requestedFields)

        If queryShape = "list_report" Then
            requestedFields = SilaBusinessRules.GetItemReportFields(plan, requestedFields)
        End If
        plan.RequestedFields = requestedFields


        Select Case queryShape
            ' Aggregates drop any unresolved item or barcode and their resolution markers, so the
            ' total is not narrowed to one item. The item_count measure becomes a count action,
            ' and any other measure an aggregate.
            Case "aggregate"
                plan.RequiresSingleEntity = False
                ClearEntityIfUnresolved(plan.Entities.Item)
                ClearEntityIfUnresolved(plan.Entities.Barcode)
                RemoveNeedResolution(plan, "item")
                RemoveNeedResolution(plan, "barcode")
                If plan.Measure = "item_count" Then
                    plan.Action = "count"
                Else
                    plan.Action = "aggregate"
                End If
                plan.DetailLevel = "summary"
                EnsureItemListFilters(plan, logContext)

            Case "list_report"
                plan.RequiresSingleEntity = False
                ' An analytics plan keeps its current action unless it is blank, so a ranking set
                ' earlier survives. All other plans become list.
                If Not semanticInventoryAnalytics OrElse String.IsNullOrWhiteSpace(plan.Action) Then
                    plan.Action = "list"
                End If
                plan.DetailLevel = "list"
                ClearEntityIfUnresolved(plan.Entities.Item)
                ClearEntityIfUnresolved(plan.Entities.Barcode)
                RemoveNeedResolution(plan, "item")
                RemoveNeedResolution(plan, "barcode")
                ' A plain item list with requested fields becomes item_details; analytics and
                ' inventory value plans keep their own measures.
                If requestedFields.Count > 0 AndAlso Not semanticInventoryAnalytics AndAlso Not inventoryValueReport Then
                    plan.Measure = "item_details"
                End If
                EnsureItemListFilters(plan, logContext)
                ' Analytics plans sort by their measure's field. Other lists use the default item
                ' sorting, which caps the limit at 10 for ranking requests.
                If semanticInventoryAnalytics Then
                    EnsureInventoryAnalyticsSorting(plan)
                Else
                    EnsureItemListSorting(plan)
                End If
                ' Restores the inventory value settings at the end of the branch, so nothing above
                ' can leave them changed.
                If inventoryValueReport Then
                    plan.Measure = "inventory_value_report"
                    plan.Action = "list"
                    plan.OutputPreference = "pdf"
                End If

            ' Movement reports always use the item_movement measure in PDF. Only a generic
            ' movement request drops the unresolved item and barcode; otherwise they stay for
            ' resolution.
            Case "movement_report"
                plan.Action = "movement"
                plan.DetailLevel = "detail"
                plan.Measure = "item_movement"
                plan.OutputPreference = "pdf"
                If genericInventoryMovementRequest Then
                    plan.RequiresSingleEntity = False
                    ClearEntityIfUnresolved(plan.Entities.Item)
                    ClearEntityIfUnresolved(plan.Entities.Barcode)
                    RemoveNeedResolution(plan, "item")
                    RemoveNeedResolution(plan, "barcode")
                End If

            ' For any other shape, action and detail level follow the measure; an unlisted measure
            ' leaves both as they were.
            Case Else
                If plan.Measure = "item_movement" Then
                    plan.Action = "movement"
                    plan.DetailLevel = "detail"
                ElseIf plan.Measure = "item_balance" Then
                    plan.Action = "balance"
                    plan.DetailLevel = "summary"
                ElseIf plan.Measure = "item_price" Then
                    plan.Action = "lookup"
                    plan.DetailLevel = "summary"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Recognises a request for an item by number, such as بيانات الصنف رقم 15, and turns the plan
    ''' into a single lookup of that id. Movement plans are excluded up front, by measure, by action
    ''' or by movement wording, so they are not turned into detail lookups.
    ''' </summary>
    Private Shared Sub ApplyItemDetailByIdDetection(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If String.Equals(If(plan.Measure, ""), "item_movement", StringComparison.OrdinalIgnoreCase) Then Return
        If String.Equals(If(plan.Action, ""), "movement", StringComparison.OrdinalIgnoreCase) Then Return
        If VelratoCanonicalTerms.ContainsAny(plan.UserText, {"حركة صنف", "حركة الصنف", "حركة المخزون", "حركة المخزن"}) Then Return

        ' The digits are normalized before matching, so the patterns and Integer.TryParse work on
        ' the normalized form.
        Dim normalizedText = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(plan.UserText, "")).Trim()
        If normalizedText = "" Then Return

        Dim patterns As String() = {
            "(?:بيانات|معلومات|تفاصيل|اعطني|أعطني|هات)?\s*(?:الصنف|صنف|item)\s*(?:رقم|#|no\.?)?\s+(\d+)\b",
            "\bitem\s+(\d+)\b"
        }

        ' The first pattern that yields a positive id wins and ends the method. A zero, or a
        ' number too large for Integer, fails the check and the next pattern is tried.
        For Each pattern In patterns
            Dim match = Regex.Match(normalizedText, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If Not match.Success Then Continue For

            Dim parsedId As Integer
            If Not Integer.TryParse(match.Groups(1).Value, parsedId) OrElse parsedId <= 0 Then Continue For

            If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
            plan.Entities.EnsureDefaults()
            If plan.Entities.Item Is Nothing Then plan.Entities.Item = New VelratoEntityRef("item")

            ' The item is set by id with Resolved False and with name and code cleared, so it
            ' still goes through resolution. The example above yields Id 15 and Text 15.
            plan.Entities.Item.EntityType = "item"
            plan.Entities.Item.Text = parsedId.ToString(CultureInfo.InvariantCulture)
            plan.Entities.Item.Id = parsedId
            plan.Entities.Item.Name = ""
            plan.Entities.Item.Code = ""
            plan.Entities.Item.MatchMode = ""
            plan.Entities.Item.Resolved = False

            plan.Measure = "item_details"
            plan.Action = "lookup"
            plan.DetailLevel = "detail"
            plan.QueryShape = "single_lookup"
            plan.RequiresSingleEntity = True
            ' Limit 1 is set here, so Normalize's default-limit step later leaves it alone.
            plan.Limit = 1

            If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()
            If Not plan.NeedsResolution.Contains("item") Then plan.NeedsResolution.Add("item")
            Return
        Next
    End Sub

    ''' <summary>
    ''' Fills or cleans the item and barcode candidates. A resolved item with a positive id is left
    ''' alone. Otherwise the existing item text is cleaned, a barcode value that does not look like
    ''' a barcode is moved into the item, and missing values are read from the text after the item
    ''' and barcode keywords.
    ''' </summary>
    Private Shared Sub NormalizeItemCandidate(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        ' Broad wording (report, list, statement, items, all items), or two or more requested item
        ' fields, marks a request over many items. Such a request does not get an item name pulled
        ' from the text.
        Dim hasExplicitBroadInventoryUniverse = VelratoCanonicalTerms.ContainsAny(
            plan.UserText,
            {"تقرير", "قائمة", "كشف", "الاصناف", "الأصناف", "كل الاصناف", "كل الأصناف", "جميع الاصناف", "جميع الأصناف"}) OrElse
            SilaBusinessRules.GetRequestedItemFields(plan).Count >= 2

        ' A locked item means the lookup is already done: the item and barcode markers are dropped
        ' and an unresolved barcode is cleared.
        If IsResolvedEntityLocked(plan.Entities.Item) Then
            RemoveNeedResolution(plan, "item")
            RemoveNeedResolution(plan, "barcode")
            ClearEntityIfUnresolved(plan.Entities.Barcode)
            Return
        End If

        ' If cleaning changes the text, Name and Code are cleared, and an empty result also drops
        ' the item marker. The cleaner returns NormalizeArabic output, so a pure spelling
        ' normalization already counts as a change.
        If plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.HasUserValue() Then
            Dim currentItemValue = FirstEntityValue(plan.Entities.Item)
            Dim cleanedItemValue = CleanMovementEntityText(currentItemValue, True)
            If Not String.Equals(currentItemValue, cleanedItemValue, StringComparison.Ordinal) Then
                plan.Entities.Item.Text = cleanedItemValue
                plan.Entities.Item.Name = ""
                plan.Entities.Item.Code = ""
                If cleanedItemValue = "" Then RemoveNeedResolution(plan, "item")
            End If
        End If

        ' A barcode value that IsLikelyBarcodeValue rejects is treated as an item name. It fills
        ' the item only when the item is still empty, and the unresolved barcode is cleared either
        ' way.
        If plan.Entities.Barcode IsNot Nothing AndAlso plan.Entities.Barcode.HasUserValue() Then
            Dim barcodeCandidate = FirstEntityValue(plan.Entities.Barcode)
            If barcodeCandidate <> "" AndAlso Not SilaBusinessRules.IsLikelyBarcodeValue(barcodeCandidate) Then
                If plan.Entities.Item Is Nothing Then plan.Entities.Item = New VelratoEntityRef("item")
                If Not plan.Entities.Item.HasUserValue() Then
                    plan.Entities.Item.Text = barcodeCandidate
                End If
                ClearEntityIfUnresolved(plan.Entities.Barcode)
            End If
        End If

        ' A movement plan whose text carries an item cue, according to
        ' ContainsItemMovementEntityCue, still gets its item read from the text, even when broad
        ' wording is present.
        Dim requiresExplicitMovementItem = (String.Equals(If(plan.Measure, ""), "item_movement", StringComparison.OrdinalIgnoreCase) OrElse
                                            String.Equals(If(plan.Action, ""), "movement", StringComparison.OrdinalIgnoreCase)) AndAlso
                                           SilaBusinessRules.ContainsItemMovementEntityCue(plan.UserText)

        If plan.Entities.Item Is Nothing Then plan.Entities.Item = New VelratoEntityRef("item")
        If Not plan.Entities.Item.HasUserValue() Then
            If hasExplicitBroadInventoryUniverse AndAlso Not requiresExplicitMovementItem Then
                ' Do not turn "stock report of items" into an exact item filter.
            Else
                Dim itemCandidate = CleanMovementEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, ItemKeywords), True)
                If itemCandidate <> "" Then
                    plan.Entities.Item.Text = itemCandidate
                End If
            End If
        End If

        ' A barcode is read only from the text after a barcode keyword, and only when it passes
        ' IsLikelyBarcodeValue. An existing barcode value that survived the check above is kept.
        If plan.Entities.Barcode Is Nothing Then plan.Entities.Barcode = New VelratoEntityRef("barcode")
        If Not plan.Entities.Barcode.HasUserValue() Then
            Dim barcodeCandidate = VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, BarcodeKeywords)
            If barcodeCandidate <> "" AndAlso SilaBusinessRules.IsLikelyBarcodeValue(barcodeCandidate) Then
                plan.Entities.Barcode.Text = barcodeCandidate
            End If
        End If
    End Sub

    Private Shared Sub NormalizeStoreCandidate(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        If plan.Entities.Store Is Nothing Then plan.Entities.Store = New VelratoEntityRef("store")
        If plan.Entities.Store.HasUserValue() Then Return

        ' Cleaned in store mode, which strips a leading في or داخل instead of cutting at store
        ' words, so a candidate 'داخل الفرع' becomes 'الفرع'.
        Dim storeCandidate = CleanMovementEntityText(
            VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, StoreKeywords),
            False)
        If storeCandidate <> "" Then
            plan.Entities.Store.Text = storeCandidate
        End If

    End Sub

    ''' <summary>
    ''' Adds inventory movement filters from the wording and fills an account candidate. Applies
    ''' only to item_movement or movement plans in the items or inventory domain.
    ''' </summary>
    Private Shared Sub ApplyInventoryMovementReportFilters(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        Dim measureValue = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Dim actionValue = (If(plan.Action, "")).Trim().ToLowerInvariant()
        If measureValue <> "item_movement" AndAlso actionValue <> "movement" Then Return
        If plan.Domain <> "items" AndAlso plan.Domain <> "inventory" Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return

        ' Each flag is checked on its own: grouped wording sets inventory_movement_mode to
        ' grouped, waiting or pending wording sets document_wait, and reservation wording sets
        ' reserved.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المجمعة", "مجمعة", "تجميعي", "تجميعية"}) Then
            EnsureFilter(plan, "inventory_movement_mode", "=", "grouped")
        End If
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المنتظرة", "منتظرة", "معلقة", "المعلقة", "انتظار"}) Then
            EnsureFilter(plan, "document_wait", "=", "1")
        End If
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المحجوزة", "محجوزة", "حجز", "محجوز"}) Then
            EnsureFilter(plan, "reserved", "=", "1")
        End If

        ' The text after the مندوب cue and after the shipping-company cue becomes a contains
        ' filter on the matching name field.
        Dim mandobName = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, {"المندوب", "مندوب"}))
        If mandobName <> "" Then
            EnsureFilter(plan, "mandob_name", "contains", mandobName)
        End If

        Dim shippingCompanyName = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, {"شركة الشحن", "شركة شحن", "الشحن"}))
        If shippingCompanyName <> "" Then
            EnsureFilter(plan, "shipping_company_name", "contains", shippingCompanyName)
        End If

        ' Matched on the raw user text rather than the normalized one. The cue is a work order
        ' phrase, a manufacturing order phrase or the literal GarmetraAmal, with an optional رقم
        ' before the digits.
        Dim workOrderMatch = Regex.Match(
            If(plan.UserText, ""),
            "(?:أمر\s+العمل|امر\s+العمل|أمر\s+تصنيع|امر\s+تصنيع|GarmetraAmal)\s*(?:رقم\s*)?(\d+)",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If workOrderMatch.Success Then
            EnsureFilter(plan, "work_order_id", "=", workOrderMatch.Groups(1).Value)
        End If


        ' Any mention of السداد sets the invoice_date_scope filter to sadad.
        If normalizedText.Contains("السداد") OrElse
           normalizedText.Contains("تاريخ السداد") Then
            EnsureFilter(plan, "invoice_date_scope", "=", "sadad")
        End If

        ' Matches a الصلاحية cue followed by a year-first or day-first date with - or /
        ' separators. Date.TryParse reads the date with the current culture, so a form such as
        ' 05/06/2024 depends on it. The result is stored as yyyy-MM-dd in the invariant culture.
        Dim slahiaDateMatch = Regex.Match(
            normalizedText,
            "(?:الصلاحية|تاريخ\s+الصلاحية)\s*(?:=|بتاريخ|في)?\s*(\d{4}[-/]\d{1,2}[-/]\d{1,2}|\d{1,2}[-/]\d{1,2}[-/]\d{4})",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If slahiaDateMatch.Success Then
            Dim parsedDate As Date
            If Date.TryParse(slahiaDateMatch.Groups(1).Value, parsedDate) Then
                EnsureFilter(plan, "slahia_date", "=", parsedDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            End If
        End If

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.Entities.Account Is Nothing Then plan.Entities.Account = New VelratoEntityRef("account")

        ' The account is taken from the text only when the plan has none, and it is not marked for
        ' resolution here.
        If Not plan.Entities.Account.HasUserValue() Then
            Dim accountText = ExtractInventoryMovementAccountText(plan.UserText)
            If accountText <> "" Then
                plan.Entities.Account.Text = accountText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a customer, supplier or account name from movement wording and cuts it at the first
    ''' following dimension word.
    ''' </summary>
    Private Shared Function ExtractInventoryMovementAccountText(userText As String) As String
        Dim cleaned = (If(userText, "")).Trim()
        If cleaned = "" Then Return ""

        Dim candidate = VelratoCanonicalTerms.ExtractTextAfterKeywords(
            cleaned,
            {"للعميل", "العميل", "للمورد", "المورد", "للحساب", "الحساب"})
        candidate = CleanInvoiceEntityText(candidate)
        If candidate = "" Then Return ""

        ' After the invoice clean-up, everything from the first of these words to the end is
        ' dropped: in, inside, store, cost center, مندوب, shipping company, work order, this
        ' month, last month, current year. For example, a candidate 'النور في الفرع' becomes
        ' 'النور'.
        candidate = Regex.Replace(
            candidate,
            "\s+(في|داخل|مخزن|المخزن|مركز\s+تكلفة|مندوب|شركة\s+الشحن|أمر\s+العمل|امر\s+العمل|هذا\s+الشهر|الشهر\s+الماضي|السنة\s+الحالية).*$",
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

        Return candidate
    End Function

    ''' <summary>
    ''' Strips dates, cost words, and store or cost-center tails from an item or store candidate.
    ''' Once StripCostCenterSegment has run, the value is in NormalizeArabic form.
    ''' </summary>
    Private Shared Function CleanMovementEntityText(value As String, isItemText As Boolean) As String
        Dim cleaned = (If(value, "")).Trim()
        If cleaned = "" Then Return ""

        ' Spaces are collapsed first, so the later patterns can match phrases such as هذا الشهر,
        ' which are written with single spaces.
        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        cleaned = RemoveItemFilterTrailingColumnClause(cleaned)
        cleaned = StripCostCenterSegment(cleaned)
        ' Everything from the first standalone range word (from, to, until, during) to the end is
        ' cut. For example, 'سكر من 2024-01-01 الى 2024-01-31' becomes 'سكر'.
        cleaned = Regex.Replace(
            cleaned,
            "\s+(من|الى|إلى|لغاية|حتى|خلال)\s+.*$",
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        ' Next a trailing relative date (this month, current month, today, yesterday) is dropped.
        ' After that, a trailing cost phrase is dropped, optionally led by مع.
        cleaned = Regex.Replace(
            cleaned,
            "\s+(هذا الشهر|الشهر الحالي|اليوم|امس|أمس)\s*$",
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        Dim costSuffixPattern = "\s+(مع\s+)?(التكلفة|التكلفه|تكلفة|تكلفه|الكلفة|الكلفه|كلفة|كلفه|سعر التكلفة|سعر التكلفه|بالكلفة|بالكلفه|بالتكلفة|بالتكلفه)\s*$"
        cleaned = Regex.Replace(
            cleaned,
            costSuffixPattern,
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

        ' In item mode, a trailing store clause is cut. A value that is nothing but an in-store
        ' phrase, or the lone word في, becomes empty, so a store phrase is not kept as the item.
        If isItemText Then
            cleaned = Regex.Replace(
                cleaned,
                "\s+(في|داخل|ب)?\s*(المخزن|مخزن|المستودع|مستودع)\s+.*$",
                "",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

            Dim normalizedCheck = VelratoCanonicalTerms.NormalizeArabic(cleaned).Trim()
            If normalizedCheck.StartsWith("في المخزن", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedCheck.StartsWith("داخل المخزن", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedCheck.StartsWith("بالمخزن", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedCheck = "في" Then
                Return ""
            End If
        Else
            cleaned = Regex.Replace(
                cleaned,
                "^(في|داخل)\s+",
                "",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        End If

        ' Leading and trailing colons, Arabic commas and hyphens are trimmed last.
        Return cleaned.Trim(":"c, "،"c, "-"c).Trim()
    End Function

    ''' <summary>
    ''' Reads item filters from the text for list and aggregate plans: text filters on name,
    ''' category, classification, group and barcode; numeric filters from the business rules; and
    ''' fixed reorder and out-of-stock flags. EnsureFilter refuses a field the plan already has, so
    ''' filters already on the plan, or detected earlier in this method, win over later ones for the
    ''' same field.
    ''' </summary>
    Private Shared Sub EnsureItemListFilters(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()

        Dim appliedFilters As New List(Of Dictionary(Of String, Object))

        ' For analytics measures, name filters that only echo the analytics phrasing are skipped.
        For Each itemTextFilter In DetectItemTextFilters(plan.UserText)
            If itemTextFilter Is Nothing OrElse String.IsNullOrWhiteSpace(itemTextFilter.Field) Then Continue For
            If ShouldSkipInventoryAnalyticsItemNameFilter(plan, itemTextFilter, logContext) Then Continue For
            If EnsureFilter(plan, itemTextFilter.Field, itemTextFilter.Operator, itemTextFilter.Value, itemTextFilter.ValueTo) Then
                appliedFilters.Add(New Dictionary(Of String, Object) From {
                    {"field", itemTextFilter.Field},
                    {"operator", itemTextFilter.Operator},
                    {"value", itemTextFilter.Value},
                    {"value_to", itemTextFilter.ValueTo}
                })
                LogItemListFilter(logContext, itemTextFilter.Field, itemTextFilter.Operator, itemTextFilter.Value, itemTextFilter.ValueTo)
            End If
        Next

        ' Numeric filters come from the business rules and follow the same rule that the first
        ' filter for a field wins.
        For Each numericFilter In SilaBusinessRules.DetectItemNumericFilters(plan.UserText)
            If numericFilter Is Nothing OrElse String.IsNullOrWhiteSpace(numericFilter.Field) Then Continue For
            If EnsureFilter(plan, numericFilter.Field, numericFilter.Operator, numericFilter.Value, numericFilter.ValueTo) Then
                appliedFilters.Add(New Dictionary(Of String, Object) From {
                    {"field", numericFilter.Field},
                    {"operator", numericFilter.Operator},
                    {"value", numericFilter.Value},
                    {"value_to", numericFilter.ValueTo}
                })
                LogItemListFilter(logContext, numericFilter.Field, numericFilter.Operator, numericFilter.Value, numericFilter.ValueTo)
            End If
        Next

        Dim normalizedText = If(plan.UserText, "")
        ' Shortage or reorder wording adds reorder_needed = true; these words are matched against
        ' the raw user text.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"الناقصة", "ناقص", "حد الطلب", "إعادة الطلب", "اعاده الطلب"}) Then
            If EnsureFilter(plan, "reorder_needed", "=", "true") Then
                appliedFilters.Add(New Dictionary(Of String, Object) From {
                    {"field", "reorder_needed"},
                    {"operator", "="},
                    {"value", "true"}
                })
                LogItemListFilter(logContext, "reorder_needed", "=", "true", "")
            End If
        End If

        ' Out-of-stock wording adds item_balance = 0, unless an item_balance filter is already
        ' present.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"نفد", "منتهي", "غير متوفر", "بدون رصيد", "رصيدها صفر"}) Then
            If EnsureFilter(plan, "item_balance", "=", "0") Then
                appliedFilters.Add(New Dictionary(Of String, Object) From {
                    {"field", "item_balance"},
                    {"operator", "="},
                    {"value", "0"}
                })
                LogItemListFilter(logContext, "item_balance", "=", "0", "")
            End If
        End If


        Dim relevantFilters = GetItemRelevantFilters(plan)
    End Sub

    ''' <summary>
    ''' Adds the default item sort: analytics sorting for analytics measures, a balance ranking for
    ''' ranking requests, and otherwise an ascending name sort when no sort exists.
    ''' </summary>
    Private Shared Sub EnsureItemListSorting(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.Sort Is Nothing Then plan.Sort = New List(Of VelratoPlanSort)()

        If SilaBusinessRules.IsInventoryAnalyticsMeasure(plan.Measure) Then
            EnsureInventoryAnalyticsSorting(plan)
        ElseIf plan.Action = "ranking" OrElse HasItemRankingSortIntent(plan.UserText) Then
            If Not HasSort(plan, "item_balance") Then
                plan.Sort.Add(New VelratoPlanSort() With {
                    .Field = "item_balance",
                    .Direction = "desc"
                })
            End If
            If Not plan.Limit.HasValue OrElse plan.Limit.Value <= 0 OrElse plan.Limit.Value > 10 Then
                plan.Limit = 10
            End If
        Else
            ' Only an empty sort list gets the name default, so any sort given by the model is
            ' kept.
            If plan.Sort.Count = 0 Then
                plan.Sort.Add(New VelratoPlanSort() With {.Field = "item_name", .Direction = "asc"})
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one sort for the analytics measure, but only when the plan has no sort at all.
    ''' </summary>
    Private Shared Sub EnsureInventoryAnalyticsSorting(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.Sort Is Nothing Then plan.Sort = New List(Of VelratoPlanSort)()
        If plan.Sort.Count > 0 Then Return

        Dim measure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Select Case measure
            Case "least_sold_items"
                plan.Sort.Add(New VelratoPlanSort() With {.Field = "sold_qty", .Direction = "asc"})
            Case "most_sold_items"
                plan.Sort.Add(New VelratoPlanSort() With {.Field = "sold_qty", .Direction = "desc"})
            ' Profitability sorts by profit descending unless the text asks for the least
            ' profitable items, which flips the sort to ascending.
            Case "item_profitability"
                Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, "")).ToLowerInvariant()
                Dim direction = If(VelratoCanonicalTerms.ContainsAny(normalizedText, {
                                      "الأقل ربحا", "الاقل ربحا", "أقل ربحا", "اقل ربحا"
                                  }), "asc", "desc")
                plan.Sort.Add(New VelratoPlanSort() With {.Field = "profit_value", .Direction = direction})
            Case "low_stock_items", "out_of_stock_items"
                plan.Sort.Add(New VelratoPlanSort() With {.Field = "item_balance", .Direction = "asc"})
            ' Every other analytics measure, such as the slow-moving and unsold ones, sorts by
            ' sold quantity ascending.
            Case Else
                plan.Sort.Add(New VelratoPlanSort() With {.Field = "sold_qty", .Direction = "asc"})
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the requested fields with the columns named in an explicit column clause. The plan
    ''' is untouched when there is no clause, or when none of its columns map to a field.
    ''' </summary>
    Private Shared Sub ApplyExplicitItemColumnClause(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        Dim clause = ""
        If Not SilaBusinessRules.TryExtractExplicitItemColumnClause(plan.UserText, clause) Then Return

        Dim textAliases As List(Of String) = Nothing
        Dim projectionFields = SilaBusinessRules.ParseItemProjectionFieldsFromText(clause, textAliases)
        If projectionFields.Count = 0 Then Return

        plan.RequestedFields = projectionFields
    End Sub

    ''' <summary>
    ''' Tells a ranking request apart from a numeric comparison.
    ''' </summary>
    Private Shared Function HasItemRankingSortIntent(userText As String) As Boolean
        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalizedText = "" Then Return False

        ' Highest, a standalone top, or ترتيب mark a ranking at once, before the comparison check,
        ' so اعلى من still counts as a ranking.
        If normalizedText.Contains("اعلى") OrElse
           Regex.IsMatch(normalizedText, "(^|\s)top(\s|$)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) OrElse
           normalizedText.Contains("ترتيب") Then
            Return True
        End If

        ' Comparison phrases (greater than, more than, less than, smaller than) mean a numeric
        ' filter, not a ranking, so 'رصيد اكبر من 10' returns False.
        If normalizedText.Contains("اكبر من") OrElse normalizedText.Contains("اكثر من") OrElse
           normalizedText.Contains("اقل من") OrElse normalizedText.Contains("اصغر من") Then
            Return False
        End If

        ' Otherwise, biggest or most followed by a number or an items noun is a ranking, so 'اكبر
        ' 10 اصناف' returns True.
        Return Regex.IsMatch(
            normalizedText,
            "(?:اكبر|اكثر)\s+(?:\d+|اصناف|الاصناف|المنتجات|المواد)",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    End Function

    ''' <summary>
    ''' Case-insensitive check for a sort on the given field; Nothing entries and a Nothing list
    ''' count as no sort.
    ''' </summary>
    Private Shared Function HasSort(plan As SilaQueryPlan, fieldName As String) As Boolean
        If plan Is Nothing OrElse plan.Sort Is Nothing Then Return False
        For Each sortItem In plan.Sort
            If sortItem Is Nothing Then Continue For
            If String.Equals(If(sortItem.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds a filter only if no filter for the same field, compared case-insensitively, is already
    ''' on the plan; the existing one wins whatever its operator or value. Returns True only when a
    ''' filter was added. For example, with item_balance &gt; 0 present, EnsureFilter(plan,
    ''' "item_balance", "=", "0") returns False and changes nothing. Field and operator are stored
    ''' exactly as passed.
    ''' </summary>
    Private Shared Function EnsureFilter(plan As SilaQueryPlan, fieldName As String, operatorValue As String, value As String, Optional valueTo As String = "") As Boolean
        If plan Is Nothing Then Return False
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            If String.Equals(filterItem.Field, fieldName, StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
        Next

        plan.Filters.Add(New VelratoPlanFilter() With {
            .Field = fieldName,
            .Operator = operatorValue,
            .Value = value,
            .ValueTo = valueTo
        })
        Return True
    End Function

    Private Shared Sub LogItemListFilter(logContext As SilaAiLogContext, fieldName As String, operatorValue As String, value As String, valueTo As String)
        Dim payload As New Dictionary(Of String, Object) From {
            {"field", fieldName},
            {"operator", operatorValue},
            {"value", value}
        }
        payload("value_to") = If(String.IsNullOrWhiteSpace(valueTo), Nothing, valueTo)

        Select Case (If(fieldName, "")).Trim().ToLowerInvariant()
            Case "item_name", "item_category", "item_group", "item_classification", "item_barcode", "barcode"
            Case Else
        End Select

        If String.Equals(If(fieldName, ""), "item_name", StringComparison.OrdinalIgnoreCase) AndAlso
           String.Equals(If(operatorValue, ""), "contains", StringComparison.OrdinalIgnoreCase) Then
            SilaBusinessRules.ExpandItemNameSearchTerms(value)
        End If

        Select Case (If(fieldName, "")).Trim().ToLowerInvariant()
            Case "item_balance", "item_melsavel", "stock_qty", "stock_balance"
            Case "item_price"
            Case "item_cost"
            Case "item_id"
            Case "item_reorder_level"
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Collects item text filters from the text, with its digits normalized first. The name filter
    ''' is worked out first but added last, and only if its value is not really the tail of a
    ''' category, classification or group clause.
    ''' </summary>
    Private Shared Function DetectItemTextFilters(userText As String) As List(Of VelratoPlanFilter)
        Dim filters As New List(Of VelratoPlanFilter)()
        Dim source = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, "")).Trim()
        If source = "" Then Return filters

        Dim itemNameFilter = ExtractItemNameTextFilter(source)
        ' Category, classification and group default to equality when no operator word is found;
        ' barcode defaults to contains.
        Dim categoryFilter = ExtractTextFieldFilter(source, "(?:فئتها|الفئة|فئة)", "item_category", "=")
        If categoryFilter IsNot Nothing Then filters.Add(categoryFilter)

        Dim classificationFilter = ExtractTextFieldFilter(source, "(?:تصنيفها|التصنيف|تصنيف)", "item_classification", "=")
        If classificationFilter IsNot Nothing Then filters.Add(classificationFilter)

        Dim groupFilter = ExtractTextFieldFilter(source, "(?:المجموعة|مجموعة|group)", "item_group", "=")
        If groupFilter IsNot Nothing Then filters.Add(groupFilter)

        Dim barcodeFilter = ExtractTextFieldFilter(source, "(?:الباركود|باركود|barcode)", "item_barcode", "contains")
        If barcodeFilter IsNot Nothing Then filters.Add(barcodeFilter)

        ' For example, a name value that ends with the group value found above is taken to be the
        ' group clause, and the name filter is dropped.
        If itemNameFilter IsNot Nothing AndAlso Not IsItemNameFallbackActuallyFieldClause(
           itemNameFilter,
           categoryFilter,
           classificationFilter,
           groupFilter) Then
            filters.Add(itemNameFilter)
        End If

        Return filters
    End Function

    ''' <summary>
    ''' For analytics measures, tells whether an item_name filter merely restates the request, such
    ''' as best-selling or least-selling wording, so that EnsureItemListFilters can skip it.
    ''' </summary>
    Private Shared Function ShouldSkipInventoryAnalyticsItemNameFilter(
        plan As SilaQueryPlan,
        filterItem As VelratoPlanFilter,
        logContext As SilaAiLogContext) As Boolean
        If plan Is Nothing OrElse filterItem Is Nothing Then Return False
        If Not SilaBusinessRules.IsInventoryAnalyticsMeasure(plan.Measure) Then Return False
        If Not String.Equals(If(filterItem.Field, ""), "item_name", StringComparison.OrdinalIgnoreCase) Then Return False

        Dim rawValue = (If(filterItem.Value, "")).Trim()
        If rawValue = "" Then Return False

        Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(rawValue).ToLowerInvariant()
        ' Skips a value that starts like a clause, contains one of the fixed phrasings, or has
        ' most or least followed within 50 characters by a sales, selling, movement or profit
        ' word. For example, 'الاكثر مبيعا هذا الشهر' is skipped through the regular expression
        ' alone.
        Return IsItemTextFilterValueActuallyClause(rawValue) OrElse
               VelratoCanonicalTerms.ContainsAny(
                   normalizedValue,
                   {
                       "الأكثر مبيعا", "الاكثر مبيعا", "أكثر مبيعا", "اكثر مبيعا",
                       "الأقل مبيعا", "الاقل مبيعا", "أقل مبيعا", "اقل مبيعا",
                       "قيمة مبيعات", "قيمه مبيعات", "قائمة اصناف", "قائمه اصناف"
                   }) OrElse
               Regex.IsMatch(
                   normalizedValue,
                   "(أكثر|اكثر|أقل|اقل).{0,50}(مبيع|بيع|مبيعات|حركة|حركه|ربح)",
                   RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    End Function

    ''' <summary>
    ''' Returns True when the item name value ends with, but is not equal to, the value of one of
    ''' the field filters; in that case the name match was really the field clause.
    ''' </summary>
    Private Shared Function IsItemNameFallbackActuallyFieldClause(
        itemNameFilter As VelratoPlanFilter,
        ParamArray fieldFilters As VelratoPlanFilter()) As Boolean
        If itemNameFilter Is Nothing Then Return False

        Dim itemNameValue = (If(itemNameFilter.Value, "")).Trim()
        If itemNameValue = "" OrElse fieldFilters Is Nothing Then Return False

        For Each fieldFilter In fieldFilters
            If fieldFilter Is Nothing Then Continue For
            Dim fieldValue = (If(fieldFilter.Value, "")).Trim()
            ' Equal values are not counted, so a name value identical to a group value keeps the
            ' name filter. For example, name 'مجموعة مشروبات' with group value 'مشروبات' returns
            ' True.
            If fieldValue = "" OrElse String.Equals(itemNameValue, fieldValue, StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            If itemNameValue.EndsWith(fieldValue, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Finds an item name filter with an explicit operator and falls back to a contains filter from
    ''' ExtractItemNameContainsValue. Returns Nothing when neither finds a value.
    ''' </summary>
    Private Shared Function ExtractItemNameTextFilter(source As String) As VelratoPlanFilter
        ' Order matters: each negated form is listed before its positive form, so لا تحتوي is read
        ' as not_contains instead of matching تحتوي.
        Dim operatorPatterns As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("(?:لا\s+تحتوي|لا\s+تحتوى|لا\s+يحتوي|not\s+contains|does\s+not\s+contain)", "not_contains"),
            New KeyValuePair(Of String, String)("(?:تحتوي|تحتوى|يحتوي|contains|فيه|فيها)", "contains"),
            New KeyValuePair(Of String, String)("(?:لا\s+تساوي|لا\s+يساوي|not\s+equal)", "<>"),
            New KeyValuePair(Of String, String)("(?:يساوي|تساوي|=|هو|هي)", "="),
            New KeyValuePair(Of String, String)("(?:يبدأ\s*(?:ب|بـ|with)|تبدا\s*(?:ب|بـ|with)|starts\s+with)", "starts_with"),
            New KeyValuePair(Of String, String)("(?:ينتهي\s*(?:ب|بـ|with)|تنتهي\s*(?:ب|بـ|with)|ends\s+with)", "ends_with")
        }
        ' The prefix covers the name words, item name in Arabic and English, and items followed by
        ' an optional relative pronoun and an optional word for their name.
        Dim namePrefix = "(?:اسم(?:اء|ائها)?(?:\s+الصنف)?|اسم الصنف|item\s*name|(?:الأصناف|الاصناف|أصناف|اصناف)\s+(?:التي|التى)?\s*(?:اسمها|اسمائها)?)"

        ' The first operator whose pattern matches and whose cleaned value is not empty wins. For
        ' example, 'الاصناف التي اسمها تحتوي على سكر' gives item_name contains سكر.
        For Each operatorPattern In operatorPatterns
            ' An optional relative pronoun may sit between the prefix and the operator, and an
            ' optional على or اسم may follow the operator; the value runs to the end of the text.
            Dim pattern = namePrefix & "\s*(?:الذي|التي|التى)?\s*" & operatorPattern.Key & "\s*(?:على|اسم)?\s+(.+)$"
            Dim match = Regex.Match(source, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If match.Success Then
                Dim itemNameValue = CleanItemTextFilterValue(match.Groups(1).Value)
                If itemNameValue <> "" Then
                    Return New VelratoPlanFilter() With {
                        .Field = "item_name",
                        .Operator = operatorPattern.Value,
                        .Value = itemNameValue
                    }
                End If
            End If
        Next

        Dim containsValue = ExtractItemNameContainsValue(source)
        If containsValue <> "" Then
            Return New VelratoPlanFilter() With {
                .Field = "item_name",
                .Operator = "contains",
                .Value = containsValue
            }
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same approach as the item name filter, for a field cue given as a pattern. Here the contains
    ''' forms absorb an optional على and the equals form also accepts a colon. Without an operator
    ''' word, the value after the cue gets defaultOperator.
    ''' </summary>
    Private Shared Function ExtractTextFieldFilter(source As String, fieldPattern As String, fieldName As String, defaultOperator As String) As VelratoPlanFilter
        Dim operatorPatterns As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("(?:لا\s+تحتوي|لا\s+تحتوى|لا\s+يحتوي|not\s+contains|does\s+not\s+contain)\s*(?:على)?", "not_contains"),
            New KeyValuePair(Of String, String)("(?:تحتوي|تحتوى|يحتوي|contains|فيه|فيها)\s*(?:على)?", "contains"),
            New KeyValuePair(Of String, String)("(?:لا\s+تساوي|لا\s+يساوي|not\s+equal)", "<>"),
            New KeyValuePair(Of String, String)("(?:يساوي|تساوي|=|هو|هي|:)", "="),
            New KeyValuePair(Of String, String)("(?:يبدأ\s*(?:ب|بـ|with)|تبدا\s*(?:ب|بـ|with)|starts\s+with)", "starts_with"),
            New KeyValuePair(Of String, String)("(?:ينتهي\s*(?:ب|بـ|with)|تنتهي\s*(?:ب|بـ|with)|ends\s+with)", "ends_with")
        }

        For Each operatorPattern In operatorPatterns
            ' For example, with the group cue, 'مجموعة تحتوي على مشروبات' gives item_group
            ' contains مشروبات, while 'المجموعة مشروبات' reaches the fallback and gives item_group
            ' = مشروبات.
            Dim pattern = fieldPattern & "\s*" & operatorPattern.Key & "\s+(.+)$"
            Dim match = Regex.Match(source, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If match.Success Then
                Dim fieldValue = CleanItemTextFilterValue(match.Groups(1).Value)
                If fieldValue <> "" Then
                    Return New VelratoPlanFilter() With {
                        .Field = fieldName,
                        .Operator = operatorPattern.Value,
                        .Value = fieldValue
                    }
                End If
            End If
        Next

        ' The fallback is tried only after every operator form failed to give a value.
        Dim fallbackValue = ExtractTextFieldValue(source, fieldPattern)
        If fallbackValue <> "" Then
            Return New VelratoPlanFilter() With {
                .Field = fieldName,
                .Operator = defaultOperator,
                .Value = fallbackValue
            }
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Extracts a contains value for the item name from three phrasings: name contains X, items
    ''' that contain X, and a bare items X.
    ''' </summary>
    Private Shared Function ExtractItemNameContainsValue(source As String) As String
        ' The third pattern accepts an optional leading ب and skips a definite article before the
        ' value, and its lookahead refuses items followed by التي. For example, 'اعرض اصناف السكر'
        ' gives سكر.
        Dim patterns As String() = {
            "(?:اسم(?:اء|ائها)?(?:\s+الصنف)?|اسم الصنف|item\s*name)\s*(?:الذي|التي|التى)?\s*(?:يحتوي|تحتوي|تحتوى|contains)\s*(?:على)?\s+(.+)$",
            "(?:الأصناف|الاصناف|أصناف|اصناف)\s+(?:التي|التى)?\s*(?:اسمها|اسمائها)?\s*(?:تحتوي|تحتوى|يحتوي|contains)\s*(?:على)?\s+(.+)$",
            "(?:^|\s)(?:ب)?(?:أصناف|اصناف|الأصناف|الاصناف)\s+(?!(?:التي|التى)\s)(?:ال|الـ)?\s*(.+)$"
        }

        For Each pattern In patterns
            Dim match = Regex.Match(source, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If Not match.Success Then Continue For

            Dim value = CleanItemTextFilterValue(match.Groups(1).Value)
            Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(value).ToLowerInvariant()
            ' A value that starts like another clause (relative pronoun, name, balance,
            ' classification or group) is rejected, and the next pattern is tried.
            If value <> "" AndAlso
               Not IsItemTextFilterValueActuallyClause(value) AndAlso
               Not normalizedValue.StartsWith("التي", StringComparison.OrdinalIgnoreCase) AndAlso
               Not normalizedValue.StartsWith("التى", StringComparison.OrdinalIgnoreCase) AndAlso
               Not normalizedValue.StartsWith("اسم", StringComparison.OrdinalIgnoreCase) AndAlso
               Not normalizedValue.StartsWith("رصيد", StringComparison.OrdinalIgnoreCase) AndAlso
               Not normalizedValue.StartsWith("تصنيف", StringComparison.OrdinalIgnoreCase) AndAlso
               Not normalizedValue.StartsWith("مجموعة", StringComparison.OrdinalIgnoreCase) Then
                Return value
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Fallback for ExtractTextFieldFilter: takes the rest of the text after the cue, allowing an
    ''' optional equals word or colon, and cleans it like any item filter value.
    ''' </summary>
    Private Shared Function ExtractTextFieldValue(source As String, fieldPattern As String) As String
        Dim pattern = fieldPattern & "\s*(?:يساوي|تساوي|=|هو|هي|:)?\s+(.+)$"
        Dim match = Regex.Match(source, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return ""

        Return CleanItemTextFilterValue(match.Groups(1).Value)
    End Function

    ''' <summary>
    ''' Cuts a trailing column list or inline column choice off a filter value, so it is not
    ''' mistaken for part of the name.
    ''' </summary>
    Private Shared Function RemoveItemFilterTrailingColumnClause(value As String) As String
        Dim cleaned = (If(value, "")).Trim()
        If cleaned = "" Then Return ""

        ' Everything from a column marker to the end is removed, including an optional colon. The
        ' markers are the Arabic words for columns or required columns, 'columns', and the other
        ' literals in the group. For example, 'سكر الأعمدة: الاسم' becomes 'سكر'.
        Dim columnPreviewMarker = "\s+(?:الأعمدة\s+المطلوبة|الاعمدة\s+المطلوبة|الأعمدة|الاعمدة|columns|ط§ظ„ط£ط¹ظ…ط¯ط©\s+ط§ظ„ظ…ط·ظ„ظˆط¨ط©|ط§ظ„ط§ط¹ظ…ط¯ط©\s+ط§ظ„ظ…ط·ظ„ظˆط¨ط©|ط§ظ„ط£ط¹ظ…ط¯ط©|ط§ظ„ط§ط¹ظ…ط¯ط©)\s*:?.*$"
        cleaned = Regex.Replace(
            cleaned, columnPreviewMarker, "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

        ' Then everything from a ب-prefixed column word, such as بالسعر or بالرصيد, to the end is
        ' cut, so 'سكر بالسعر' becomes 'سكر'.
        Dim inlineSelectPattern = "\s+ب(?:الاسم|اسم\s+الصنف|رقم\s+الصنف|السعر|الرصيد|التكلفة|التصنيف|المجموعة|الباركود|الوحدة|" &
                                  "ط§ظ„ط§ط³ظ…|ط§ط³ظ…\s+ط§ظ„طµظ†ظپ|ط±ظ‚ظ…\s+ط§ظ„طµظ†ظپ|ط§ظ„ط³ط¹ط±|ط§ظ„ط±طµظٹط¯|" &
                                  "ط§ظ„طھظƒظ„ظپط©|ط§ظ„طھطµظ†ظٹظپ|ط§ظ„ظ…ط¬ظ…ظˆط¹ط©|ط§ظ„ط¨ط§ط±ظƒظˆط¯|ط§ظ„ظˆط" & ChrW(&HAD) & "ط¯ط©" &
                                  ").*$"
        cleaned = Regex.Replace(cleaned, inlineSelectPattern, "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

        Return cleaned
    End Function

    ''' <summary>
    ''' Returns True when a value starts with a word that opens another clause instead of naming an
    ''' item: the relative pronoun, name, balance, classification or group, or one of the other
    ''' literals listed. For example, 'رصيدها اكبر من 5' returns True.
    ''' </summary>
    Private Shared Function IsItemTextFilterValueActuallyClause(value As String) As Boolean
        Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant().Trim()
        If normalizedValue = "" Then Return False

        Return normalizedValue.StartsWith("التي", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("التى", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("اسم", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("رصيد", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("صيد", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("تصنيف", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("مجموعة", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("المجموعة", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("ط§ظ„طھظٹ", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("ط§ظ„طھظ‰", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("ط§ط³ظ…", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("ط±طµظٹط¯", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("طھطµظ†ظٹظپ", StringComparison.OrdinalIgnoreCase) OrElse
               normalizedValue.StartsWith("ظ…ط¬ظ…ظˆط¹ط©", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Trims a captured filter value down to the name itself.
    ''' </summary>
    Private Shared Function CleanItemTextFilterValue(value As String) As String
        Dim cleaned = (If(value, "")).Trim()
        If cleaned = "" Then Return ""

        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        cleaned = RemoveItemFilterTrailingColumnClause(cleaned)
        ' Cuts at a trailing balance, classification, group, barcode, cost or price clause, which
        ' may be led by و and a relative pronoun. For example, 'سكر ورصيدها اكبر من 5' becomes
        ' 'سكر'.
        cleaned = Regex.Replace(
            cleaned,
            "\s+(?:و\s*)?(?:التي|التى|الذي|اللى)?\s*(?:رصيد(?:ها|ه)?|صيد(?:ها|ه)?|الرصيد|تصنيف(?:ها|ه)?|التصنيف|مجموعة|المجموعة|باركود|barcode|تكلفة|التكلفة|سعر|السعر).*$",
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        ' Then a leading filler such as على, a name word, or a detached article followed by a
        ' space is removed, so 'على سكر' becomes 'سكر'.
        cleaned = Regex.Replace(
            cleaned,
            "^(?:على|اسم|الاسم|اسماء|أسماء|اسمائها|أسمائها|الـ|ال)\s+",
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        cleaned = cleaned.Trim(":"c, ","c, "."c, "،"c, ";"c, "؛"c, "-"c).Trim()

        ' The listed laptop spellings all map to the English word laptop; any other value is
        ' returned as cleaned, without NormalizeArabic applied.
        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(cleaned).ToLowerInvariant()
        If normalizedText = "لابتوب" OrElse
           normalizedText = "لاب توب" OrElse
           normalizedText = "لاب توب" Then
            Return "laptop"
        End If

        Return cleaned
    End Function

    ''' <summary>
    ''' Removes every marker for the entity type, case-insensitively, walking backwards so removals
    ''' do not skip entries. cost_center and tree_cost count as the same entity in both directions.
    ''' </summary>
    Private Shared Sub RemoveNeedResolution(plan As SilaQueryPlan, entityType As String)
        If plan Is Nothing OrElse plan.NeedsResolution Is Nothing Then Return

        For index = plan.NeedsResolution.Count - 1 To 0 Step -1
            Dim item = plan.NeedsResolution(index)
            Dim isSameEntityResolution = String.Equals(item, entityType, StringComparison.OrdinalIgnoreCase)
            Dim isTreeCostCenterAlias = String.Equals(entityType, "cost_center", StringComparison.OrdinalIgnoreCase) AndAlso
                                        String.Equals(item, "tree_cost", StringComparison.OrdinalIgnoreCase)
            Dim isReverseTreeCostAlias = String.Equals(entityType, "tree_cost", StringComparison.OrdinalIgnoreCase) AndAlso
                                         String.Equals(item, "cost_center", StringComparison.OrdinalIgnoreCase)
            If isSameEntityResolution OrElse isTreeCostCenterAlias OrElse isReverseTreeCostAlias Then
                plan.NeedsResolution.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Blanks an entity's values unless it is resolved. EntityType and Resolved are kept, so the
    ''' slot stays typed.
    ''' </summary>
    Private Shared Sub ClearEntityIfUnresolved(entityRef As VelratoEntityRef)
        If entityRef Is Nothing OrElse entityRef.Resolved Then Return
        entityRef.Text = ""
        entityRef.Name = ""
        entityRef.Code = ""
        entityRef.Id = Nothing
        entityRef.MatchMode = ""
    End Sub

    ''' <summary>
    ''' Locked means resolved to a positive id; an entity with Resolved True but an Id of 0 or
    ''' Nothing is not locked.
    ''' </summary>
    Private Shared Function IsResolvedEntityLocked(entityRef As VelratoEntityRef) As Boolean
        Return entityRef IsNot Nothing AndAlso entityRef.Id.HasValue AndAlso entityRef.Id.Value > 0 AndAlso entityRef.Resolved
    End Function

    ''' <summary>
    ''' Returns Text first, then Name, then Code, trimmed; returns an empty string when all three
    ''' are blank.
    ''' </summary>
    Private Shared Function FirstEntityValue(entityRef As VelratoEntityRef) As String
        If entityRef Is Nothing Then Return ""
        If Not String.IsNullOrWhiteSpace(entityRef.Text) Then Return entityRef.Text.Trim()
        If Not String.IsNullOrWhiteSpace(entityRef.Name) Then Return entityRef.Name.Trim()
        If Not String.IsNullOrWhiteSpace(entityRef.Code) Then Return entityRef.Code.Trim()
        Return ""
    End Function

    ''' <summary>
    ''' Fills the cost center entity and marks it for resolution, using the existing entity value
    ''' or, failing that, the text.
    ''' </summary>
    Private Shared Sub ApplyReportParameterExtraction(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()

        Dim costCenterText = ""
        ' An existing value is written back into Text, so a value held only in Name or Code ends
        ' up in Text, trimmed.
        If plan.Entities.CostCenter IsNot Nothing AndAlso plan.Entities.CostCenter.HasUserValue() Then
            costCenterText = FirstEntityValue(plan.Entities.CostCenter)
        Else
            costCenterText = ExtractCostCenterText(plan.UserText)
        End If

        ' The entity is created if missing, retyped as cost_center and marked for resolution.
        If costCenterText <> "" Then
            If plan.Entities.CostCenter Is Nothing Then
                plan.Entities.CostCenter = New VelratoEntityRef("cost_center")
            End If
            plan.Entities.CostCenter.EntityType = "cost_center"
            plan.Entities.CostCenter.Text = costCenterText
            AddNeedResolution(plan, "cost_center")
        End If
    End Sub

    ''' <summary>
    ''' Finds the text that follows a cost-center cue, in normalized form. The patterns are tried in
    ''' order, and the first one that gives a non-empty cleaned value wins.
    ''' </summary>
    Private Shared Function ExtractCostCenterText(userText As String) As String
        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(userText, ""))
        If normalizedText = "" Then Return ""

        ' The cue allows an optional article and either listed spelling of the cost word, and it
        ' must be followed by whitespace.
        Dim costCenterPrefix = "مركز\s+(?:ال)?(?:تكلفه|كلفه)\s+"
        Dim patterns As String() = {
            "(?:^|\s)(?:ل|ب)?" & costCenterPrefix & "(.+)$",
            "(?:^|\s)(?:حسب\s+)?" & costCenterPrefix & "(.+)$",
            "(?:^|\s)(?:ل|ب)?" & "مراكز\s+(?:ال)?(?:تكلفه|كلفه)\s+" & "(.+)$",
            "(?:^|\s)cost\s*center\s+(.+)$"
        }

        For Each pattern In patterns
            Dim match = Regex.Match(normalizedText, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If Not match.Success Then Continue For

            ' An empty cleaned value, for example a bare number, moves on to the next pattern.
            Dim candidate = CleanCostCenterText(match.Groups(1).Value)
            If candidate <> "" Then Return candidate
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Cuts a cost-center candidate at the first following report dimension and removes dates; a
    ''' purely numeric result is rejected.
    ''' </summary>
    Private Shared Function CleanCostCenterText(value As String) As String
        Dim cleaned = VelratoCanonicalTerms.NormalizeArabic(If(value, ""))
        If cleaned = "" Then Return ""

        ' Cut off trailing report dimensions that often follow the cost center in prose.
        Dim stopPattern = "\s+(?:حساب|الحساب|عميل|العميل|مورد|المورد|صنف|الصنف|مخزن|المخزن|دفتر|الدفتر|نوع\s+الدفتر|من\s+\d{4}[-/]\d{1,2}[-/]\d{1,2}|شهر|اليوم|هذا\s+الشهر|امس|أمس)\b.*$"
        ' For example, 'الفرع الشمالي حساب الصندوق' becomes 'الفرع الشمالي', and 'الفرع من
        ' 2024-01-01' becomes 'الفرع'.
        cleaned = Regex.Replace(cleaned, stopPattern, "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        ' Remove any explicit date expression embedded in the same segment.
        cleaned = Regex.Replace(cleaned, "\b\d{4}[-/]\d{1,2}[-/]\d{1,2}\b", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        ' Trailing separators are trimmed after spaces are collapsed.
        cleaned = cleaned.Trim(" "c, "-"c, ":"c, "،"c, ","c, "."c)

        If cleaned = "" Then Return ""
        ' A bare number such as 15 is not taken as a cost-center name, so ExtractCostCenterText
        ' moves on to its next pattern.
        If Regex.IsMatch(cleaned, "^\d+$", RegexOptions.CultureInvariant) Then Return ""
        Return cleaned
    End Function

    ''' <summary>
    ''' Cuts a cost-center phrase and everything after it out of an entity value, and returns
    ''' NormalizeArabic output. Account and item cleaning use it so that a cost center given in the
    ''' same request is not read as part of the name.
    ''' </summary>
    Private Shared Function StripCostCenterSegment(value As String) As String
        Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(If(value, ""))
        If normalizedValue = "" Then Return ""

        ' Four passes cover the singular cue with an optional for, by, on or حسب prefix; the same
        ' cue without a prefix; the plural cue; and English cost center. Each pass replaces the
        ' tail with a space, so 'الصندوق مركز تكلفه الفرع' becomes 'الصندوق'.
        normalizedValue = Regex.Replace(
            normalizedValue,
            "\s*(?:حسب\s+|ل|ب|على\s+)?مركز\s+(?:ال)?(?:تكلفه|كلفه)\s+.+$",
            " ",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalizedValue = Regex.Replace(
            normalizedValue,
            "\s*(?:حسب\s+)?مركز\s+(?:ال)?(?:تكلفه|كلفه)\s+.+$",
            " ",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalizedValue = Regex.Replace(
            normalizedValue,
            "\s*(?:حسب\s+|ل|ب|على\s+)?مراكز\s+(?:ال)?(?:تكلفه|كلفه)\s+.+$",
            " ",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalizedValue = Regex.Replace(
            normalizedValue,
            "\s*cost\s*center\s+.+$",
            " ",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalizedValue = Regex.Replace(normalizedValue, "\s+", " ").Trim()

        Return normalizedValue
    End Function

    ''' <summary>
    ''' Forces the slot type, trims the text fields and lowercases MatchMode; Id and Resolved are
    ''' not touched.
    ''' </summary>
    Private Shared Sub NormalizeEntity(entityRef As VelratoEntityRef, entityType As String)
        If entityRef Is Nothing Then Return
        entityRef.EntityType = entityType
        entityRef.Text = If(entityRef.Text, "").Trim()
        entityRef.Name = If(entityRef.Name, "").Trim()
        entityRef.Code = If(entityRef.Code, "").Trim()
        entityRef.MatchMode = If(entityRef.MatchMode, "").Trim().ToLowerInvariant()
    End Sub

    ''' <summary>
    ''' Cleans the list in place, walking backwards so RemoveAt does not skip entries. For example,
    ''' {" Customer ", "", Nothing} becomes {"customer"}. Duplicates are kept.
    ''' </summary>
    Private Shared Sub NormalizeStringList(items As List(Of String))
        If items Is Nothing Then Return

        For index = items.Count - 1 To 0 Step -1
            items(index) = If(items(index), "").Trim().ToLowerInvariant()
            If items(index) = "" Then items.RemoveAt(index)
        Next
    End Sub

    ''' <summary>
    ''' Copies the item-related filters into plain dictionaries, turning a blank ValueTo into
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetItemRelevantFilters(plan As SilaQueryPlan) As List(Of Dictionary(Of String, Object))
        Dim relevantFilters As New List(Of Dictionary(Of String, Object))
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return relevantFilters

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Dim fieldName = (If(filterItem.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "item_balance", "item_melsavel", "stock_qty", "stock_balance", "item_name", "item_price", "item_cost", "item_id", "barcode", "item_barcode", "item_reorder_level", "reorder_needed", "item_category", "item_group", "item_classification", "sold_qty"
                    relevantFilters.Add(New Dictionary(Of String, Object) From {
                        {"field", filterItem.Field},
                        {"operator", filterItem.Operator},
                        {"value", filterItem.Value},
                        {"value_to", If(String.IsNullOrWhiteSpace(filterItem.ValueTo), Nothing, filterItem.ValueTo)}
                    })
            End Select
        Next

        Return relevantFilters
    End Function

    ''' <summary>
    ''' Shapes a receipts plan. A detail request goes to ApplyReceiptDetailSemantics. Anything else
    ''' becomes a receipt movement report in PDF with a fixed column list and filters read from the
    ''' text.
    ''' </summary>
    Private Shared Sub ApplyReceiptDomainSemantics(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If Not String.Equals(plan.Domain, "receipts", StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()

        Dim receiptDetailMode = DetermineReceiptDetailMode(plan)
        If receiptDetailMode <> "" Then
            ApplyReceiptDetailSemantics(plan, receiptDetailMode, logContext)
            Return
        End If

        plan.Measure = "receipt_movement_report"
        plan.QueryShape = "list_report"
        plan.Action = "list"
        plan.DetailLevel = "detail"
        plan.RequiresSingleEntity = False
        plan.OutputPreference = "pdf"

        ' The fixed columns replace any requested fields.
        plan.RequestedFields.Clear()
        plan.RequestedFields.AddRange({
            "receipt_id",
            "receipt_no",
            "document_date",
            "debit_account_name",
            "credit_account_name",
            "receipt_amount",
            "receipt_discount",
            "save_user_name",
            "receipt_note"
        })

        ' The book type filter is added only when a book type is detected. The account side filter
        ' is requested in every case, using whatever ResolveReceiptAccountSide returns for the
        ' detected type.
        Dim receiptBookType = SilaBusinessRules.DetectReceiptBookType(plan.UserText)
        If receiptBookType <> "" Then
            EnsureFilter(plan, "receipt_book_type", "=", receiptBookType)
        End If

        Dim accountSide = SilaBusinessRules.ResolveReceiptAccountSide(receiptBookType)
        EnsureFilter(plan, "receipt_account_side", "=", accountSide)
        ' Numeric filters run before the document_type check, so a book number in the text can
        ' supply document_type and avoid the resolution marker.
        ApplyReceiptNumericAndStateFilters(plan)
        If String.IsNullOrWhiteSpace(SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")) Then
            AddNeedResolution(plan, "document_type")
        End If

        NormalizeReceiptAccountCandidate(plan, logContext)
    End Sub

    ''' <summary>
    ''' Batch is tested before single, so a text that qualifies as both is handled as a batch;
    ''' DetermineInvoiceDetailMode tests in the opposite order.
    ''' </summary>
    Private Shared Function DetermineReceiptDetailMode(plan As SilaQueryPlan) As String
        If plan Is Nothing Then Return ""

        If String.Equals(If(plan.Measure, ""), "receipt_detail_batch", StringComparison.OrdinalIgnoreCase) OrElse
           SilaBusinessRules.IsReceiptDetailBatchRequestText(plan.UserText) Then
            Return "batch"
        End If

        If String.Equals(If(plan.Measure, ""), "receipt_detail", StringComparison.OrdinalIgnoreCase) OrElse
           SilaBusinessRules.IsReceiptDetailSingleRequestText(plan.UserText) Then
            Return "single"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Turns a receipts plan into a printable detail request: a batch prints several receipts as a
    ''' list report, and a single receipt is a lookup. Requested fields are cleared, and
    ''' RequiresSingleEntity is False in both modes.
    ''' </summary>
    Private Shared Sub ApplyReceiptDetailSemantics(plan As SilaQueryPlan, detailMode As String, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        plan.RequestedFields.Clear()

        plan.Measure = If(String.Equals(detailMode, "batch", StringComparison.OrdinalIgnoreCase), "receipt_detail_batch", "receipt_detail")
        plan.QueryShape = If(String.Equals(detailMode, "batch", StringComparison.OrdinalIgnoreCase), "list_report", "single_lookup")
        plan.Action = "print"
        plan.DetailLevel = "detail"
        plan.RequiresSingleEntity = False
        plan.OutputPreference = "pdf"
        ' A batch gets one more than the policy's invoice detail batch limit. Normalize's
        ' default-limit step replaces only a missing or non-positive limit.
        If String.Equals(detailMode, "batch", StringComparison.OrdinalIgnoreCase) Then
            plan.Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1
        End If

        ' Book type and account side are added only when a book type is detected. Document_type
        ' resolution is requested only for single receipts that have no document_type value.
        Dim receiptBookType = SilaBusinessRules.DetectReceiptBookType(plan.UserText)
        If receiptBookType <> "" Then
            EnsureFilter(plan, "receipt_book_type", "=", receiptBookType)
            EnsureFilter(plan, "receipt_account_side", "=", SilaBusinessRules.ResolveReceiptAccountSide(receiptBookType))
            If Not String.Equals(detailMode, "batch", StringComparison.OrdinalIgnoreCase) AndAlso String.IsNullOrWhiteSpace(SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")) Then
                AddNeedResolution(plan, "document_type")
            End If
        End If

        ' Shared numeric filters come first, then the receipt number filters, then the account
        ' candidate.
        ApplyReceiptNumericAndStateFilters(plan)
        ApplyReceiptDetailNumberFilters(plan, logContext)
        NormalizeReceiptAccountCandidate(plan, logContext)
    End Sub

    ''' <summary>
    ''' Reads a single receipt number from the text. An automatic-number phrase sets receipt_auto_id
    ''' and ends the method. Otherwise a receipt number phrase, or a bare رقم followed by digits,
    ''' sets receipt_no; the leftmost match in the text wins. For example, 'ايصال رقم 120' gives
    ''' receipt_no 120.
    ''' </summary>
    Private Shared Sub ApplyReceiptDetailNumberFilters(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return

        Dim amalMatch = Regex.Match(normalizedText, "(?:الرقم\s+الالي|الرقم\s+الآلي|رقم\s+الي|رقم\s+آلي)\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If amalMatch.Success Then
            EnsureFilter(plan, "receipt_auto_id", "=", amalMatch.Groups(1).Value)
            Return
        End If

        Dim receiptMatch = Regex.Match(normalizedText, "(?:رقم\s+الايصال|رقم\s+الإيصال|ايصال\s+رقم|إيصال\s+رقم|رقم)\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If receiptMatch.Success Then
            EnsureFilter(plan, "receipt_no", "=", receiptMatch.Groups(1).Value)
        End If
    End Sub

    ''' <summary>
    ''' Reads the receipt filters that reports and detail requests share: book number, number range,
    ''' waiting, deleted and work order.
    ''' </summary>
    Private Shared Sub ApplyReceiptNumericAndStateFilters(plan As SilaQueryPlan)
        If plan Is Nothing Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return

        ' For example, 'دفتر رقم 3' sets document_type to 3.
        Dim documentTypeMatch = Regex.Match(normalizedText, "(?:دفتر|نوع\s+الدفتر)\s+رقم\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If documentTypeMatch.Success Then
            EnsureFilter(plan, "document_type", "=", documentTypeMatch.Groups(1).Value)
        End If

        ' For example, 'من رقم 10 الى 20' sets receipt_id_from >= 10 and receipt_id_to <= 20; both
        ' ends are needed for a match.
        Dim receiptRangeMatch = Regex.Match(normalizedText, "(?:من\s+رقم|رقم)\s*(\d+)\s*(?:الى|إلى|الي|لغاية|حتي|حتى)\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If receiptRangeMatch.Success Then
            EnsureFilter(plan, "receipt_id_from", ">=", receiptRangeMatch.Groups(1).Value)
            EnsureFilter(plan, "receipt_id_to", "<=", receiptRangeMatch.Groups(2).Value)
        End If

        ' Waiting and pending wording sets document_wait, and deleted wording sets deleted; each
        ' is checked on its own.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المنتظرة", "منتظرة", "انتظار", "المعلقة", "معلقة", "المعلق", "معلق"}) Then
            EnsureFilter(plan, "document_wait", "=", "1")
        End If
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المحذوفة", "محذوفة", "المحذوف"}) Then
            EnsureFilter(plan, "deleted", "=", "1")
        End If

        ' Matches a work order cue, optionally led by رقم, or the literals amramal or work order,
        ' followed by digits.
        Dim workOrderPattern As String =
            "(?:امر\s+العمل|أمر\s+العمل|رقم\s+امر\s+العمل|رقم\s+أمر\s+العمل|amramal|work\s*order)\s*(\d+)"

        Dim workOrderMatch = Regex.Match(
            normalizedText,
            workOrderPattern,
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        If workOrderMatch.Success Then
            EnsureFilter(plan, "work_order_id", "=", workOrderMatch.Groups(1).Value)
        End If

    End Sub

    ''' <summary>
    ''' Cleans or fills the account for receipt plans and keeps its resolution marker in step with
    ''' whether an account text exists.
    ''' </summary>
    Private Shared Sub NormalizeReceiptAccountCandidate(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.Entities.Account Is Nothing Then plan.Entities.Account = New VelratoEntityRef("account")

        ' An unlocked existing value loses any cost-center tail, and Name is cleared when the text
        ' changes. StripCostCenterSegment returns normalized text, so a spelling normalization
        ' alone also counts as a change.
        If plan.Entities.Account.HasUserValue() AndAlso Not IsResolvedEntityLocked(plan.Entities.Account) Then
            Dim currentAccountText = FirstEntityValue(plan.Entities.Account)
            Dim cleanedAccountText = StripCostCenterSegment(currentAccountText)
            If Not String.Equals(cleanedAccountText, currentAccountText, StringComparison.Ordinal) Then
                plan.Entities.Account.Text = cleanedAccountText
                plan.Entities.Account.Name = ""
            End If
        End If

        ' Any existing account value is marked for resolution, and the method stops there.
        If plan.Entities.Account.HasUserValue() Then
            AddNeedResolution(plan, "account")
            LogReceiptAccountCandidate(plan, logContext)
            Return
        End If

        ' With no account on the plan, one is read from the text; an empty result removes any
        ' stale account marker.
        Dim accountText = StripCostCenterSegment(ExtractReceiptAccountText(plan.UserText))
        If accountText = "" Then
            RemoveNeedResolution(plan, "account")
            Return
        End If

        plan.Entities.Account.Text = accountText
        plan.Entities.Account.EntityType = "account"
        AddNeedResolution(plan, "account")
        LogReceiptAccountCandidate(plan, logContext)
    End Sub

    ''' <summary>
    ''' Extracts an account name from receipt wording by removing dates, numbers, book references,
    ''' month words and filler words.
    ''' </summary>
    Private Shared Function ExtractReceiptAccountText(userText As String) As String
        Dim cleaned = (If(userText, "")).Trim()
        If cleaned = "" Then Return ""

        ' The longer phrases for receipts of an account come before the bare account words; if
        ' none is found, the whole text is used.
        Dim amountSource = VelratoCanonicalTerms.ExtractTextAfterKeywords(
            cleaned,
            {"إيصالات الحساب", "ايصالات الحساب", "إيصالات حساب", "ايصالات حساب", "تقرير إيصالات الحساب", "تقرير ايصالات الحساب", "الحساب", "حساب"})
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(amountSource <> "", amountSource, cleaned))

        ' Dates and ranges are removed first, so a source 'الصندوق من 2024-01-01 الى 2024-01-31'
        ' becomes 'الصندوق'. Month numbers, with an optional year, and month names are removed as
        ' well.
        Dim datePairPattern = "(?:من\s+)?\d{4}[-/]\d{1,2}[-/]\d{1,2}\s*(?:الى|إلى|الي|لغاية|حتي|حتى)\s*\d{4}[-/]\d{1,2}[-/]\d{1,2}"
        normalized = Regex.Replace(normalized, datePairPattern, " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalized = Regex.Replace(normalized, "(?:من\s+رقم|رقم)\s*\d+\s*(?:الى|إلى|الي|لغاية|حتي|حتى)\s*\d+", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalized = Regex.Replace(normalized, "(?:دفتر|نوع\s+الدفتر)\s+رقم\s*\d+", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalized = Regex.Replace(normalized, "\b\d{4}[-/]\d{1,2}[-/]\d{1,2}\b", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalized = Regex.Replace(normalized, "(?:شهر|الشهر)\s*\d{1,2}(?:\s*(?:سنة|عام)\s*\d{4})?", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Dim arabicMonthPattern = "\b(?:يناير|فبراير|مارس|ابريل|أبريل|نيسان|مايو|يونيو|يوليو|اغسطس|أغسطس|سبتمبر|اكتوبر|أكتوبر|نوفمبر|ديسمبر)\b"
        normalized = Regex.Replace(normalized, arabicMonthPattern, " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        ' Filler words are removed only as whole words, each normalized the same way as the text.
        ' هذا الشهر is listed before الشهر, so the longer phrase is removed before its tail.
        Dim removable = New String() {
            "تقرير", "حركة", "الايصالات", "ايصالات", "الايصال", "ايصال", "سندات", "سند",
            "الدفع", "دفع", "صرف", "القبض", "قبض", "اليوم", "هذا الشهر", "الشهر",
            "المنتظرة", "منتظرة", "المحذوفة", "محذوفة", "الحساب", "حساب", "من", "الى", "الي", "إلى"
        }

        For Each filler In removable
            Dim normalizedFiller = VelratoCanonicalTerms.NormalizeArabic(filler)
            If Not String.IsNullOrWhiteSpace(normalizedFiller) Then
                normalized = Regex.Replace(normalized, "(^|\s)" & Regex.Escape(normalizedFiller) & "(\s|$)", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            End If
        Next

        normalized = Regex.Replace(normalized, "\s+", " ").Trim()
        normalized = normalized.Trim(" "c, "-"c, ":"c, "،"c, ","c, "."c)

        ' Empty, digits-only or single-character leftovers mean there is no account.
        If normalized = "" Then Return ""
        If Regex.IsMatch(normalized, "^\d+$", RegexOptions.CultureInvariant) Then Return ""
        If normalized.Length < 2 Then Return ""
        Return normalized
    End Function

    Private Shared Sub LogReceiptAccountCandidate(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        Dim accountValue = ""
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing Then
            accountValue = FirstEntityValue(plan.Entities.Account)
        End If

        If accountValue <> "" Then
        End If
    End Sub

    ''' <summary>
    ''' Shapes an invoices plan. A detail request goes to ApplyInvoiceDetailSemantics. Anything else
    ''' becomes an invoice movement report with default columns, optional user columns and profit
    ''' columns, plus filters read from the text.
    ''' </summary>
    Private Shared Sub ApplyInvoiceDomainSemantics(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If Not String.Equals(plan.Domain, "invoices", StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()

        Dim detailMode = DetermineInvoiceDetailMode(plan)
        If detailMode <> "" Then
            ApplyInvoiceDetailSemantics(plan, detailMode, logContext)
            Return
        End If

        plan.Measure = "invoice_movement_report"
        plan.QueryShape = "list_report"
        plan.Action = "list"
        plan.DetailLevel = "detail"
        plan.RequiresSingleEntity = False
        plan.OutputPreference = "pdf"
        plan.RequestedFields.Clear()
        plan.RequestedFields.AddRange({
            "invoice_id",
            "invoice_no",
            "document_date",
            "account_name",
            "invoice_total",
            "invoice_discount",
            "invoice_net",
            "invoice_paid",
            "invoice_remaining",
            "invoice_status"
        })
        ' User-named columns replace the defaults, and a marker filter records that the columns
        ' were chosen explicitly.
        Dim projectionFields = ExtractRequestedInvoiceMovementColumns(plan.UserText, logContext)
        If projectionFields.Count > 0 Then
            plan.RequestedFields.Clear()
            plan.RequestedFields.AddRange(projectionFields)
            EnsureFilter(plan, "invoice_movement_columns_requested", "=", "true")
        End If

        ' Profit columns are added after any user columns, so they are appended even to an
        ' explicit column list.
        If SilaBusinessRules.WantsInvoiceProfit(plan) Then
            plan.RequestedFields.Add("invoice_profit")
            plan.RequestedFields.Add("mandob_value")
            EnsureFilter(plan, "include_profit", "=", "true")
        End If


        If String.Equals(If(plan.Measure, ""), "invoice_movement_report", StringComparison.OrdinalIgnoreCase) Then
            plan.OutputPreference = "pdf"
        End If

        ' The form type number and the document_type resolution marker are considered only when an
        ' invoice kind is found. The marker is added for book-style wording when there is no
        ' document_type filter.
        Dim invoiceKind = SilaBusinessRules.DetectInvoiceDocumentKind(plan.UserText)
        If invoiceKind <> "" Then
            EnsureFilter(plan, "invoice_document_kind", "=", invoiceKind)
            Dim typeName = ""
            Dim explicitDocumentType = SilaBusinessRules.DetectInvoiceDocumentType(plan.UserText, typeName)
            If explicitDocumentType.HasValue Then
                EnsureFilter(plan, "invoice_form_type_number", "=", explicitDocumentType.Value.ToString(CultureInfo.InvariantCulture))
            End If
            If LooksLikeExplicitInvoiceSheetRequest(plan.UserText) AndAlso
               String.IsNullOrWhiteSpace(SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")) Then
                AddNeedResolution(plan, "document_type")
            End If
        End If

        ' Payment type is read independently of the invoice kind.
        Dim invoicePaymentType = SilaBusinessRules.DetectInvoicePaymentType(plan.UserText)
        If invoicePaymentType <> "" Then
            EnsureFilter(plan, "invoice_payment_type", "=", invoicePaymentType)
        End If

        ApplyInvoiceNumericAndStateFilters(plan, logContext)
        NormalizeInvoiceEntityCandidates(plan, logContext)
    End Sub

    ''' <summary>
    ''' Turns a request for profits on sales invoices into the sales invoice profit report, with
    ''' fixed sales filters, the requested or default columns, item and text filters, and entity
    ''' candidates. The sales domain it sets is not handled by any of the four domain appliers that
    ''' run later in Normalize.
    ''' </summary>
    Private Shared Sub ApplySalesInvoiceProfitIntent(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, "")).Trim()
        If normalizedText = "" OrElse Not LooksLikeSalesInvoiceProfitReportText(normalizedText) Then Return

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()

        plan.Domain = "sales"
        plan.Action = "list"
        plan.QueryShape = "list_report"
        plan.DetailLevel = "detail"
        plan.Measure = "sales_invoice_profit_report"
        plan.OutputPreference = "pdf"
        plan.RequiresSingleEntity = False

        ' The kind, form type 1 and marker filters are added only if those fields are not already
        ' present.
        EnsureFilter(plan, "invoice_document_kind", "=", "sales")
        EnsureFilter(plan, "invoice_form_type_number", "=", "1")
        EnsureFilter(plan, "sales_invoice_profit_report", "=", "true")

        ' Requested fields are replaced in every case: by the user's columns when any of them map,
        ' otherwise by the defaults.
        Dim columns = ExtractRequestedSalesInvoiceProfitColumns(plan.UserText, logContext)
        plan.RequestedFields.Clear()
        If columns.Count > 0 Then
            plan.RequestedFields.AddRange(columns)
        Else
            plan.RequestedFields.AddRange(GetDefaultSalesInvoiceProfitColumns())
        End If

        ApplySalesInvoiceProfitTextFilters(plan, logContext)
        NormalizeInvoiceEntityCandidates(plan, logContext)
        ' The item entity is read from the text only when NormalizeInvoiceEntityCandidates left it
        ' empty.
        If plan.Entities IsNot Nothing AndAlso plan.Entities.Item IsNot Nothing AndAlso Not plan.Entities.Item.HasUserValue() Then
            Dim itemText = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, ItemKeywords))
            If itemText <> "" Then
                plan.Entities.Item.Text = itemText
                AddNeedResolution(plan, "item")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True for text that mentions profit together with sales or invoices, unless it is
    ''' about a profit-and-loss account, a trading account, an account analysis, an account movement
    ''' or an account statement.
    ''' </summary>
    Private Shared Function LooksLikeSalesInvoiceProfitReportText(normalizedText As String) As Boolean
        Dim cleaned = If(normalizedText, "")
        If cleaned = "" Then Return False

        ' Exclusions come first, so 'حساب الارباح والخسائر' returns False even though it contains
        ' a profit word.
        If VelratoCanonicalTerms.ContainsAny(cleaned,
                                          {"حساب الأرباح والخسائر", "حساب الارباح والخسائر",
                                           "الأرباح والخسائر", "الارباح والخسائر",
                                           "حساب المتاجرة", "تحليل حساب", "حركة حساب", "كشف حساب"}) Then
            Return False
        End If

        If Not VelratoCanonicalTerms.ContainsAny(cleaned,
                                              {"ارباح", "أرباح", "الارباح", "الأرباح", "ربح", "الربح", "هامش ربح", "هامش الربح", "profit"}) Then
            Return False
        End If

        ' For example, 'ارباح فواتير المبيعات' passes all three tests and returns True.
        Return VelratoCanonicalTerms.ContainsAny(cleaned,
                                              {"فواتير المبيعات", "فاتورة المبيعات", "فواتير مبيعات", "فاتورة مبيعات", "المبيعات", "مبيعات", "فواتير"})
    End Function

    ''' <summary>
    ''' Adds the filters a sales profit report can take from the text.
    ''' </summary>
    Private Shared Sub ApplySalesInvoiceProfitTextFilters(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        ' Invoice numeric and state filters come first, then item text filters. Of the item
        ' filters, only the listed item fields are taken, with the field lowercased and any upper
        ' bound dropped.
        ApplyInvoiceNumericAndStateFilters(plan, logContext)

        For Each itemFilter In DetectItemTextFilters(plan.UserText)
            If itemFilter Is Nothing Then Continue For
            Dim field = (If(itemFilter.Field, "")).Trim().ToLowerInvariant()
            If field = "item_group" OrElse field = "item_category" OrElse field = "item_classification" OrElse field = "item_name" OrElse field = "item_id" Then
                EnsureFilter(plan, field, itemFilter.Operator, itemFilter.Value)
            End If
        Next

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return

        ' An item number phrase (رقم الصنف, الصنف رقم, item id) adds item_id = N, unless an
        ' item_id filter already exists.
        Dim itemIdMatch = Regex.Match(
            normalizedText,
            "(?:رقم\s+الصنف|الصنف\s+رقم|item\s*id)\s*(\d+)",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If itemIdMatch.Success Then
            EnsureFilter(plan, "item_id", "=", itemIdMatch.Groups(1).Value)
        End If

        ' A name after the مندوب cue also sets the account role filter to mandob.
        Dim mandobName = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, {"المندوب", "مندوب"}))
        If mandobName <> "" Then
            EnsureFilter(plan, "mandob_name", "contains", mandobName)
            EnsureFilter(plan, "invoice_account_role", "=", "mandob")
        End If

        Dim shippingCompanyName = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, {"شركة الشحن", "شركة شحن", "الشحن"}))
        If shippingCompanyName <> "" Then
            EnsureFilter(plan, "shipping_company_name", "contains", shippingCompanyName)
        End If

        ' Each remaining cue becomes an equality filter with the value ExtractTextValueAfterCue
        ' returns: trade number, car name, car model, glass type, glass color, size and storage
        ' location.
        Dim tradeNumber = ExtractTextValueAfterCue(normalizedText, "(?:الرقم\s+التجاري|رقم\s+تجاري)")
        If tradeNumber <> "" Then
            EnsureFilter(plan, "item_trade_no", "=", tradeNumber)
        End If

        Dim carName = ExtractTextValueAfterCue(normalizedText, "(?:نوع\s+السيارة|اسم\s+السيارة|السيارة)")
        If carName <> "" Then
            EnsureFilter(plan, "item_car_name", "=", carName)
        End If

        Dim carModel = ExtractTextValueAfterCue(normalizedText, "(?:موديل\s+السيارة|موديل)")
        If carModel <> "" Then
            EnsureFilter(plan, "item_car_model", "=", carModel)
        End If

        Dim glassType = ExtractTextValueAfterCue(normalizedText, "(?:نوع\s+الزجاج)")
        If glassType <> "" Then
            EnsureFilter(plan, "item_glass_type", "=", glassType)
        End If

        Dim glassColor = ExtractTextValueAfterCue(normalizedText, "(?:لون\s+الزجاج|اللون)")
        If glassColor <> "" Then
            EnsureFilter(plan, "item_glass_color", "=", glassColor)
        End If

        Dim sizeValue = ExtractTextValueAfterCue(normalizedText, "(?:المقاس|مقاس)")
        If sizeValue <> "" Then
            EnsureFilter(plan, "item_size", "=", sizeValue)
        End If

        Dim storageLocation = ExtractTextValueAfterCue(normalizedText, "(?:مكان\s+التخزين|موقع\s+التخزين)")
        If storageLocation <> "" Then
            EnsureFilter(plan, "item_store_name", "=", storageLocation)
        End If

    End Sub

    ''' <summary>
    ''' Returns the words after a cue up to the next known stop word, tidied. The value is matched
    ''' lazily, so it ends at the first stop word; for example, 'موديل 2020 المخزن الرئيسي' gives
    ''' 2020. An ASCII or full-width colon may follow the cue.
    ''' </summary>
    Private Shared Function ExtractTextValueAfterCue(text As String, cuePattern As String) As String
        If String.IsNullOrWhiteSpace(text) OrElse String.IsNullOrWhiteSpace(cuePattern) Then Return ""

        Dim match = Regex.Match(
            text,
            cuePattern & "\s*[:：]?\s+(.+?)(?=\s+(?:شهر|من\s+\d|إلى|الى|للعميل|للصنف|المخزن|مركز|المندوب|شركة|الأعمدة|الاعمدة|$))",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return ""

        Return Regex.Replace(match.Groups(1).Value.Trim(), "\s+", " ").Trim().Trim(" "c, ","c, "،"c, "."c, ":"c)
    End Function

    ''' <summary>
    ''' Columns used when the request names none that map to a field.
    ''' </summary>
    Private Shared Function GetDefaultSalesInvoiceProfitColumns() As List(Of String)
        Return New List(Of String) From {
            "invoice_id", "invoice_no", "item_name", "quantity",
            "unit_name", "quantity_cost", "sale_total", "mandob_value",
            "line_profit", "document_date"
        }
    End Function

    ''' <summary>
    ''' Reads the column list for the sales profit report and maps each part to a field name.
    ''' </summary>
    Private Shared Function ExtractRequestedSalesInvoiceProfitColumns(userText As String, logContext As SilaAiLogContext) As List(Of String)
        Dim fields As New List(Of String)()
        Dim source = (If(userText, "")).Trim()
        If source = "" Then Return fields

        Dim rawColumnsText = ""
        ' An explicit list after a columns word and a colon, ASCII or full-width, takes priority
        ' over the free-text form.
        Dim explicitColumns = Regex.Match(
            source,
            "(?:الأعمدة\s+المطلوبة|الاعمدة\s+المطلوبة|الأعمدة|الاعمدة|columns)\s*[:：]\s*(.+)$",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If explicitColumns.Success Then
            rawColumnsText = explicitColumns.Groups(1).Value
        Else
            ' The free-text form takes the words between a want or show verb and a phrase meaning
            ' in, or for, the profit report.
            Dim freeText = Regex.Match(
                source,
                "(?:أريد|اريد|اعرض|اظهر|هات)\s+(.+?)\s+(?:في|لتقرير|من\s+تقرير)\s+(?:أرباح|ارباح|ربح|هامش)",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If freeText.Success Then rawColumnsText = freeText.Groups(1).Value
        End If

        If String.IsNullOrWhiteSpace(rawColumnsText) Then Return fields

        ' A و joined to the next word is turned into an Arabic comma before splitting, so 'الصنف
        ' والكمية' splits into الصنف and الكمية.
        rawColumnsText = Regex.Replace(rawColumnsText, "\s+و(?=\S)", "،", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Parts are split on Arabic and Latin commas and semicolons, on line breaks, and on a
        ' standalone و.
        Dim parts = Regex.Split(rawColumnsText, "\s*(?:،|,|؛|;|\r?\n|\s+و\s+)\s*")
        Dim unsupported As New List(Of String)()
        For Each part In parts
            Dim token = CleanInvoiceMovementColumnToken(part)
            If token = "" Then Continue For
            ' Parts that map to no field are set aside. Mapped fields are added once each,
            ' compared case-insensitively, in the order written.
            Dim mapped = MapSalesInvoiceProfitColumnToken(token)
            If mapped = "" Then
                unsupported.Add(token)
            ElseIf Not ContainsText(fields, mapped) Then
                fields.Add(mapped)
            End If
        Next

        Return fields
    End Function

    ''' <summary>
    ''' Maps a column token to a report field with substring tests that run in order, so the first
    ''' match wins. For example, a token containing رقم الصنف maps to item_id because that test
    ''' comes before the plain الصنف test. Returns an empty string when nothing matches.
    ''' </summary>
    Private Shared Function MapSalesInvoiceProfitColumnToken(token As String) As String
        Dim normalizedToken = VelratoCanonicalTerms.NormalizeArabic(If(token, "")).ToLowerInvariant()
        If normalizedToken = "" Then Return ""

        If normalizedToken.Contains("رقم داخلي") OrElse normalizedToken.Contains("fatoraid") Then Return "invoice_id"
        If normalizedToken.Contains("رقم الفاتورة") OrElse normalizedToken.Contains("رقم المستند") OrElse normalizedToken.Contains("documentno") Then Return "invoice_no"
        If normalizedToken.Contains("التاريخ") OrElse normalizedToken.Contains("documentdate") Then Return "document_date"
        If normalizedToken.Contains("العميل") OrElse normalizedToken.Contains("الحساب") OrElse normalizedToken.Contains("treename") Then Return "account_name"
        If normalizedToken.Contains("رقم الصنف") OrElse normalizedToken.Contains("itemid") Then Return "item_id"
        If normalizedToken.Contains("الصنف") OrElse normalizedToken.Contains("itemname") Then Return "item_name"
        If normalizedToken.Contains("الوحدة") OrElse normalizedToken.Contains("unitname") Then Return "unit_name"
        If normalizedToken.Contains("الكمية") OrElse normalizedToken.Contains("kmia") Then Return "quantity"
        If normalizedToken.Contains("سعر البيع") OrElse normalizedToken = "السعر" OrElse normalizedToken.Contains("sar") Then Return "sale_price"
        If normalizedToken.Contains("اجمالي البيع") OrElse normalizedToken.Contains("إجمالي البيع") OrElse normalizedToken.Contains("sum") Then Return "sale_total"
        If normalizedToken.Contains("تكلفة الوحدة") OrElse normalizedToken.Contains("itemcost") Then Return "unit_cost"
        If normalizedToken.Contains("التكلفة") OrElse normalizedToken.Contains("تكلفة") OrElse normalizedToken.Contains("kmiacost") Then Return "quantity_cost"
        If normalizedToken.Contains("قيمة المندوب") OrElse normalizedToken.Contains("mandobqema") Then Return "mandob_value"
        If normalizedToken.Contains("هامش الربح") OrElse normalizedToken.Contains("ربح السطر") OrElse normalizedToken = "الربح" OrElse normalizedToken.Contains("alrebah") Then Return "line_profit"
        If normalizedToken.Contains("المخزن") OrElse normalizedToken.Contains("storename") Then Return "store_name"
        If normalizedToken.Contains("مركز التكلفة") OrElse normalizedToken.Contains("treecostname") Then Return "cost_center_name"
        If normalizedToken.Contains("المستخدم") OrElse normalizedToken.Contains("username") OrElse normalizedToken.Contains("saveuser") Then Return "save_user_name"
        If normalizedToken.Contains("المندوب") Then Return "mandob_name"
        If normalizedToken.Contains("المجموعة") OrElse normalizedToken.Contains("itemgroup") Then Return "item_group"
        If normalizedToken.Contains("الفئة") OrElse normalizedToken.Contains("itemcategory") Then Return "item_category"
        If normalizedToken.Contains("التصنيف") OrElse normalizedToken.Contains("itemaltasnef") Then Return "item_classification"

        Return ""
    End Function

    ''' <summary>
    ''' Returns True for a book number phrase or for a named invoice, sales or purchases book.
    ''' ApplyInvoiceDomainSemantics uses it to decide whether to ask for document_type resolution.
    ''' </summary>
    Private Shared Function LooksLikeExplicitInvoiceSheetRequest(userText As String) As Boolean
        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(userText, ""))
        If normalizedText = "" Then Return False

        Return Regex.IsMatch(normalizedText, "(?:دفتر|نوع\s+الدفتر)\s+(?:رقم\s*)?\d+", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) OrElse
               VelratoCanonicalTerms.ContainsAny(normalizedText, {"دفتر فاتورة", "دفتر فواتير", "دفتر المبيعات", "دفتر المشتريات"})
    End Function

    ''' <summary>
    ''' Reads the column list for the invoice movement report, in the same way as the profit report
    ''' reader but with its own free-text cue and mapping.
    ''' </summary>
    Private Shared Function ExtractRequestedInvoiceMovementColumns(userText As String, logContext As SilaAiLogContext) As List(Of String)
        Dim fields As New List(Of String)()
        Dim source = (If(userText, "")).Trim()
        If source = "" Then Return fields

        Dim rawColumnsText = ""

        Dim explicitColumns = Regex.Match(
            source,
            "(?:الأعمدة\s+المطلوبة|الاعمدة\s+المطلوبة|الأعمدة|الاعمدة|columns)\s*[:：]\s*(.+)$",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If explicitColumns.Success Then
            rawColumnsText = explicitColumns.Groups(1).Value
        Else
            ' The free-text cue (with column, only) counts only when the text also mentions
            ' invoices.
            Dim freeColumns = Regex.Match(
                source,
                "(?:بعمود|بالأعمدة|بالاعمدة|أريد\s+فقط|اريد\s+فقط|فقط)\s+(.+)$",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If freeColumns.Success AndAlso VelratoCanonicalTerms.ContainsAny(source, {"فاتورة", "فواتير", "حركة فواتير"}) Then
                rawColumnsText = freeColumns.Groups(1).Value
            End If
        End If

        If String.IsNullOrWhiteSpace(rawColumnsText) Then Return fields

        ' A trailing tail meaning for, about or in invoices, sales or purchases is cut off, so it
        ' is not read as a column.
        rawColumnsText = Regex.Replace(
            rawColumnsText,
            "\s+(?:لـ|ل|عن|في)\s+(?:فواتير|فاتورة|المبيعات|المشتريات).*$",
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        rawColumnsText = Regex.Replace(
            rawColumnsText,
            "\s+و(?=\S)",
            "،",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        ' Split the same way as in the profit reader: commas, semicolons, line breaks or a spaced
        ' و.
        Dim parts = Regex.Split(rawColumnsText, "\s*(?:،|,|؛|;|\r?\n|\s+و\s+)\s*")
        Dim unsupported As New List(Of String)()
        For Each part In parts
            Dim token = CleanInvoiceMovementColumnToken(part)
            If token = "" Then Continue For

            Dim mapped = MapInvoiceMovementColumnToken(token)
            If mapped = "" Then
                unsupported.Add(token)
            ElseIf Not ContainsText(fields, mapped) Then
                fields.Add(mapped)
            End If
        Next

        Return fields
    End Function

    ''' <summary>
    ''' Normalizes a column token and removes one leading column-cue word, such as عمود or اعرض,
    ''' optionally joined to و or ب.
    ''' </summary>
    Private Shared Function CleanInvoiceMovementColumnToken(rawToken As String) As String
        Dim token = VelratoCanonicalTerms.NormalizeArabic(If(rawToken, "")).Trim()
        Dim columnCuePattern = "^(?:و|ب)?(?:عمود|العمود|اعمدة|الأعمدة|الاعمدة|المطلوبة|مطلوبة|اظهر|اعرض|اريد|أريد|فقط)\s+"

        token = Regex.Replace(
            token,
            columnCuePattern,
            "",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        token = Regex.Replace(token, "\s+", " ").Trim()
        Return token
    End Function

    ''' <summary>
    ''' Same ordered substring mapping as for the profit columns, for the invoice movement fields.
    ''' For example, قيمة المندوب is tested before المندوب, so it maps to mandob_value and not
    ''' mandob_name.
    ''' </summary>
    Private Shared Function MapInvoiceMovementColumnToken(token As String) As String
        Dim normalizedToken = VelratoCanonicalTerms.NormalizeArabic(If(token, "")).ToLowerInvariant()
        If normalizedToken = "" Then Return ""

        If normalizedToken.Contains("رقم داخلي") OrElse normalizedToken.Contains("الرقم الالي") OrElse normalizedToken.Contains("fatoraid") Then Return "invoice_id"
        If normalizedToken.Contains("رقم الفاتورة") OrElse normalizedToken.Contains("رقم المستند") OrElse normalizedToken.Contains("documentno") Then Return "invoice_no"
        If normalizedToken.Contains("التاريخ") OrElse normalizedToken.Contains("تاريخ الفاتورة") OrElse normalizedToken.Contains("documentdate") Then Return "document_date"
        If normalizedToken.Contains("الدفتر") OrElse normalizedToken.Contains("نوع المستند") OrElse normalizedToken.Contains("documenttypename") Then Return "document_type"
        If normalizedToken.Contains("العميل") OrElse normalizedToken.Contains("المورد") OrElse normalizedToken.Contains("الحساب") OrElse normalizedToken.Contains("treename") Then Return "account_name"
        If normalizedToken.Contains("الاجمالي") OrElse normalizedToken.Contains("الإجمالي") OrElse normalizedToken.Contains("fatoratotal") Then Return "invoice_total"
        If normalizedToken.Contains("الخصم") OrElse normalizedToken.Contains("fatoraalkhasm") Then Return "invoice_discount"
        If normalizedToken.Contains("الصافي") OrElse normalizedToken.Contains("fatoraalsafy") Then Return "invoice_net"
        If normalizedToken.Contains("المدفوع") OrElse normalizedToken.Contains("fatoraalmadfo") Then Return "invoice_paid"
        If normalizedToken.Contains("المتبقي") OrElse normalizedToken.Contains("الباقي") OrElse normalizedToken.Contains("fatoraalbaqy") Then Return "invoice_remaining"
        If normalizedToken.Contains("المستخدم") OrElse normalizedToken.Contains("username") OrElse normalizedToken.Contains("saveuser") Then Return "save_user_name"
        If normalizedToken.Contains("المخزن") OrElse normalizedToken.Contains("storename") Then Return "store_name"
        If normalizedToken.Contains("مركز التكلفة") OrElse normalizedToken.Contains("treecostname") Then Return "cost_center_name"
        If normalizedToken.Contains("شركة الشحن") OrElse normalizedToken = "الشحن" OrElse normalizedToken.Contains("shippingcomname") Then Return "shipping_company_name"
        If normalizedToken.Contains("قيمة المندوب") OrElse normalizedToken.Contains("mandobqema") Then Return "mandob_value"
        If normalizedToken.Contains("المندوب") OrElse normalizedToken.Contains("treeName_mandob".ToLowerInvariant()) Then Return "mandob_name"
        If normalizedToken.Contains("نوع السداد") OrElse normalizedToken.Contains("السداد") OrElse normalizedToken.Contains("sadadtype") Then Return "payment_type"
        If normalizedToken.Contains("هامش الربح") OrElse normalizedToken.Contains("الربح") OrElse normalizedToken.Contains("fatorarebah") Then Return "invoice_profit"
        If normalizedToken.Contains("الحالة") OrElse normalizedToken.Contains("documentwait") OrElse normalizedToken.Contains("fatoratype") OrElse normalizedToken.Contains("del") Then Return "invoice_status"
        If normalizedToken.Contains("امر العمل") OrElse normalizedToken.Contains("أمر العمل") OrElse normalizedToken.Contains("amramal") Then Return "work_order"

        Return ""
    End Function

    ''' <summary>
    ''' Case-insensitive membership test that also ignores surrounding spaces; Nothing entries
    ''' compare as empty.
    ''' </summary>
    Private Shared Function ContainsText(values As List(Of String), value As String) As Boolean
        If values Is Nothing Then Return False
        For Each item In values
            If String.Equals((If(item, "")).Trim(), (If(value, "")).Trim(), StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Single is tested before batch, by measure or by wording.
    ''' </summary>
    Private Shared Function DetermineInvoiceDetailMode(plan As SilaQueryPlan) As String
        If plan Is Nothing Then Return ""

        If String.Equals(If(plan.Measure, ""), "invoice_detail", StringComparison.OrdinalIgnoreCase) OrElse
           SilaBusinessRules.IsInvoiceDetailSingleRequestText(plan.UserText) Then
            Return "single"
        End If

        If String.Equals(If(plan.Measure, ""), "invoice_detail_batch", StringComparison.OrdinalIgnoreCase) OrElse
           SilaBusinessRules.IsInvoiceDetailBatchRequestText(plan.UserText) Then
            Return "batch"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Turns an invoices plan into a printable detail request, mirroring the receipt version.
    ''' Document_type resolution is requested whenever an invoice kind is found without a
    ''' document_type value, in both modes.
    ''' </summary>
    Private Shared Sub ApplyInvoiceDetailSemantics(plan As SilaQueryPlan, detailMode As String, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        plan.RequestedFields.Clear()

        plan.Measure = If(String.Equals(detailMode, "batch", StringComparison.OrdinalIgnoreCase), "invoice_detail_batch", "invoice_detail")
        plan.QueryShape = If(String.Equals(detailMode, "batch", StringComparison.OrdinalIgnoreCase), "list_report", "single_lookup")
        plan.Action = "print"
        plan.DetailLevel = "detail"
        plan.RequiresSingleEntity = False
        plan.OutputPreference = "pdf"
        ' A batch gets one more than the policy's batch limit; a single invoice is a lookup with
        ' no limit set here.
        If String.Equals(detailMode, "batch", StringComparison.OrdinalIgnoreCase) Then
            plan.Limit = SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1
        End If

        Dim invoiceKind = SilaBusinessRules.DetectInvoiceDocumentKind(plan.UserText)
        If invoiceKind <> "" Then
            EnsureFilter(plan, "invoice_document_kind", "=", invoiceKind)
            If String.IsNullOrWhiteSpace(SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")) Then
                AddNeedResolution(plan, "document_type")
            End If
        End If

        ApplyInvoiceNumericAndStateFilters(plan, logContext)
        ApplyInvoiceDetailNumberFilters(plan, logContext)
        NormalizeInvoiceEntityCandidates(plan, logContext)
    End Sub

    ''' <summary>
    ''' Reads a single invoice number. An automatic-number phrase sets invoice_auto_id and ends the
    ''' method; otherwise an invoice number phrase, or a bare رقم with digits, sets invoice_id from
    ''' the leftmost match.
    ''' </summary>
    Private Shared Sub ApplyInvoiceDetailNumberFilters(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return

        Dim amalMatch = Regex.Match(normalizedText, "(?:الرقم\s+الالي|الرقم\s+الآلي|رقم\s+الي|رقم\s+آلي)\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If amalMatch.Success Then
            EnsureFilter(plan, "invoice_auto_id", "=", amalMatch.Groups(1).Value)
            Return
        End If

        Dim invoiceIdMatch = Regex.Match(normalizedText, "(?:رقم\s+الفاتورة|فاتورة\s+رقم|رقم)\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If invoiceIdMatch.Success Then
            EnsureFilter(plan, "invoice_id", "=", invoiceIdMatch.Groups(1).Value)
        End If

    End Sub

    ''' <summary>
    ''' Reads the invoice filters that reports and detail requests share, from the normalized text.
    ''' </summary>
    Private Shared Sub ApplyInvoiceNumericAndStateFilters(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return

        Dim documentTypeMatch = Regex.Match(normalizedText, "(?:دفتر|نوع\s+الدفتر)\s+رقم\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If documentTypeMatch.Success Then
            EnsureFilter(plan, "document_type", "=", documentTypeMatch.Groups(1).Value)
        End If

        ' For example, 'من رقم 10 الى 20' gives invoice_id_from >= 10 and invoice_id_to <= 20.
        Dim invoiceRangeMatch = Regex.Match(normalizedText, "(?:من\s+رقم|رقم)\s*(\d+)\s*(?:الى|إلى|الي|لغاية|حتي|حتى)\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If invoiceRangeMatch.Success Then
            EnsureFilter(plan, "invoice_id_from", ">=", invoiceRangeMatch.Groups(1).Value)
            EnsureFilter(plan, "invoice_id_to", "<=", invoiceRangeMatch.Groups(2).Value)
        End If

        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"السداد", "تاريخ السداد"}) Then
            EnsureFilter(plan, "invoice_date_scope", "=", "sadad")
        End If

        ' For example, 'مستحقة منذ 30 يوم' gives invoice_overdue_days >= 30; the due word may end
        ' in either ة or ه.
        Dim overdueDaysMatch = Regex.Match(normalizedText, "مستحق(?:ة|ه)?(?:\s+منذ)?\s*(\d+)\s*يوم", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If overdueDaysMatch.Success Then
            EnsureFilter(plan, "invoice_overdue_days", ">=", overdueDaysMatch.Groups(1).Value)
        End If

        ' Waiting, reservation and deleted wording each add their own flag independently.
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المنتظرة", "منتظرة", "انتظار"}) Then
            EnsureFilter(plan, "document_wait", "=", "1")
        End If
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المحجوزة", "محجوزة", "حجز", "محجوز"}) Then
            EnsureFilter(plan, "reserved", "=", "1")
        End If
        If VelratoCanonicalTerms.ContainsAny(normalizedText, {"المحذوفة", "محذوفة", "المحذوف"}) Then
            EnsureFilter(plan, "deleted", "=", "1")
        End If
    End Sub

    ''' <summary>
    ''' Fills the account and store entities for invoice plans and sets the account role filter.
    ''' </summary>
    Private Shared Sub NormalizeInvoiceEntityCandidates(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.Entities.Account Is Nothing Then plan.Entities.Account = New VelratoEntityRef("account")
        If plan.Entities.Store Is Nothing Then plan.Entities.Store = New VelratoEntityRef("store")

        ' A name after the مندوب cue takes priority, overwrites any account text and sets role
        ' mandob. Otherwise an empty account is read from invoice wording with role account, and
        ' an existing account only gets role account. Every branch that ends with an account marks
        ' it for resolution.
        Dim accountName = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, {"المندوب", "مندوب"}))
        If accountName <> "" Then
            plan.Entities.Account.Text = accountName
            plan.Entities.Account.EntityType = "account"
            EnsureFilter(plan, "invoice_account_role", "=", "mandob")
            AddNeedResolution(plan, "account")
        ElseIf Not plan.Entities.Account.HasUserValue() Then
            Dim invoiceAccountText = ExtractInvoiceAccountText(plan.UserText)
            If invoiceAccountText <> "" Then
                plan.Entities.Account.Text = invoiceAccountText
                plan.Entities.Account.EntityType = "account"
                EnsureFilter(plan, "invoice_account_role", "=", "account")
                AddNeedResolution(plan, "account")
            End If
        Else
            EnsureFilter(plan, "invoice_account_role", "=", "account")
            AddNeedResolution(plan, "account")
        End If

        ' A store read from the text, or one already present, is marked for resolution.
        If Not plan.Entities.Store.HasUserValue() Then
            Dim storeName = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, StoreKeywords))
            If storeName <> "" Then
                plan.Entities.Store.Text = storeName
                plan.Entities.Store.EntityType = "store"
                AddNeedResolution(plan, "store")
            End If
        Else
            AddNeedResolution(plan, "store")
        End If

        ' Shipping company and work order filters are added the same way as for inventory
        ' movement; the work order is matched against the raw text.
        Dim shippingCompanyName = CleanInvoiceEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(plan.UserText, {"شركة الشحن", "شركة شحن", "الشحن"}))
        If shippingCompanyName <> "" Then
            EnsureFilter(plan, "shipping_company_name", "contains", shippingCompanyName)
        End If

        Dim workOrderMatch = Regex.Match(If(plan.UserText, ""), "(?:أمر\s+العمل|امر\s+العمل|أمر\s+تصنيع|امر\s+تصنيع|GarmetraAmal)\s*(?:رقم\s*)?(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If workOrderMatch.Success Then
            EnsureFilter(plan, "work_order_id", "=", workOrderMatch.Groups(1).Value)
        End If

    End Sub

    ''' <summary>
    ''' Finds the account name in invoice wording. For a batch request without an account keyword,
    ''' the text after the invoices word is used instead, once command, invoice and invoice-kind
    ''' words are removed.
    ''' </summary>
    Private Shared Function ExtractInvoiceAccountText(userText As String) As String
        Dim cleaned = (If(userText, "")).Trim()
        If cleaned = "" Then Return ""

        ' The longer phrases for invoices of an account are listed before the bare account,
        ' customer and supplier words.
        Dim accountText = VelratoCanonicalTerms.ExtractTextAfterKeywords(
            cleaned,
            {"فواتير الحساب", "فواتير حساب", "تقرير فواتير الحساب",
             "فواتير العميل", "فواتير عميل", "تقرير فواتير العميل",
             "فواتير المورد", "فواتير مورد",
             "الحساب", "حساب", "العميل", "عميل", "المورد", "مورد"})

        ' The batch fallback runs only when no account keyword was found and the text is a batch
        ' detail request.
        If accountText = "" AndAlso SilaBusinessRules.IsInvoiceDetailBatchRequestText(cleaned) Then
            Dim batchSource = VelratoCanonicalTerms.ExtractTextAfterKeywords(
                cleaned,
                {"فواتير", "الفواتير"})
            ' If no invoices word is found, the whole text is used.
            If String.IsNullOrWhiteSpace(batchSource) Then batchSource = cleaned
            ' Command words and invoice words are replaced by spaces, leaving the rest for
            ' CleanInvoiceEntityText.
            batchSource = Regex.Replace(
                batchSource,
                "(جميع|كل|ارسل|أرسل|هات|اعطني|اعطيني)\s+",
                " ",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            batchSource = Regex.Replace(
                batchSource,
                "(الفواتير|فواتير|الفاتورة|فاتورة)",
                " ",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            ' Keep invoice kind words (invoice_document_kind filter) out of the
            ' account label -- "فواتير المبيعات" must not become account="المبيعات".
            Dim invoiceKindNoise = "(" &
                "المبيعات|مبيعات|البيع|بيع|" &
                "المشتريات|مشتريات|شراء|" &
                "مردودات|مردود|مرتجع|مرتجعات" &
                ")"
            batchSource = Regex.Replace(
                batchSource,
                invoiceKindNoise,
                " ",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            accountText = batchSource
        End If
        If accountText = "" Then Return ""

        Return CleanInvoiceEntityText(accountText)
    End Function

    ''' <summary>
    ''' Cleans an account, store or name candidate. It normalizes the value, cuts cost-center tails
    ''' and date expressions, and removes number ranges, book numbers and noise words. Leftovers
    ''' that are empty, digits only or one character long are rejected.
    ''' </summary>
    Private Shared Function CleanInvoiceEntityText(value As String) As String
        Dim cleaned = VelratoCanonicalTerms.NormalizeArabic(If(value, ""))
        If cleaned = "" Then Return ""

        cleaned = StripCostCenterSegment(cleaned)
        If cleaned <> "" Then
            cleaned = SilaDateRangeResolver.StripDateExpressions(cleaned)
        End If
        If cleaned = "" Then Return ""

        Dim datePairPattern = "(?:من\s+)?\d{4}[-/]\d{1,2}[-/]\d{1,2}\s*(?:الى|إلى|الي|لغاية|حتي|حتى)\s*\d{4}[-/]\d{1,2}[-/]\d{1,2}"
        cleaned = Regex.Replace(cleaned, datePairPattern, " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        cleaned = Regex.Replace(cleaned, "(?:من\s+رقم|رقم)\s*\d+\s*(?:الى|إلى|الي|لغاية|حتي|حتى)\s*\d+", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        cleaned = Regex.Replace(cleaned, "(?:دفتر|نوع\s+الدفتر)\s+رقم\s*\d+", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        cleaned = Regex.Replace(cleaned, "\b\d{4}[-/]\d{1,2}[-/]\d{1,2}\b", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        ' Noise words are removed only as whole words, each normalized like the text, so 'فواتير
        ' مبيعات 7' yields no name.
        Dim invoiceNoise = New String() {
            "تقرير", "حركة", "الفواتير", "فواتير", "الفاتورة", "فاتورة",
            "المبيعات", "مبيعات", "البيع", "بيع", "المشتريات", "مشتريات", "شراء",
            "مردود", "مرتجع", "نقدي", "نقدا", "نقداً", "آجل", "اجل", "بطاقة", "كرت",
            "اليوم", "هذا الشهر", "الشهر", "المنتظرة", "منتظرة", "المحجوزة", "محجوزة", "حجز",
            "المحذوفة", "محذوفة", "مستحقة", "مستحقه", "منذ", "يوم", "السداد",
            "الحساب", "حساب", "العميل", "عميل", "المورد", "مورد", "المندوب", "مندوب",
            "المخزن", "مخزن", "شركة", "الشحن", "من", "الى", "الي", "إلى"
        }

        For Each noise In invoiceNoise
            Dim normalizedNoise = VelratoCanonicalTerms.NormalizeArabic(noise)
            If Not String.IsNullOrWhiteSpace(normalizedNoise) Then
                cleaned = Regex.Replace(cleaned, "(^|\s)" & Regex.Escape(normalizedNoise) & "(\s|$)", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            End If
        Next

        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        cleaned = cleaned.Trim(" "c, "-"c, ":"c, "،"c, ","c, "."c)
        If cleaned = "" Then Return ""
        If Regex.IsMatch(cleaned, "^\d+$", RegexOptions.CultureInvariant) Then Return ""
        If cleaned.Length < 2 Then Return ""
        Return cleaned
    End Function

    ''' <summary>
    ''' Adds the entity type, trimmed and lowercased, unless it is blank or already listed in any
    ''' letter case.
    ''' </summary>
    Private Shared Sub AddNeedResolution(plan As SilaQueryPlan, entityType As String)
        If plan Is Nothing Then Return
        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()

        Dim normalizedEntityType = (If(entityType, "")).Trim().ToLowerInvariant()
        If normalizedEntityType = "" Then Return

        For Each existing In plan.NeedsResolution
            If String.Equals(existing, normalizedEntityType, StringComparison.OrdinalIgnoreCase) Then
                Return
            End If
        Next

        plan.NeedsResolution.Add(normalizedEntityType)
    End Sub

    ''' <summary>
    ''' Shapes an accounts plan. It cleans the account candidate and applies the statement currency
    ''' and the contact or group semantics. It then lets the business rules choose the query shape
    ''' and whether one account is needed, and finally sets fields, action, measure, filters and
    ''' sorting for that shape.
    ''' </summary>
    Private Shared Sub ApplyAccountDomainSemantics(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If (If(plan.Domain, "")).Trim().ToLowerInvariant() <> "accounts" Then Return

        NormalizeAccountCandidate(plan)
        NormalizeAccountStatementScopeTokens(plan)
        EnsureAccountStatementCurrencyScope(plan, logContext)
        EnsureAccountContactAndGroupSemantics(plan, logContext)

        ' The business rules see the plan after the clean-ups above, including any shape set by
        ' the contact or group step, and their answer replaces the stored shape.
        Dim queryShape = SilaBusinessRules.DetermineAccountQueryShape(plan)
        plan.QueryShape = queryShape
        plan.RequiresSingleEntity = SilaBusinessRules.RequiresSingleAccount(plan)

        Dim requestedFields = SilaBusinessRules.GetRequestedAccountFields(plan)
        Dim requestedFieldsBeforeReportDefaults = New List(Of String)(requestedFields)

        ' Statements and single lookups fall back to default fields only when none were requested.
        ' List and ranking reports always pass through the debtor clean-up and the report field
        ' rules.
        Select Case queryShape
            Case "statement"
                If requestedFields.Count = 0 Then requestedFields = SilaBusinessRules.GetDefaultAccountStatementFields(plan)
            Case "list_report", "ranking"
                requestedFields = NormalizeAccountReportRequestedFields(plan, requestedFields, logContext)
                requestedFields = SilaBusinessRules.GetAccountReportFields(plan, requestedFields)
            Case "single_lookup"
                If requestedFields.Count = 0 Then requestedFields = SilaBusinessRules.GetDefaultAccountLookupFields(plan)
        End Select
        plan.RequestedFields = requestedFields

        Select Case queryShape
            Case "statement"
                plan.Action = "statement"
                plan.DetailLevel = "detail"
                ' A statement includes items when the measure or the wording asks for them.
                plan.Measure = If(IsAccountStatementWithItemsRequest(plan), "account_statement_with_items", "account_statement")

            ' A single account lookup is treated as a balance request.
            Case "single_lookup"
                plan.Action = "balance"
                plan.DetailLevel = "summary"
                plan.Measure = "account_balance"

            ' Aggregates drop unresolved account and customer entities. A debtor aggregate becomes
            ' a count or a total balance, and only the count measure gets the count action.
            Case "aggregate"
                plan.RequiresSingleEntity = False
                If SilaBusinessRules.IsDebtorIntent(plan) Then
                    plan.Measure = If(SilaBusinessRules.IsAccountCountAggregateIntent(plan),
                                      "debtor_customers_count",
                                      "debtor_customers_total_balance")
                End If
                plan.Action = If(String.Equals(plan.Measure, "debtor_customers_count", StringComparison.OrdinalIgnoreCase), "count", "aggregate")
                plan.DetailLevel = "summary"
                ClearEntityIfUnresolved(plan.Entities.Account)
                ClearEntityIfUnresolved(plan.Entities.Customer)
                RemoveNeedResolution(plan, "account")
                RemoveNeedResolution(plan, "customer")
                EnsureAccountReportFilters(plan, logContext)

            ' Rankings default to top debtors unless the request is about creditors, which keep
            ' their current measure; the sorting step then caps the limit at 10.
            Case "ranking"
                plan.RequiresSingleEntity = False
                plan.Action = "ranking"
                plan.DetailLevel = "list"
                If Not SilaBusinessRules.IsCreditorIntent(plan) Then
                    plan.Measure = "top_debtors"
                End If
                ClearEntityIfUnresolved(plan.Entities.Account)
                ClearEntityIfUnresolved(plan.Entities.Customer)
                RemoveNeedResolution(plan, "account")
                RemoveNeedResolution(plan, "customer")
                EnsureAccountReportFilters(plan, logContext)
                EnsureAccountReportSorting(plan)

            ' Any other shape, including an empty one, is handled as a list. A debtor list becomes
            ' debtor_customers, and a blank measure becomes account_balance.
            Case Else
                plan.RequiresSingleEntity = False
                plan.Action = "list"
                plan.DetailLevel = "list"
                If SilaBusinessRules.IsDebtorIntent(plan) Then
                    plan.Measure = "debtor_customers"
                ElseIf String.IsNullOrWhiteSpace(plan.Measure) Then
                    plan.Measure = "account_balance"
                End If
                ClearEntityIfUnresolved(plan.Entities.Account)
                ClearEntityIfUnresolved(plan.Entities.Customer)
                RemoveNeedResolution(plan, "account")
                RemoveNeedResolution(plan, "customer")
                EnsureAccountReportFilters(plan, logContext)
                EnsureAccountReportSorting(plan)
        End Select
    End Sub

    ''' <summary>
    ''' For debtor lists, drops the debit column unless the user explicitly asked for it and appends
    ''' the missing default report columns. Count and total aggregates are returned unchanged. The
    ''' list passed in is changed in place and returned.
    ''' </summary>
    Private Shared Function NormalizeAccountReportRequestedFields(
        plan As SilaQueryPlan,
        requestedFields As List(Of String),
        logContext As SilaAiLogContext) As List(Of String)
        Dim fields = If(requestedFields, New List(Of String)())
        If plan Is Nothing Then Return fields
        If Not SilaBusinessRules.IsDebtorIntent(plan) OrElse
           SilaBusinessRules.IsAccountCountAggregateIntent(plan) OrElse
           SilaBusinessRules.IsAccountTotalAggregateIntent(plan) Then
            Return fields
        End If

        If fields.Contains("debit") AndAlso Not SilaBusinessRules.IsExplicitDebitProjectionIntent(plan.UserText) Then
            fields.RemoveAll(Function(fieldName) String.Equals(fieldName, "debit", StringComparison.OrdinalIgnoreCase))
        End If

        ' Defaults are appended after the user's fields, each only if it is not already present.
        Dim defaultFields = SilaBusinessRules.GetDefaultAccountReportFields(plan)
        For Each defaultField In defaultFields
            If Not fields.Contains(defaultField) Then fields.Add(defaultField)
        Next

        Return fields
    End Function

    ''' <summary>
    ''' Returns True when the measure already asks for items, or when the text contains one of the
    ''' listed U literals or 'with items'.
    ''' </summary>
    Private Shared Function IsAccountStatementWithItemsRequest(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If String.Equals(If(plan.Measure, ""), "account_statement_with_items", StringComparison.OrdinalIgnoreCase) Then Return True

        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, ""))
        If normalizedText = "" Then Return False

        Return VelratoCanonicalTerms.ContainsAny(normalizedText, {
            U("0628 0627 0644 0623 0635 0646 0627 0641"),
            U("0628 0627 0644 0627 0635 0646 0627 0641"),
            U("0645 0639 0020 0627 0644 0623 0635 0646 0627 0641"),
            U("0645 0639 0020 0627 0644 0627 0635 0646 0627 0641"),
            U("0627 0644 0645 0641 0635 0644"),
            U("0627 0644 0645 062d 0645 0648 0644"),
            U("0627 0644 062c 062f 0648 0644"),
            "with items"
        })
    End Function

    ''' <summary>
    ''' Decides whether an account request is about one account or is a broad report, and fills or
    ''' clears the account entity to match.
    ''' </summary>
    Private Shared Sub NormalizeAccountCandidate(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()

        Dim queryShape = (If(plan.QueryShape, "")).Trim().ToLowerInvariant()
        Dim actionValue = (If(plan.Action, "")).Trim().ToLowerInvariant()
        Dim measureValue = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        ' A request is broad when its shape, action and measure are not single-account ones and
        ' the text has a generic report cue or a non-empty shape. QueryShape here is still the
        ' whitelisted incoming value, because DetermineAccountQueryShape runs later.
        Dim isBroadReportRequest = Not (queryShape = "single_lookup" OrElse queryShape = "statement" OrElse actionValue = "balance" OrElse actionValue = "statement" OrElse actionValue = "movement" OrElse
                                        measureValue = "account_balance" OrElse measureValue = "account_statement" OrElse measureValue = "account_statement_with_items") AndAlso
                                   (VelratoCanonicalTerms.ContainsAny(plan.UserText, AccountGenericReportCues) OrElse
                                    (queryShape <> "" AndAlso Not String.Equals(queryShape, "single_lookup", StringComparison.OrdinalIgnoreCase) AndAlso Not String.Equals(queryShape, "statement", StringComparison.OrdinalIgnoreCase)))

        ' A customer value is copied into an empty account, so the account steps below see it.
        If plan.Entities.Customer IsNot Nothing AndAlso plan.Entities.Customer.HasUserValue() Then
            If plan.Entities.Account Is Nothing Then plan.Entities.Account = New VelratoEntityRef("account")
            If Not plan.Entities.Account.HasUserValue() Then
                plan.Entities.Account.Text = FirstEntityValue(plan.Entities.Customer)
            End If
        End If

        ' A locked account needs no resolution and no further cleaning.
        If IsResolvedEntityLocked(plan.Entities.Account) Then
            RemoveNeedResolution(plan, "account")
            Return
        End If

        If plan.Entities.Account Is Nothing Then plan.Entities.Account = New VelratoEntityRef("account")

        If plan.Entities.Account.HasUserValue() AndAlso Not IsResolvedEntityLocked(plan.Entities.Account) Then
            Dim currentAccountText = FirstEntityValue(plan.Entities.Account)
            Dim cleanedAccountText = StripCostCenterSegment(currentAccountText)
            If Not String.Equals(cleanedAccountText, currentAccountText, StringComparison.Ordinal) Then
                plan.Entities.Account.Text = cleanedAccountText
                plan.Entities.Account.Name = ""
            End If
        End If

        ' Only a single-account request without an account value reads one from the text, after
        ' the statement, balance, account, customer or supplier keywords.
        If Not isBroadReportRequest AndAlso Not plan.Entities.Account.HasUserValue() Then
            Dim candidate = VelratoCanonicalTerms.ExtractTextAfterKeywords(
                plan.UserText,
                {"كشف حساب", "بيان حساب", "حركة حساب", "رصيد", "الحساب", "حساب", "العميل", "عميل", "المورد", "مورد"})
            candidate = StripCostCenterSegment(candidate)
            If candidate <> "" Then
                plan.Entities.Account.Text = candidate
            End If
        End If

        ' Broad reports clear unresolved account and customer entities, so the report is not
        ' narrowed to one name.
        If isBroadReportRequest Then
            ClearEntityIfUnresolved(plan.Entities.Account)
            ClearEntityIfUnresolved(plan.Entities.Customer)
        End If
    End Sub

    ''' <summary>
    ''' For statement-style plans, replaces the account text with the parser's cleaned scope text.
    ''' An empty or identical result leaves the value as it is, so this cleaning never blanks the
    ''' account.
    ''' </summary>
    Private Shared Sub NormalizeAccountStatementScopeTokens(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.Entities Is Nothing OrElse plan.Entities.Account Is Nothing Then Return

        Dim queryShape = (If(plan.QueryShape, "")).Trim().ToLowerInvariant()
        Dim actionValue = (If(plan.Action, "")).Trim().ToLowerInvariant()
        Dim measureValue = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Dim isStatementRequest = queryShape = "statement" OrElse
                                 actionValue = "statement" OrElse actionValue = "movement" OrElse
                                 measureValue = "account_statement" OrElse measureValue = "account_statement_with_items"
        If Not isStatementRequest OrElse Not plan.Entities.Account.HasUserValue() Then Return

        Dim currentValue = FirstEntityValue(plan.Entities.Account)
        Dim cleanedValue = SilaSemanticParser.CleanStatementAccountScopeText(currentValue)
        If cleanedValue = "" OrElse String.Equals(cleanedValue, currentValue, StringComparison.Ordinal) Then Return

        plan.Entities.Account.Text = cleanedValue
        plan.Entities.Account.Name = ""
    End Sub

    Private Shared Sub EnsureAccountContactAndGroupSemantics(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()

        ' Contact requests become a list of customer contacts. A blank or text output preference
        ' becomes pdf, while auto or pdf is kept.
        If SilaBusinessRules.IsCustomerContactIntent(plan) Then
            plan.Measure = "customer_contacts"
            plan.QueryShape = "list_report"
            plan.RequiresSingleEntity = False
            plan.Action = "list"
            plan.DetailLevel = "list"
            plan.RequestedFields = BuildCustomerContactRequestedFields(plan.UserText)
            If plan.OutputPreference = "" OrElse String.Equals(plan.OutputPreference, "text", StringComparison.OrdinalIgnoreCase) Then
                plan.OutputPreference = "pdf"
            End If
            ClearEntityIfUnresolved(plan.Entities.Account)
            ClearEntityIfUnresolved(plan.Entities.Customer)
            RemoveNeedResolution(plan, "account")
            RemoveNeedResolution(plan, "customer")
        End If

        ' A group balance report needs both a detected group scope and broad report wording, and a
        ' contact request takes precedence over it.
        Dim groupScopeValue = SilaBusinessRules.DetectAccountGroupScopeValue(plan.UserText)
        Dim isBroadReportRequest = VelratoCanonicalTerms.ContainsAny(
            plan.UserText,
            {"تقرير", "حسابات", "أرصدة", "ارصدة", "كشف أرصدة", "كشف ارصدة"})
        If groupScopeValue <> "" AndAlso isBroadReportRequest Then
            If String.Equals(If(plan.Measure, ""), "customer_contacts", StringComparison.OrdinalIgnoreCase) Then
                Return
            End If

            plan.Measure = "account_group_balance_report"
            plan.QueryShape = "list_report"
            plan.RequiresSingleEntity = False
            plan.Action = "list"
            plan.DetailLevel = "list"
            plan.RequestedFields = New List(Of String) From {"account_name", "account_balance"}
            If plan.OutputPreference = "" OrElse String.Equals(plan.OutputPreference, "text", StringComparison.OrdinalIgnoreCase) Then
                plan.OutputPreference = "pdf"
            End If
            ClearEntityIfUnresolved(plan.Entities.Account)
            ClearEntityIfUnresolved(plan.Entities.Customer)
            RemoveNeedResolution(plan, "account")
            RemoveNeedResolution(plan, "customer")
            ' The group scope becomes the tree_name_3 filter, and a detected currency is copied
            ' without its upper bound.
            EnsureFilter(plan, "tree_name_3", "=", groupScopeValue)
            Dim currencyFilter As VelratoPlanFilter = Nothing
            If SilaSemanticParser.TryDetectStatementCurrencyFilter(plan.UserText, currencyFilter) AndAlso currencyFilter IsNot Nothing Then
                EnsureFilter(plan, currencyFilter.Field, If(currencyFilter.Operator, "="), currencyFilter.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Name is included in every case, then mobile when mobile wording appears or phone otherwise,
    ''' then address when address wording appears. For example, wording that mentions both mobiles
    ''' and addresses gives customer_name, customer_mobile and customer_address.
    ''' </summary>
    Private Shared Function BuildCustomerContactRequestedFields(userText As String) As List(Of String)
        Dim fields As New List(Of String) From {"customer_name"}
        If VelratoCanonicalTerms.ContainsAny(userText, {"جوال", "جوالات", "موبايل"}) Then
            fields.Add("customer_mobile")
        Else
            fields.Add("customer_phone")
        End If
        If VelratoCanonicalTerms.ContainsAny(userText, {"عنوان", "العنوان", "عناوين"}) Then
            fields.Add("customer_address")
        End If
        Return fields
    End Function

    ''' <summary>
    ''' For statement-style plans with no currency filter of either kind, adds the currency filter
    ''' the semantic parser detects.
    ''' </summary>
    Private Shared Sub EnsureAccountStatementCurrencyScope(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        Dim queryShape = (If(plan.QueryShape, "")).Trim().ToLowerInvariant()
        Dim actionValue = (If(plan.Action, "")).Trim().ToLowerInvariant()
        Dim measureValue = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        If queryShape <> "statement" AndAlso
           actionValue <> "statement" AndAlso actionValue <> "movement" AndAlso
           measureValue <> "account_statement" AndAlso measureValue <> "account_statement_with_items" Then
            Return
        End If

        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Dim fieldName = (If(filterItem.Field, "")).Trim().ToLowerInvariant()
            ' Either currency field blocks the detection, not only the field the parser would
            ' return.
            If fieldName = "currency_id" OrElse fieldName = "currency_name" Then Return
        Next

        Dim currencyFilter As VelratoPlanFilter = Nothing
        If SilaSemanticParser.TryDetectStatementCurrencyFilter(plan.UserText, currencyFilter) AndAlso currencyFilter IsNot Nothing Then
            EnsureFilter(plan, currencyFilter.Field, currencyFilter.Operator, currencyFilter.Value, currencyFilter.ValueTo)
        End If
    End Sub

    ''' <summary>
    ''' Adds numeric account filters from the text, then a balance sign filter: positive for debtors
    ''' and negative for creditors. The debtor test comes first, so a plan matching both gets &gt;
    ''' 0.
    ''' </summary>
    Private Shared Sub EnsureAccountReportFilters(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()

        Dim appliedFilters As New List(Of Dictionary(Of String, Object))

        For Each numericFilter In SilaBusinessRules.DetectAccountNumericFilters(plan.UserText)
            If numericFilter Is Nothing OrElse String.IsNullOrWhiteSpace(numericFilter.Field) Then Continue For
            If EnsureFilter(plan, numericFilter.Field, numericFilter.Operator, numericFilter.Value, numericFilter.ValueTo) Then
                appliedFilters.Add(New Dictionary(Of String, Object) From {
                    {"field", numericFilter.Field},
                    {"operator", numericFilter.Operator},
                    {"value", numericFilter.Value},
                    {"value_to", numericFilter.ValueTo}
                })
            End If
        Next

        If SilaBusinessRules.IsDebtorIntent(plan) Then
            If EnsureFilter(plan, "account_balance", ">", "0") Then
                appliedFilters.Add(New Dictionary(Of String, Object) From {
                    {"field", "account_balance"},
                    {"operator", ">"},
                    {"value", "0"}
                })
            End If
        ElseIf SilaBusinessRules.IsCreditorIntent(plan) Then
            If EnsureFilter(plan, "account_balance", "<", "0") Then
                appliedFilters.Add(New Dictionary(Of String, Object) From {
                    {"field", "account_balance"},
                    {"operator", "<"},
                    {"value", "0"}
                })
            End If
        End If


        Dim relevantFilters = GetAccountRelevantFilters(plan)
    End Sub

    ''' <summary>
    ''' Rankings sort by balance, descending for debtors and ascending for creditors, and cap the
    ''' limit. Other lists get a default sort only when none exists.
    ''' </summary>
    Private Shared Sub EnsureAccountReportSorting(plan As SilaQueryPlan)
        If plan Is Nothing Then Return
        If plan.Sort Is Nothing Then plan.Sort = New List(Of VelratoPlanSort)()

        If plan.QueryShape = "ranking" OrElse
           plan.Action = "ranking" Then
            If Not HasSort(plan, "account_balance") Then
                plan.Sort.Add(New VelratoPlanSort() With {
                    .Field = "account_balance",
                    .Direction = If(SilaBusinessRules.IsCreditorIntent(plan), "asc", "desc")
                })
            End If
            ' A missing or non-positive limit, or one above 10, becomes 10: 25 becomes 10, while 5
            ' stays 5.
            If Not plan.Limit.HasValue OrElse plan.Limit.Value <= 0 OrElse plan.Limit.Value > 10 Then
                plan.Limit = 10
            End If
        Else
            ' Debtor and creditor lists sort by balance, creditors ascending and debtors
            ' descending; all other lists sort by account name ascending.
            If plan.Sort.Count = 0 Then
                plan.Sort.Add(New VelratoPlanSort() With {
                    .Field = If(SilaBusinessRules.IsDebtorIntent(plan) OrElse SilaBusinessRules.IsCreditorIntent(plan), "account_balance", "account_name"),
                    .Direction = If(SilaBusinessRules.IsCreditorIntent(plan), "asc", If(SilaBusinessRules.IsDebtorIntent(plan), "desc", "asc"))
                })
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the account-related filters into plain dictionaries, turning a blank ValueTo into
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetAccountRelevantFilters(plan As SilaQueryPlan) As List(Of Dictionary(Of String, Object))
        Dim relevantFilters As New List(Of Dictionary(Of String, Object))
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return relevantFilters

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Dim fieldName = (If(filterItem.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "account_balance", "debit", "credit", "account_name", "account_code", "account_id", "customer_name", "document_type", "reference", "currency_id", "currency_name"
                    relevantFilters.Add(New Dictionary(Of String, Object) From {
                        {"field", filterItem.Field},
                        {"operator", filterItem.Operator},
                        {"value", filterItem.Value},
                        {"value_to", If(String.IsNullOrWhiteSpace(filterItem.ValueTo), Nothing, filterItem.ValueTo)}
                    })
            End Select
        Next

        Return relevantFilters
    End Function

    ''' <summary>
    ''' Picks the canonical action from the model's value, by exact key or by synonym, then from the
    ''' user text, and returns lookup when neither matches. Pairs are tried in the dictionary's
    ''' enumeration order, so when cues for two actions appear, the one enumerated first wins.
    ''' </summary>
    Private Shared Function NormalizeAction(value As String, userText As String) As String
        Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        If normalizedValue <> "" Then
            ' For each pair the exact key is tested before that pair's synonyms, so an earlier
            ' pair whose synonyms the value contains can take a value equal to a later key.
            For Each pair In ActionSynonyms
                If normalizedValue = pair.Key Then Return pair.Key
                If VelratoCanonicalTerms.ContainsAny(normalizedValue, pair.Value) Then Return pair.Key
            Next
        End If

        For Each pair In ActionSynonyms
            If VelratoCanonicalTerms.ContainsAny(userText, pair.Value) Then Return pair.Key
        Next

        Return "lookup"
    End Function

    ''' <summary>
    ''' Explicit English or Arabic levels map directly. Otherwise the action decides: detail,
    ''' movement or statement give detail; list or ranking give list; and anything else, including
    ''' count, gives summary.
    ''' </summary>
    Private Shared Function NormalizeDetailLevel(value As String, action As String) As String
        Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        Select Case normalizedValue
            Case "summary", "مختصر", "ملخص" : Return "summary"
            Case "detail", "details", "تفصيل", "تفصيلي" : Return "detail"
            Case "list", "قائمة" : Return "list"
        End Select

        Dim actionValue = (If(action, "")).Trim().ToLowerInvariant()
        If actionValue = "detail" OrElse actionValue = "movement" OrElse actionValue = "statement" Then Return "detail"
        If actionValue = "list" OrElse actionValue = "ranking" Then Return "list"
        Return "summary"
    End Function

    ''' <summary>
    ''' Only asc, ascending or تصاعدي give asc; everything else, including blank, gives desc.
    ''' </summary>
    Private Shared Function NormalizeSortDirection(value As String) As String
        Dim normalizedValue = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        If normalizedValue = "asc" OrElse normalizedValue = "ascending" OrElse normalizedValue = "تصاعدي" Then
            Return "asc"
        End If
        Return "desc"
    End Function

    ''' <summary>
    ''' Keeps one of the six known shapes, trimmed and lowercased, and turns anything else into an
    ''' empty string.
    ''' </summary>
    Private Shared Function NormalizeQueryShape(value As String) As String
        Dim normalizedValue = (If(value, "")).Trim().ToLowerInvariant()
        If normalizedValue = "single_lookup" OrElse normalizedValue = "list_report" OrElse normalizedValue = "aggregate" OrElse normalizedValue = "statement" OrElse normalizedValue = "movement_report" OrElse normalizedValue = "ranking" Then
            Return value.Trim().ToLowerInvariant()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Keeps text, pdf or auto, trimmed and lowercased; anything else, including blank, becomes
    ''' auto.
    ''' </summary>
    Private Shared Function NormalizeOutputPreference(value As String) As String
        Dim normalizedValue = (If(value, "")).Trim().ToLowerInvariant()
        If normalizedValue = "text" OrElse normalizedValue = "pdf" OrElse normalizedValue = "auto" Then
            Return value.Trim().ToLowerInvariant()
        End If
        Return "auto"
    End Function

    ''' <summary>
    ''' Only trims; a blank value gives the fallback, and letter case is left to the caller.
    ''' </summary>
    Private Shared Function NormalizeValue(value As String, fallbackValue As String) As String
        Dim cleaned = (If(value, "")).Trim()
        If cleaned = "" Then Return fallbackValue
        Return cleaned
    End Function

    ''' <summary>
    ''' Builds a string from space- or tab-separated hexadecimal code units; for example, '0041
    ''' 0042' gives 'AB'. A token that does not parse as hex is skipped, so the result can be
    ''' shorter than the token count.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim tokens = (If(hexText, "")).Trim().Split(New Char() {" "c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New StringBuilder()
        For Each token In tokens
            Dim codePoint As Integer
            If Integer.TryParse(token, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codePoint) Then
                builder.Append(ChrW(codePoint))
            End If
        Next

        Return builder.ToString()
    End Function
End Class
