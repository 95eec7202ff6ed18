' Turns a parsed query plan and the user's Arabic or English request text into routing decisions
' for items, inventory, accounts, invoices and receipts. Most decisions come from an ordered chain
' of keyword checks, where the first check that matches wins. Those checks run through
' VelratoCanonicalTerms.ContainsAny, NormalizeArabic and a set of shared term tables. Other
' members turn the request into requested columns, numeric filters, document-type codes and a few
' SQL predicate fragments. All state is read-only shared tables, so every method is a stateless
' static call and call order only matters where one helper's result feeds another.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Only shared members are declared here and the constructor is private, so the class is never
''' instantiated or inherited.
''' </summary>
Public NotInheritable Class SilaBusinessRules
    ''' <summary>
    ''' The document-type codes 1 and 2 are the same values that GetDocumentTypeForDomain and
    ''' DetectInvoiceDocumentType return for sales and purchases.
    ''' </summary>
    Public Const SalesDocumentType As Integer = 1
    Public Const PurchasesDocumentType As Integer = 2
    ''' <summary>
    ''' GetDefaultLimit returns this as the row limit for any action that is not an aggregate,
    ''' count, balance or ranking, and also when the plan is Nothing.
    ''' </summary>
    Public Const DefaultTopLimit As Integer = 50
    Public Const MaxSuggestions As Integer = 20
    Public Const PendingSessionTtlMinutes As Integer = 15

    ''' <summary>
    ''' These are the phrases IsReceiptReportText looks for. The first entries are built at type
    ''' initialisation by U from space-separated hexadecimal code points, and the rest are literal
    ''' Arabic words.
    ''' </summary>
    Private Shared ReadOnly ReceiptTerms() As String = {U("0625167130"), U("0625131139"), U("0625 0635 0627 0644"), U("0627 0635 0627 0644"), U("062502470644 06440625069606400642 0628063604060628"), U("0625102006340627063106440628"), U("0642063A0627062705"), U("0627043504440635"), U("0627440644063406110627"), U("02470644"), U("0642 0628 0636"), U("054306250635"), "ايصال", "إيصال", "سند", "قبض", "دفع", "صرف", "إيصالات", "ايصالات", "سندات", "إيصال قبض", "ايصال قبض", "إيصال دفع", "ايصال دفع"}
    ''' <summary>
    ''' IsInvoiceReportText returns True when ContainsAny finds any of these phrases in the text.
    ''' The list names the document families that DetectInvoiceDocumentType maps to numeric codes.
    ''' </summary>
    Private Shared ReadOnly InvoiceTerms() As String = {"فاتورة", "فواتير", "المبيعات", "فاتورة المبيعات", "فواتير المبيعات", "فاتورة المشتريات", "فواتير المشتريات", "مردود المبيعات", "مردودات المبيعات", "مردود المشتريات", "مردودات المشتريات", "فاتورة مبدئية", "فواتير مبدئية", "بضاعة أول مدة", "تحويل مخزني", "تصنيع", "صرف أمر شغل", "استلام أمر شغل", "أمر توريد", "أمر شراء"}
    ''' <summary>
    ''' DetermineItemQueryShape uses these cues to send a request to "list_report" once the earlier
    ''' movement, explicit-column, requested-field and aggregate checks have all failed to decide.
    ''' </summary>
    Private Shared ReadOnly ItemListCues() As String = {"قائمة", "تقرير", "كل", "الأصناف", "الاصناف", "كل الأصناف", "كل الاصناف", "أرصدة الأصناف", "ارصدة الاصناف", "تقرير الأصناف", "تقرير الاصناف", "حركة المخزون", "رصيد المخزون", "أصناف المخزون", "اصناف المخزون"}
    ''' <summary>
    ''' This table maps each canonical item field to its aliases, matched case-insensitively on the
    ''' key. NormalizeItemFieldName needs an exact normalized match of a key or alias.
    ''' GetRequestedItemFields and the projection helpers instead use ContainsAny on the free text.
    ''' An alias listed under two keys resolves to whichever entry is met first during enumeration.
    ''' </summary>
    Private Shared ReadOnly ItemRequestedFieldTerms As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"item_id", {"item_id", "itemid", "ItemID", "رقم الصنف", "كود الصنف", "معرف الصنف"}},
        {"item_name", {"item_name", "itemname", "ItemName", "اسم الصنف", "اسم المادة", "الاسم"}},
        {"item_price", {"item_price", "itemprice", "ItemSar", "price", "selling_price", "السعر", "سعر", "سعر البيع", "السعر الأول", "السعر الاول"}},
        {"item_second_price", {"item_second_price", "itemsarj", "ItemSarJ", "السعر الثاني", "سعر ثاني"}},
        {"item_third_price", {"item_third_price", "itemsarjj", "ItemSarJJ", "السعر الثالث", "سعر ثالث"}},
        {"item_barcode", {"item_barcode", "barcode", "DefultItemBarcode", "الباركود", "باركود"}},
        {"item_category", {"item_category", "itemcategory", "الفئة", "فئة الصنف", "ItemCategory"}},
        {"item_group", {"item_group", "itemgroup", "ItemGroup", "المجموعة", "مجموعة الصنف"}},
        {"item_classification", {"item_classification", "itemclassification", "التصنيف", "تصنيف الصنف", "ItemAltasnef"}},
        {"item_unit", {"item_unit", "unit", "UnitName", "الوحدة", "وحدة"}},
        {"item_cost", {"item_cost", "itemcost", "ItemCost", "التكلفة", "الكلفة", "سعر التكلفة", "سعر الكلفة"}},
        {"item_currency", {"item_currency", "currency", "ItemCurrID", "العملة", "عملة"}},
        {"item_balance", {"item_balance", "itembalance", "ItemMelsavel", "الرصيد", "رصيد", "الكمية", "كمية", "المخزون"}},
        {"item_reorder_level", {"item_reorder_level", "reorder_level", "reorderlevel", "ItemMelsavelLow", "حد الطلب", "حد إعادة الطلب", "حد اعادة الطلب"}}
    }
    ''' <summary>
    ''' This is a narrower alias set used only by DetectItemNumericFilters. An alias here becomes a
    ''' filter only when a comparison phrase and a number follow it in the text.
    ''' </summary>
    Private Shared ReadOnly ItemNumericFilterTerms As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"item_price", {"السعر", "سعر", "سعر البيع", "السعر الأول", "السعر الاول"}},
        {"item_balance", {"الرصيد", "رصيد", "الكمية", "كمية", "المخزون"}},
        {"item_cost", {"التكلفة", "الكلفة", "سعر التكلفة", "سعر الكلفة"}},
        {"item_id", {"رقم الصنف", "كود الصنف", "معرف الصنف"}},
        {"item_reorder_level", {"حد الطلب", "حد إعادة الطلب", "حد اعادة الطلب"}}
    }
    ''' <summary>
    ''' This is the canonical display order. OrderItemFields sorts every item field list into it, so
    ''' column order never depends on the order the user typed the fields.
    ''' </summary>
    Private Shared ReadOnly ItemFieldOrder() As String = {
        "item_id", "item_name", "item_barcode", "item_category", "item_group",
        "item_classification", "item_balance", "item_reorder_level", "item_unit",
        "item_price", "item_second_price", "item_third_price", "item_currency", "item_cost"
    }
    ''' <summary>
    ''' DetermineAccountQueryShape treats any of these cues as a list, aggregate or ranking request.
    ''' Which of the three applies then depends on the count, total and ranking terms.
    ''' </summary>
    Private Shared ReadOnly AccountListCues() As String = {"قائمة", "تقرير", "الحسابات", "العملاء", "الموردين", "المدينين", "الدائنين", "الأرصدة", "ارصدة", "حساب", "حسابات", "top"}
    Private Shared ReadOnly AccountEntityKeywords() As String = {"الحساب", "حساب", "العميل", "عميل", "المورد", "مورد", "زبون", "اسم حساب", "حساب باسم", "كشف حساب"}
    ''' <summary>
    ''' This list marks debtor wording. It is used both as a routing signal in
    ''' DetermineAccountQueryShape and as the text fallback in IsDebtorIntent.
    ''' </summary>
    Private Shared ReadOnly DebtorTerms() As String = {"مدين", "مدينون", "المدينون", "عليه", "عليهم", "العملاء", "عميل"}
    ''' <summary>
    ''' IsAccountRankingIntent returns True when ContainsAny finds any of these words, such as "top"
    ''' or "highest", in the user text.
    ''' </summary>
    Private Shared ReadOnly AccountRankingTerms() As String = {"أكبر", "اكبر", "أعلى", "اعلى", "الأعلى", "الاعلى", "أكثر", "اكثر", "أول", "اول", "أفضل", "افضل", "ترتيب", "top", "highest", "most"}
    Private Shared ReadOnly AccountCountTerms() As String = {"كم عدد", "عدد", "count"}
    ''' <summary>
    ''' IsAccountTotalAggregateIntent looks for these words. IsAccountCountAggregateIntent gives way
    ''' to them, so a text that holds both a count word and a total word counts as a total.
    ''' </summary>
    Private Shared ReadOnly AccountTotalTerms() As String = {"كم الإجمالي", "كم الاجمالي", "الإجمالي", "الاجمالي", "إجمالي", "اجمالي", "مجموع", "total", "sum"}
    Private Shared ReadOnly CreditorTerms() As String = {"دائن", "دائنون", "الدائنون", "له", "لهم"}
    ''' <summary>
    ''' This table maps canonical account fields to their aliases. The alias "رقم الحساب" is listed
    ''' under both account_id and account_code, and also under "اسم الحساب" for both account_name
    ''' and customer_name. In each case NormalizeAccountFieldName returns whichever key it meets
    ''' first.
    ''' </summary>
    Private Shared ReadOnly AccountRequestedFieldTerms As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"account_id", {"account_id", "accountid", "treeid", "رقم الحساب", "معرف الحساب", "id الحساب"}},
        {"account_name", {"account_name", "accountname", "اسم الحساب", "اسم العميل"}},
        {"account_code", {"account_code", "accountcode", "كود الحساب", "رقم الحساب", "treenum", "tree_num"}},
        {"account_balance", {"account_balance", "balance", "الرصيد", "رصيد", "رصيد الحساب"}},
        {"debit", {"debit", "مدين", "المدين", "مدين عليه"}},
        {"credit", {"credit", "دائن", "الدائن", "دائن له"}},
        {"running_balance", {"running_balance", "الرصيد الجاري", "الرصيد المتحرك", "الرصيد بعد الحركة"}},
        {"document_date", {"document_date", "التاريخ", "تاريخ الحركة", "تاريخ المستند"}},
        {"document_type", {"document_type", "نوع المستند", "نوع الدفتر", "نوع الحركة"}},
        {"reference", {"reference", "المرجع", "رقم المستند", "رقم الحركة", "بيان الحركة"}},
        {"currency_id", {"currency_id", "currid", "curr_id", "رقم العملة", "id العملة"}},
        {"currency_name", {"currency_name", "currency", "currname", "curr_name", "اسم العملة", "العملة"}},
        {"customer_name", {"customer_name", "اسم العميل", "اسم الحساب"}}
    }
    ''' <summary>
    ''' DetectAccountNumericFilters scans only these aliases. Each alias needs a comparison phrase
    ''' and a number after it before it yields a VelratoPlanFilter.
    ''' </summary>
    Private Shared ReadOnly AccountNumericFilterTerms As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"account_balance", {"الرصيد", "رصيد", "رصيد الحساب", "مستحقات"}},
        {"debit", {"مدين", "المدين", "مدين عليه"}},
        {"credit", {"دائن", "الدائن", "دائن له"}},
        {"account_id", {"رقم الحساب", "id الحساب"}}
    }
    ''' <summary>
    ''' This is the display order for account fields. account_group is not a key of
    ''' AccountRequestedFieldTerms, so it gets here only through the explicit case list in
    ''' NormalizeAccountFieldName.
    ''' </summary>
    Private Shared ReadOnly AccountFieldOrder() As String = {
        "account_code", "account_name", "customer_name", "account_group", "account_id", "account_balance",
        "debit", "credit", "document_date", "document_type", "reference", "currency_name", "currency_id", "running_balance"
    }

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Classifies an items or inventory plan as "list_report", "movement_report", "aggregate" or
    ''' "single_lookup", and returns "" for a null plan or any other domain. The checks run in a
    ''' fixed priority order and the first hit wins. For example, domain "items", measure
    ''' "item_count", no requested fields and no list cue reach the aggregate branch and give
    ''' "aggregate". The same plan with an Item entity and measure "item_balance" reaches the entity
    ''' check and gives "single_lookup".
    ''' </summary>
    Public Shared Function DetermineItemQueryShape(ByVal plan As SilaQueryPlan) As String
        If plan Is Nothing Then
            Return ""
        End If

        Dim domain = (If(plan.Domain, "")).Trim().ToLowerInvariant()
        If domain <> "items" AndAlso domain <> "inventory" Then
            Return ""
        End If

        Dim measure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Dim action = (If(plan.Action, "")).Trim().ToLowerInvariant()
        Dim userText = If(plan.UserText, "")
        ' Requested fields are worked out here before any branch runs. Later branches treat
        ' "fields requested but no item named" as a list request.
        Dim hasRequestedFields = GetRequestedItemFields(plan).Count > 0
        Dim hasItemEntity = False
        If plan.Entities IsNot Nothing Then
            hasItemEntity = HasEntityCandidate(plan.Entities.Item) OrElse HasEntityCandidate(plan.Entities.Barcode)
        End If

        ' Analytics measures and the inventory value report always produce a list, even when an
        ' item entity is present.
        If IsInventoryAnalyticsMeasure(measure) OrElse String.Equals(measure, "inventory_value_report", StringComparison.OrdinalIgnoreCase) Then
            Return "list_report"
        End If
        ' A list verb together with an item-related noun means a report, and this check runs
        ' before the movement check.
        If VelratoCanonicalTerms.ContainsAny(userText, {"قائمة", "تقرير", "اعرض", "contains", "كل", "جميع"}) AndAlso VelratoCanonicalTerms.ContainsAny(userText, {"صنف", "اصناف", "الأصناف", "الاصناف", "مخزون", "رصيد", "سعر", "تكلفة", "تصنيف", "مجموعة"}) Then
            Return "list_report"
        End If
        If measure = "item_movement" OrElse action = "movement" Then
            Return "movement_report"
        End If

        ' An explicit "columns:" clause in the text forces a list, whatever measure or action the
        ' plan carries.
        Dim exactItemColumnClause = ""
        If TryExtractExplicitItemColumnClause(userText, exactItemColumnClause) Then
            Return "list_report"
        End If

        If hasRequestedFields AndAlso Not hasItemEntity Then
            Return "list_report"
        End If

        ' Aggregates are only chosen after all list cues above have failed. Numeric filters and
        ' single-entity lookups are decided only after that.
        If measure = "item_count" OrElse measure = "inventory_value" OrElse action = "count" OrElse action = "aggregate" Then
            Return "aggregate"
        End If

        If VelratoCanonicalTerms.ContainsAny(userText, ItemListCues) Then
            Return "list_report"
        End If

        ' A numeric comparison on its own does not decide the shape. It produces a list only
        ' together with a balance or details measure, or with requested fields. Otherwise control
        ' falls through to the entity checks.
        If HasAnyNumericItemFilter(plan) OrElse VelratoCanonicalTerms.ContainsAny(userText, {"أكبر من", "اكبر من", "أقل من", "اقل من", "يساوي", "لا يساوي", "فوق", "تحت", "سالب", "موجب", "صفر", "عند الطلب"}) Then
            If measure = "item_balance" OrElse measure = "item_details" OrElse hasRequestedFields Then
                Return "list_report"
            End If
        End If

        If hasItemEntity Then
            Return "single_lookup"
        End If

        If measure = "item_balance" OrElse measure = "item_price" OrElse measure = "item_details" Then
            Return "single_lookup"
        End If

        ' Anything not matched so far, including an unknown measure with no entity, defaults to a
        ' list report.
        Return "list_report"
    End Function

    ''' <summary>
    ''' Returns True only for the nine named analytics measures. The comparison is trimmed and
    ''' case-insensitive, and a null measure counts as "".
    ''' </summary>
    Public Shared Function IsInventoryAnalyticsMeasure(ByVal measure As String) As Boolean
        Select Case (If(measure, "")).Trim().ToLowerInvariant()
            Case "most_sold_items", "least_sold_items", "unsold_items", "slow_moving_items", "stagnant_items", "overstock_slow_moving", "low_stock_items", "out_of_stock_items", "item_profitability"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Both conditions must hold: an inventory-value term and a report-intent term such as "pdf" or
    ''' "report" must appear in the normalized, lower-cased text. An empty text is rejected before
    ''' either lookup runs.
    ''' </summary>
    Public Shared Function IsInventoryValueReportRequestText(ByVal userText As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalized = "" Then Return False
        Dim hasInventoryTerm = VelratoCanonicalTerms.ContainsAny(normalized, {U("06270643062806276"), U("062806270645061C"), "inventory value"})
        If Not hasInventoryTerm Then Return False
        Dim hasReportIntent = VelratoCanonicalTerms.ContainsAny(
            normalized,
            {U("06270639062706510B"), U("0643 0634 0641"), U("0642 0627 0626 0645 0629"), U("0642 0627 0626 0645 0647"), U("06427225061106440641063A063B063F"), U("0633063906310020062706350648063A043C063A"), U("06270623060806440B"), U("0633 0639 0631 0020 0627 0644 0643 0644 0641 0629"), U("0633 0639 0631 0020 0627 0644 0643 0644 0641 0647"), U("0627 0644 0633 0639 0631 0020 0627 0644 0623 0648 0644"), U("0627 0644 0633 0639 0631 0020 0627 0644 0627 0648 0644"), U("0627440060063F60061F41"), U("0633063906310020062706230648060706440006230648063A"), U("0633063906310020062706270648060706440006270648062A"), "pdf", "report"}
        )
        Return hasReportIntent
    End Function

    ''' <summary>
    ''' Picks which price column values the inventory. The third-price terms are tested first, then
    ''' the second, then the first, so a text naming several prices takes the highest-numbered one.
    ''' An empty text or no price term gives "cost".
    ''' </summary>
    Public Shared Function DetectInventoryValueBasis(ByVal userText As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalized = "" Then
            Return "cost"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {U("062706440633063906310020063706630627045B"), U("06270644063306"), "third price", "price3", "price 3"}) Then
            Return "price3"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {U("0627063906410622045800640647063A0020062706380648062A062D0646"), U("0647060706170652044A06230020063A06310627063006430644"), U("0633063906310020062706360648060C00440622"), U("0633063906310020062706340643064400410622"), "second price", "price2", "price 2"}) Then
            Return "price2"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {U("0627 0644 0633 0639 0631 0020 0627 0644 0623 0648 0644"), U("0627 0644 0633 0639 0631 0020 0627 0644 0627 0648 0644"), U("0633 0639 0631 0020 0623 0648 0644"), U("0633 0639 0631 0020 0627 0648 0644"), "first price", "price1", "price 1"}) Then
            Return "price1"
        End If
        Return "cost"
    End Function

    ''' <summary>
    ''' Unlike DetectInventoryValueBasis, this needs the whole trimmed value to equal a known token,
    ''' such as "price_2" or "second_price". Any other value, including "", falls back to "cost".
    ''' </summary>
    Public Shared Function NormalizeInventoryValueBasis(ByVal value As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant().Trim()
        If normalized = "price1" OrElse normalized = "price_1" OrElse normalized = "first" OrElse normalized = "first_price" OrElse normalized = U("0627 0644 0633 0639 0631 0020 0627 0644 0623 0648 0644") OrElse normalized = U("0627 0644 0633 0639 0631 0020 0627 0644 0627 0648 0644") OrElse normalized = U("0633 0639 0631 0020 0623 0648 0644") OrElse normalized = U("0633 0639 0631 0020 0627 0648 0644") Then
            Return "price1"
        End If
        If normalized = "price2" OrElse normalized = "price_2" OrElse normalized = "second" OrElse normalized = "second_price" OrElse normalized = U("0633 0639 0631 0020 062706380648062A062D06") OrElse normalized = U("0627 0644 0639 064106370020 0627 0644 063008440622") OrElse normalized = U("0633 0639 0631 0020 0633064306410022") OrElse normalized = U("0633 0639 0631 0020 062706340643064400410622") Then
            Return "price2"
        End If
        If normalized = "price3" OrElse normalized = "price_3" OrElse normalized = "third" OrElse normalized = "third_price" OrElse normalized = U("0633 0639 0631 0020 0627 0644 062C 063006320630") OrElse normalized = U("0633 0639 0631 0020 0627 0644 063306410648062A") Then
            Return "price3"
        End If
        Return "cost"
    End Function

    ''' <summary>
    ''' The value is first normalized through NormalizeInventoryValueBasis, so unknown input and
    ''' "cost" both end up in the Case Else label.
    ''' </summary>
    Public Shared Function GetInventoryValueBasisLabel(ByVal value As String) As String
        Select Case NormalizeInventoryValueBasis(value)
            Case "price1"
                Return U("0627 0644 0633 0639 0631 0020 0627 0644 0623 0648 0644")
            Case "price2"
                Return U("0633 0639 0631 0020 0623 0648 0644")
            Case "price3"
                Return U("0633 0639 0631 0020 062706380649060C00230627063F0648062A")
            Case Else
                Return U("0627 0644 0633 0639 0631")
        End Select
    End Function
    ''' <summary>
    ''' Returns True when the normalized text holds any of the journal-movement terms. An empty text
    ''' returns False.
    ''' </summary>
    Public Shared Function IsJournalMovementReportRequestText(ByVal userText As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalized = "" Then Return False
        Return VelratoCanonicalTerms.ContainsAny(
            normalized,
            {U("064806273603062C"), U("064906330648062C"), U("064406450648063306000648062A063106570622062A0020062A0644063A064302"), U("063F0641063A"), U("0641062107"), U("06440641064900"), "journal movement", "daily journals"}
        )
    End Function
    ''' <summary>
    ''' A grouped journal report is a special case of a journal-movement request. The base check
    ''' runs first, and only then are the grouping words such as "group" or "summary" looked for.
    ''' </summary>
    Public Shared Function IsJournalMovementGroupReportRequestText(ByVal userText As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalized = "" Then Return False
        If Not IsJournalMovementReportRequestText(normalized) Then Return False
        Return VelratoCanonicalTerms.ContainsAny(
            normalized,
            {U("063A0062A064602"), U("0645067906630638003300006906330647067906580003060A"), U("064506310643060606"), U("0627440020063F0641063A"), "group", "grouped", "summary"}
        )
    End Function

    ''' <summary>
    ''' Maps free text to an inventory analytics measure name, or "" when nothing fits. Explicit
    ''' item-movement wording such as "حركة الأصناف" is rejected first, so movement requests never
    ''' become analytics. The order matters: the value report is tested before plain value,
    ''' out-of-stock before low-stock, and least-sold before most-sold.
    ''' </summary>
    Public Shared Function DetectInventoryAnalyticsMeasure(ByVal userText As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalized = "" Then Return ""
        If Regex.IsMatch(normalized, "(^|\s)حركة\s+(صنف|الأصناف|الاصناف|المخزون|مخزن)(\s|$)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            Return ""
        End If
        If IsInventoryValueReportRequestText(normalized) Then
            Return "inventory_value_report"
        End If
        ' This is the same inventory term that IsInventoryValueReportRequestText uses. Reaching it
        ' means no report intent was found, so the request is a single value rather than a report.
        If VelratoCanonicalTerms.ContainsAny(normalized, {U("06270643062806276"), U("062806270645061C"), "inventory value"}) Then
            Return "inventory_value"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {"ربحية صنف", "ربح صنف", "أرباح صنف", "ارباح صنف", "ربحية الأصناف", "ربحية الاصناف"}) Then
            Return "item_profitability"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {"ربحية فاتورة", "ربح فاتورة", "أرباح فاتورة", "ارباح فاتورة"}) Then
            Return "item_profitability"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {"لم تبع", "لم يبع", "بدون مبيعات", "لا يوجد مبيعات", "غير مباعة"}) Then
            Return "unsold_items"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {"راكدة", "راكد", "بطيئة الحركة", "بطيء الحركة", "قليلة الحركة"}) Then
            Return "slow_moving_items"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {"رصيد مرتفع وحركة بطيئة", "رصيد عالي وحركة بطيئة", "مخزون زائد بطيء"}) Then
            Return "overstock_slow_moving"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {"نافد", "نافدة", "نفذ", "الرصيد صفر", "رصيد صفر", "out of stock"}) Then
            Return "out_of_stock_items"
        End If
        ' Phrases such as "أقل من حد" are caught here, before the least-sold test. This keeps a
        ' reorder-threshold wording from being read as a sales ranking.
        If VelratoCanonicalTerms.ContainsAny(normalized, {"الرصيد قليل", "رصيد قليل", "أقل من حد", "اقل من حد", "حد الطلب", "low stock"}) Then
            Return "low_stock_items"
        End If
        ' The regex allows up to 35 characters between the comparative and the sales word, in
        ' either order. For example, "اقل الاصناف مبيعا" has nine characters between "اقل" and
        ' "مبيع" and so gives "least_sold_items".
        If VelratoCanonicalTerms.ContainsAny(normalized, {"الأقل مبيعًا", "الاقل مبيعا", "أقل مبيع", "اقل مبيع"}) OrElse Regex.IsMatch(normalized, "(اقل|أقل).{0,35}مبيع|مبيع.{0,35}(اقل|أقل)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            Return "least_sold_items"
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, {"الأكثر مبيعًا", "الاكثر مبيعا", "أكثر مبيع", "اكثر مبيع"}) OrElse Regex.IsMatch(normalized, "(اكثر|أكثر).{0,35}مبيع|مبيع.{0,35}(اكثر|أكثر)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            Return "most_sold_items"
        End If
        ' This is the looser overstock test. It needs both a high-stock phrase and a slow-movement
        ' word, and it runs last so that the specific phrases above take priority.
        If VelratoCanonicalTerms.ContainsAny(normalized, {"المخزون زائد", "الرصيد عالي"}) AndAlso VelratoCanonicalTerms.ContainsAny(normalized, {"بطيء", "بطيئة", "راكد", "راكدة"}) Then
            Return "overstock_slow_moving"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Turns the plan into "single_item" or "item_list", and returns "" outside the items and
    ''' inventory domains. An explicit RequiresSingleEntity wins first, except that a generic
    ''' stock-movement request is always a list. A recognised QueryShape is used next. Only then is
    ''' DetermineItemQueryShape computed from scratch.
    ''' </summary>
    Public Shared Function DetermineItemQueryMode(ByVal plan As SilaQueryPlan) As String
        If plan Is Nothing Then
            Return ""
        End If

        Dim domain = (If(plan.Domain, "")).Trim().ToLowerInvariant()
        If domain <> "items" AndAlso domain <> "inventory" Then
            Return ""
        End If

        If plan.RequiresSingleEntity.HasValue Then
            If plan.RequiresSingleEntity.Value AndAlso IsGenericInventoryMovementRequest(plan) Then
                Return "item_list"
            End If
            Return If(plan.RequiresSingleEntity.Value, "single_item", "item_list")
        End If

        ' A stored shape of "statement" or "ranking", or an empty or unknown shape, matches no
        ' case here and falls through to the derived shape below.
        Select Case NormalizeQueryShape(plan.QueryShape)
            Case "movement_report"
                Return If(IsGenericInventoryMovementRequest(plan), "item_list", "single_item")
            Case "single_lookup"
                Return "single_item"
            Case "list_report", "aggregate"
                Return "item_list"
        End Select

        Select Case DetermineItemQueryShape(plan)
            Case "movement_report"
                Return If(IsGenericInventoryMovementRequest(plan), "item_list", "single_item")
            Case "single_lookup"
                Return "single_item"
            Case Else
                Return "item_list"
        End Select
    End Function

    Public Shared Function IsItemListQuery(ByVal plan As SilaQueryPlan) As Boolean
        Return String.Equals(DetermineItemQueryMode(plan), "item_list", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The generic-movement check is repeated here so that it still forces False when
    ''' DetermineItemQueryMode took the RequiresSingleEntity path.
    ''' </summary>
    Public Shared Function RequiresSingleItem(ByVal plan As SilaQueryPlan) As Boolean
        If IsGenericInventoryMovementRequest(plan) Then Return False
        Return String.Equals(DetermineItemQueryMode(plan), "single_item", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' This is True only for a movement measure or action whose text names stock-wide movement,
    ''' such as "حركة المخزون", and does not name a particular item, barcode or code.
    ''' </summary>
    Public Shared Function IsGenericInventoryMovementRequest(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim domain = (If(plan.Domain, "")).Trim().ToLowerInvariant()
        If domain <> "items" AndAlso domain <> "inventory" Then Return False
        Dim measure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Dim action = (If(plan.Action, "")).Trim().ToLowerInvariant()
        Dim userText = If(plan.UserText, "")
        If measure <> "item_movement" AndAlso action <> "movement" Then Return False
        If ContainsItemMovementEntityCue(userText) Then Return False
        Return VelratoCanonicalTerms.ContainsAny(userText, {"حركة المخزون", "حركة مخزن", "حركة الأصناف", "حركة الاصناف", "تقرير المخزون", "حركة كل الأصناف", "حركة كل الاصناف"})
    End Function

    ''' <summary>
    ''' Any item, barcode or code wording counts as naming a specific item. That includes bare words
    ''' such as "صنف" and "كود", so it also catches longer phrases that contain them.
    ''' </summary>
    Public Shared Function ContainsItemMovementEntityCue(ByVal text As String) As Boolean
        Return VelratoCanonicalTerms.ContainsAny(
            text,
            {"حركة صنف", "حركة مادة", "الصنف", "صنف", "الباركود", "باركود", "الكود", "كود", "حركة صنف باسم", "حركة صنف رقم"}
        )
    End Function

    ''' <summary>
    ''' Classifies an accounts plan as "statement", "list_report", "ranking", "aggregate" or
    ''' "single_lookup", and returns "" for other domains. Statements come first. Next are contact
    ''' and group reports, then any debtor or creditor wording, which is split by ranking, count or
    ''' total words. Explicit measures follow, then list cues and numeric filters. A named account
    ''' or customer comes last, so "أكبر العملاء المدينين" becomes "ranking" even if a customer
    ''' entity is present.
    ''' </summary>
    Public Shared Function DetermineAccountQueryShape(ByVal plan As SilaQueryPlan) As String
        If plan Is Nothing Then
            Return ""
        End If

        If (If(plan.Domain, "")).Trim().ToLowerInvariant() <> "accounts" Then
            Return ""
        End If

        Dim measure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Dim action = (If(plan.Action, "")).Trim().ToLowerInvariant()
        Dim userText = If(plan.UserText, "")
        Dim hasRequestedFields = GetRequestedAccountFields(plan).Count > 0
        Dim hasAccountEntity = False
        If plan.Entities IsNot Nothing Then
            hasAccountEntity = HasEntityCandidate(plan.Entities.Account) OrElse HasEntityCandidate(plan.Entities.Customer)
        End If

        If measure = "account_statement" OrElse measure = "account_statement_with_items" OrElse action = "statement" OrElse VelratoCanonicalTerms.ContainsAny(userText, {"كشف حساب", "حركة حساب", "كشف"}) Then
            Return "statement"
        End If

        If measure = "customer_contacts" OrElse IsCustomerContactIntent(plan) Then
            Return "list_report"
        End If
        If measure = "account_group_balance_report" OrElse IsAccountGroupReportIntent(plan) Then
            Return "list_report"
        End If

        ' Debtor and creditor words are tested before the measure checks. A text with one of those
        ' words can never reach "single_lookup", even when an account entity is set.
        If VelratoCanonicalTerms.ContainsAny(userText, DebtorTerms) OrElse VelratoCanonicalTerms.ContainsAny(userText, CreditorTerms) Then
            If IsAccountRankingIntent(plan) Then
                Return "ranking"
            End If
            If IsAccountCountAggregateIntent(plan) OrElse IsAccountTotalAggregateIntent(plan) Then
                Return "aggregate"
            End If
            Return "list_report"
        End If

        If measure = "top_debtors" Then
            Return If(IsAccountRankingIntent(plan), "ranking", "list_report")
        End If

        If action = "ranking" AndAlso IsAccountRankingIntent(plan) Then
            Return "ranking"
        End If

        If measure = "debtor_customers_count" OrElse measure = "debtor_customers_total_balance" OrElse action = "count" Then
            Return "aggregate"
        End If

        If measure = "debtor_customers" Then
            If IsAccountCountAggregateIntent(plan) OrElse IsAccountTotalAggregateIntent(plan) Then
                Return "aggregate"
            End If
            Return "list_report"
        End If

        If hasRequestedFields AndAlso Not hasAccountEntity Then
            Return "list_report"
        End If

        If VelratoCanonicalTerms.ContainsAny(userText, AccountListCues) Then
            If IsAccountCountAggregateIntent(plan) OrElse IsAccountTotalAggregateIntent(plan) Then
                Return "aggregate"
            End If
            If IsAccountRankingIntent(plan) Then
                Return "ranking"
            End If
            Return "list_report"
        End If

        ' A numeric filter makes a list only when no specific account is named. With an entity,
        ' the single-lookup branch below wins.
        If HasAnyNumericAccountFilter(plan) AndAlso Not hasAccountEntity Then
            Return "list_report"
        End If

        If hasAccountEntity Then
            Return "single_lookup"
        End If

        Select Case measure
            Case "account_balance"
                Return "single_lookup"
            Case "debtor_customers"
                Return "list_report"
            Case Else
                Return "list_report"
        End Select
    End Function

    ''' <summary>
    ''' An explicit RequiresSingleEntity always wins. Otherwise only a stored shape of
    ''' "single_lookup" or "statement" requires one account. Unlike the item path, this never
    ''' derives a shape when QueryShape is empty.
    ''' </summary>
    Public Shared Function RequiresSingleAccount(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then
            Return False
        End If
        If plan.RequiresSingleEntity.HasValue Then
            Return plan.RequiresSingleEntity.Value
        End If

        Dim shape = NormalizeQueryShape(plan.QueryShape)
        If shape = "single_lookup" OrElse shape = "statement" Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsReceiptReportText(ByVal text As String) As Boolean
        Return VelratoCanonicalTerms.ContainsAny(text, ReceiptTerms)
    End Function

    Public Shared Function IsInvoiceReportText(ByVal text As String) As Boolean
        Return VelratoCanonicalTerms.ContainsAny(text, InvoiceTerms)
    End Function

    ''' <summary>
    ''' The normalized text must hold an invoice-movement phrase. IsInvoiceDetailBatchRequestText
    ''' calls this first so that movement reports are never treated as batch prints.
    ''' </summary>
    Public Shared Function IsInvoiceMovementReportRequestText(ByVal text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If normalized = "" Then Return False
        Return VelratoCanonicalTerms.ContainsAny(normalized, {"تقرير حركة فواتير", "حركة فواتير", "حركة المبيعات", "حركة المشتريات", "حركة فواتير المبيعات", "حركة فواتير المشتريات", "تقرير الفواتير", "حركة الفاتورة"})
    End Function

    ''' <summary>
    ''' A single-invoice request needs an invoice word and no movement wording. It also needs a
    ''' number after "رقم", "فاتورة رقم" or "رقم فاتورة". The [0-9] class matches ASCII digits only.
    ''' For example, "اطبع فاتورة رقم 25" matches "رقم 25" and returns True.
    ''' </summary>
    Public Shared Function IsInvoiceDetailSingleRequestText(ByVal text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If normalized = "" Then Return False
        If Not VelratoCanonicalTerms.ContainsAny(normalized, {"فاتورة", "فواتير"}) Then Return False
        If VelratoCanonicalTerms.ContainsAny(normalized, {"تقرير حركة فواتير", "حركة فواتير", "حركة المبيعات", "حركة المشتريات", "حركة فواتير المبيعات", "حركة فواتير المشتريات", "تقرير الفواتير"}) Then Return False
        Dim reqClause = "(?:رقم|فاتورة\s+رقم|رقم\s+فاتورة)\s*[0-9]+"
        If Regex.IsMatch(normalized, reqClause, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then Return True
        If VelratoCanonicalTerms.ContainsAny(normalized, {"اطبع", "اطبيع", "طباعة", "اعرض", "ارسل"}) AndAlso Regex.IsMatch(normalized, reqClause, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then Return True
        If Regex.IsMatch(normalized, "(?:^|\s)فاتورة\s+.*" & reqClause, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Movement reports are excluded first. Then either the built phrase list or the shorter
    ''' fallback list of print-all wordings makes the request a batch.
    ''' </summary>
    Public Shared Function IsInvoiceDetailBatchRequestText(ByVal text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If normalized = "" Then Return False
        If IsInvoiceMovementReportRequestText(normalized) Then Return False
        If VelratoCanonicalTerms.ContainsAny(
            normalized,
            {U("064706270009069006660609020005010502060502050201020007000D020200060C000D02050202000B02070009000D020000060C020702020002000C0252"),
             U("064706270009069006660609020005010502060502050201020007000D020200060C000D02050202000B02070009000D020000060C02070202000D82"),
             U("063606430636060C0675060D06820643062800"),
             U("063606430636060C0675060D06820643060A82"),
             U("0633067906310043064306430644064A"),
             U("0633067906310027064406440643064106380643002906430641"),
             U("062706360641063A063006310643060A820643"),
             U("062706360641063A063006310643060A820643"),
             U("062706330644064706350647"),
             U("062706330644064706350647"),
             U("0633067906310027062706560643062B09"),
             U("0633067906310027062706440643064406410627072A00"),
             U("0625064806300627062006270632049600"),
             "اطبع فواتير", "اطبع كل فواتير", "اطبع جميع فواتير", "اطبع الفواتير", "اطبيع فواتير", "اطبيع كل فوايتر", "ارسل فواتير", "طباعة فواتير"}
        ) Then Return True
        Return VelratoCanonicalTerms.ContainsAny(normalized, {"اطبع فواتير", "كل فواتير", "طباعة فواتير", "جميع فواتير"})
    End Function

    ''' <summary>
    ''' Returns True when the measure is invoice_detail or invoice_detail_batch, trimmed and
    ''' compared case-insensitively.
    ''' </summary>
    Public Shared Function IsInvoiceDetailPlan(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim measure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Return String.Equals(measure, "invoice_detail", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(measure, "invoice_detail_batch", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A single-receipt request must not be a movement report, must use receipt wording, and must
    ''' avoid the plural forms. Then it needs either a number clause or a print verb. For example,
    ''' "اطبع ايصال قبض رقم 7" is not a movement report, because print intent returns False there,
    ''' and it matches "رقم 7".
    ''' </summary>
    Public Shared Function IsReceiptDetailSingleRequestText(ByVal text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If normalized = "" Then Return False
        If IsReceiptMovementReportRequestText(normalized) Then Return False
        If Not IsReceiptReportText(normalized) Then Return False
        If VelratoCanonicalTerms.ContainsAny(normalized, {"إيصالات", "ايصالات", "الإيصالات", "الايصالات", "سندات"}) Then Return False
        Dim reqClause = "(?:رقم|إيصال\s+رقم|ايصال\s+رقم|رقم\s+إيصال|رقم\s+ايصال)\s*[0-9]+"
        If Regex.IsMatch(normalized, reqClause, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then Return True
        If VelratoCanonicalTerms.ContainsAny(normalized, {"اطبع", "اطبيع", "طباعة", "اعرض", "ارسل"}) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' A receipt batch needs receipt wording plus a print-all phrase such as "اطبع ايصالات" or "كل
    ''' الإيصالات". Movement-report wording is excluded first.
    ''' </summary>
    Public Shared Function IsReceiptDetailBatchRequestText(ByVal text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If normalized = "" Then Return False
        If IsReceiptMovementReportRequestText(normalized) Then Return False
        If Not IsReceiptReportText(normalized) Then Return False
        Return VelratoCanonicalTerms.ContainsAny(normalized, {"اطبع إيصالات", "اطبع ايصالات", "كل الإيصالات", "كل الايصالات", "طباعة إيصالات", "طباعة ايصالات", "جميع إيصالات", "جميع ايصالات"})
    End Function

    Public Shared Function IsReceiptDetailPlan(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim measure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        Return String.Equals(measure, "receipt_detail", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(measure, "receipt_detail_batch", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Print and create verbs are checked first, and either one means this is not a movement
    ''' report, even when movement words are present. After the two phrase lists, a plural receipt
    ''' word plus "قبض" or "دفع" is enough. For example, "ايصالات قبض" with no verb returns True.
    ''' </summary>
    Public Shared Function IsReceiptMovementReportRequestText(ByVal text As String) As Boolean
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If normalized = "" Then Return False
        Dim hasPrintIntent = VelratoCanonicalTerms.ContainsAny(normalized, {"اطبع", "اطبيع", "طباعة", "طباعه", "اعرض", "ارسل"})
        Dim hasCreateIntent = VelratoCanonicalTerms.ContainsAny(normalized, {"انشئ", "أنشئ", "إنشاء", "انشاء", "سجل", "اعمل", "ادخل", "إدخال"})
        If hasPrintIntent OrElse hasCreateIntent Then Return False
        If VelratoCanonicalTerms.ContainsAny(normalized, {
            U("064906330648062A06440Adf0637064304270007070704050601000D00"),
            U("0633067906310027064406440643064406410627072A00"),
            U("0633067906310027064406110648062A06510627063106590645062A0020064706270009069006660609020005010502060502050201020007000D020200060C000D02050202000B02070009000D020000060C00060606860626"),
            U("0633067906310027064406110648062A00000DDF"),
            U("0633067906310027062706440649063A060606"),
            U("0633067906310027064406110648062A062A06510627063106590645062A0020064706130009007100023004080206310002006400027A52"),
            U("0633067906310027064406410627072A0607000D0006270705000B000606"),
            U("0633067906310027064406460627064400009DA3"),
            U("0633067906310027064406640648061706CD"),
            U("0633067906310027064406410627072A0007060D"),
            U("06240635068106490625069206410020063506F50933"),
            U("0633067906310027064406490627064B060A"),
            U("0633067906310027064604220020063906300649063A062200000DDE"),
            U("")
        }) Then Return True
        If VelratoCanonicalTerms.ContainsAny(normalized, {
            "حركة إيصالات", "حركة ايصالات", "حركة الإيصالات",
            "تقرير حركة إيصالات", "تقرير حركة ايصالات", "تقرير حركة الإيصالات",
            "حركة إيصالات قبض", "حركة ايصالات قبض", "حركة إيصالات دفع", "حركة ايصالات دفع",
            "تقرير إيصالات قبض", "تقرير ايصالات قبض", "تقرير إيصالات دفع", "تقرير ايصالات دفع",
            "حركة سندات قبض", "حركة سندات دفع", "تقرير الإيصالات", "تقرير الايصالات"
        }) Then Return True
        Dim hasReceiptWord = VelratoCanonicalTerms.ContainsAny(normalized, {"إيصالات", "ايصالات", "الإيصالات", "الايصالات", "سندات"})
        Dim hasFundType = VelratoCanonicalTerms.ContainsAny(normalized, {"قبض", "دفع"})
        If Not hasReceiptWord Then Return False
        Return hasFundType
    End Function

    ''' <summary>
    ''' The plan's domain and measure are compared without trimming, unlike the detail-plan checks,
    ''' which trim the measure.
    ''' </summary>
    Public Shared Function IsInvoicesPlan(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals(If(plan.Domain, ""), "invoices", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(If(plan.Measure, ""), "invoice_movement_report", StringComparison.OrdinalIgnoreCase) OrElse
               IsInvoiceDetailPlan(plan)
    End Function

    Public Shared Function IsReceiptsPlan(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals(If(plan.Domain, ""), "receipts", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(If(plan.Measure, ""), "receipt_movement_report", StringComparison.OrdinalIgnoreCase) OrElse
               IsReceiptDetailPlan(plan)
    End Function

    ''' <summary>
    ''' Returns the kind name for the detected document type. When the type cannot be fixed, it
    ''' returns the ambiguity marker that DetectInvoiceDocumentType wrote, which is "" if nothing
    ''' was detected.
    ''' </summary>
    Public Shared Function DetectInvoiceDocumentKind(ByVal text As String) As String
        Dim ambiguousText = ""
        Dim documentType = DetectInvoiceDocumentType(text, ambiguousText)
        If documentType.HasValue Then
            Return GetInvoiceDocumentKindForDocumentType(documentType.Value)
        End If
        Return ambiguousText
    End Function

    ''' <summary>
    ''' Maps invoice wording to a numeric document type, or to Nothing. Fixed phrases such as
    ''' orders, work orders, manufacturing, transfers and opening stock are tested first. Returns
    ''' come next, then preliminary documents, then plain purchases before plain sales.
    ''' ambiguousKind is set only when a return or preliminary word appears without a side. For
    ''' example, "مردود مشتريات" gives 4, while "مرتجع" alone gives Nothing with "return_ambiguous".
    ''' </summary>
    Public Shared Function DetectInvoiceDocumentType(ByVal text As String, Optional ByRef ambiguousKind As String = "") As Integer?
        ambiguousKind = ""
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If normalized = "" Then Return Nothing

        ' "بيع" also appears inside "مبيعات", so either form counts as sales wording. Order
        ' phrases such as "أمر بيع" are caught earlier, so they never fall through to type 1.
        Dim hasSalesWord = normalized.Contains("مبيعات") OrElse normalized.Contains("بيع")
        Dim hasPurchasesWord = normalized.Contains("مشتريات") OrElse normalized.Contains("شراء")
        Dim hasReturnWord = normalized.Contains("مردود") OrElse normalized.Contains("مرتجع") OrElse normalized.Contains("إرجاع") OrElse normalized.Contains("ارجاع")
        Dim hasPreliminaryWord = normalized.Contains("مبدئية") OrElse normalized.Contains("مبدئي") OrElse normalized.Contains("عرض سعر")

        If normalized.Contains("أمر توريد") OrElse normalized.Contains("امر توريد") OrElse normalized.Contains("أمر بيع") OrElse normalized.Contains("امر بيع") Then
            Return 17
        End If
        If normalized.Contains("أمر شراء") OrElse normalized.Contains("امر شراء") Then
            Return 18
        End If
        If normalized.Contains("صرف أمر شغل") OrElse normalized.Contains("صرف امر شغل") Then
            Return 15
        End If
        If normalized.Contains("استلام أمر شغل") OrElse normalized.Contains("استلام امر شغل") Then
            Return 16
        End If
        If normalized.Contains("تصنيع") Then
            Return 14
        End If
        If normalized.Contains("تحويل مخزني") OrElse normalized.Contains("تحويل مخزن") Then
            Return 10
        End If
        If normalized.Contains("بضاعة أول مدة") OrElse normalized.Contains("بضاعة اول مدة") OrElse normalized.Contains("أول مدة") OrElse normalized.Contains("اول مدة") Then
            Return 6
        End If
        If hasReturnWord AndAlso hasSalesWord Then Return 3
        If hasReturnWord AndAlso hasPurchasesWord Then Return 4
        If hasReturnWord Then
            ambiguousKind = "return_ambiguous"
            Return Nothing
        End If

        If hasPreliminaryWord AndAlso hasSalesWord Then Return 5
        If hasPreliminaryWord AndAlso hasPurchasesWord Then Return 13
        If normalized.Contains("عرض سعر مبيعات") OrElse normalized.Contains("مبدئي مبيعات") Then Return 5
        If normalized.Contains("عرض سعر مشتريات") OrElse normalized.Contains("مبدئي مشتريات") Then Return 13
        If hasPreliminaryWord Then
            ambiguousKind = "preliminary_ambiguous"
            Return Nothing
        End If

        ' When a text names both purchases and sales without a return or preliminary word,
        ' purchases wins because it is tested first.
        If hasPurchasesWord Then Return 2
        If hasSalesWord Then Return 1

        Return Nothing
    End Function

    ''' <summary>
    ''' This is the inverse of GetInvoiceDocumentTypesForKind for single kinds. Codes that are not
    ''' listed return "".
    ''' </summary>
    Public Shared Function GetInvoiceDocumentKindForDocumentType(ByVal documentType As Integer) As String
        Select Case documentType
            Case 1 : Return "sales"
            Case 2 : Return "purchases"
            Case 3 : Return "sales_return"
            Case 4 : Return "purchase_return"
            Case 5 : Return "sales_preliminary"
            Case 6 : Return "opening_inventory"
            Case 10 : Return "inventory_transfer"
            Case 13 : Return "purchase_preliminary"
            Case 14 : Return "manufacturing"
            Case 15 : Return "material_issue"
            Case 16 : Return "material_receipt"
            Case 17 : Return "supply_order"
            Case 18 : Return "purchase_order"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Each kind normally yields one code. The two ambiguous kinds yield both candidates, so
    ''' callers can search across them: "return_ambiguous" gives 3 and 4. An unknown or null kind
    ''' gives an empty list.
    ''' </summary>
    Public Shared Function GetInvoiceDocumentTypesForKind(ByVal documentKind As String) As List(Of Integer)
        Dim result As New List(Of Integer)()
        Select Case (If(documentKind, "")).Trim().ToLowerInvariant()
            Case "sales" : result.Add(1)
            Case "purchases" : result.Add(2)
            Case "sales_return" : result.Add(3)
            Case "purchase_return" : result.Add(4)
            Case "sales_preliminary" : result.Add(5)
            Case "opening_inventory" : result.Add(6)
            Case "inventory_transfer" : result.Add(10)
            Case "purchase_preliminary" : result.Add(13)
            Case "manufacturing" : result.Add(14)
            Case "material_issue" : result.Add(15)
            Case "material_receipt" : result.Add(16)
            Case "supply_order" : result.Add(17)
            Case "purchase_order" : result.Add(18)
            Case "return_ambiguous" : result.Add(3) : result.Add(4)
            Case "preliminary_ambiguous" : result.Add(5) : result.Add(13)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Returns the table name for each document kind, and "" for unknown or ambiguous kinds.
    ''' </summary>
    Public Shared Function GetInvoiceCanonicalTblNoName(ByVal documentKind As String) As String
        Select Case (If(documentKind, "")).Trim().ToLowerInvariant()
            Case "sales" : Return "TblFatoraPayNo"
            Case "purchases" : Return "TblFatoraShraNo"
            Case "sales_return" : Return "TblFatoraReturnPayNo"
            Case "purchase_return" : Return "TblFatoraReturnShraNo"
            Case "sales_preliminary" : Return "TblFatoraPayMbdNo"
            Case "opening_inventory" : Return "TblFatoraAolAlmodaNo"
            Case "inventory_transfer" : Return "TblFatoraStoreNo"
            Case "purchase_preliminary" : Return "TblFatoraShraMbdNo"
            Case "manufacturing" : Return "TblFatoraEntagNo"
            Case "material_issue" : Return "TblFatoraSarfMawadNo"
            Case "material_receipt" : Return "TblFatoraEstlamMawadNo"
            Case "supply_order" : Return "TblFatoraGarmetraTawreedNo"
            Case "purchase_order" : Return "TblFatoraGarmetraShraNo"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' The order decides mixed texts: a card word wins over a deferred-payment word, which wins
    ''' over a cash word. No match gives "".
    ''' </summary>
    Public Shared Function DetectInvoicePaymentType(ByVal text As String) As String
        If VelratoCanonicalTerms.ContainsAny(text, {"بطاقة", "كرت", "card"}) Then Return "card"
        If VelratoCanonicalTerms.ContainsAny(text, {"آجل", "اجل", "دين", "على الحساب"}) Then Return "credit"
        If VelratoCanonicalTerms.ContainsAny(text, {"نقد", "نقدي", "كاش", "cash"}) Then Return "cash"
        Return ""
    End Function

    Public Shared Function WantsInvoiceProfit(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, {"ربح فاتورة", "أرباح", "ارباح", "ربحية", "profit"})
    End Function

    ''' <summary>
    ''' Receipt wording is tested first, so a text with both "قبض" and "دفع" counts as "receipt".
    ''' </summary>
    Public Shared Function DetectReceiptBookType(ByVal text As String) As String
        If VelratoCanonicalTerms.ContainsAny(text, {"قبض", "القبض"}) Then Return "receipt"
        If VelratoCanonicalTerms.ContainsAny(text, {"دفع", "صرف"}) Then Return "payment"
        Return ""
    End Function

    ''' <summary>
    ''' English, transliterated and Arabic spellings all map to the same two table names, matched
    ''' after trimming and lower-casing. Anything else gives "".
    ''' </summary>
    Public Shared Function GetReceiptCanonicalTblNoName(ByVal bookType As String) As String
        Select Case (If(bookType, "")).Trim().ToLowerInvariant()
            Case "receipt", "qabd", "قبض"
                Return "TblEsalQabdNo"
            Case "payment", "sarf", "دفع", "صرف"
                Return "TblEsalSarfNo"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Payment books map to the debit side and receipt books to the credit side. Any other value,
    ''' including "", returns "both".
    ''' </summary>
    Public Shared Function ResolveReceiptAccountSide(ByVal bookType As String) As String
        Select Case (If(bookType, "")).Trim().ToLowerInvariant()
            Case "payment", "sarf", "دفع", "صرف"
                Return "debit"
            Case "receipt", "qabd", "قبض"
                Return "credit"
            Case Else
                Return "both"
        End Select
    End Function

    ''' <summary>
    ''' Builds the item columns the request asks for. The plan's RequestedFields are normalized
    ''' first. A names-only request then returns just item_name, and explicit projection wording in
    ''' the text replaces everything else. An existing list_report keeps the plan's fields as they
    ''' are. Otherwise aliases found in the text are added, except those the user used as a filter.
    ''' The result always passes through OrderItemFields, so it is deduplicated and in canonical
    ''' order.
    ''' </summary>
    Public Shared Function GetRequestedItemFields(ByVal plan As SilaQueryPlan) As List(Of String)
        Dim result As New List(Of String)()
        If plan Is Nothing Then Return result
        If plan.RequestedFields IsNot Nothing Then
            For Each field In plan.RequestedFields
                Dim normalizedField = NormalizeItemFieldName(field)
                If normalizedField <> "" AndAlso Not result.Contains(normalizedField) Then result.Add(normalizedField)
            Next
        End If
        If IsOnlyItemNamesRequest(plan) Then Return OrderItemFields(New List(Of String) From {"item_name"})

        Dim explicitProjectionFields = DetectExplicitItemProjectionFields(plan.UserText)
        If explicitProjectionFields.Count > 0 Then Return OrderItemFields(explicitProjectionFields)
        If result.Count > 0 AndAlso String.Equals(If(plan.QueryShape, ""), "list_report", StringComparison.OrdinalIgnoreCase) Then Return OrderItemFields(result)

        Dim userText = If(plan.UserText, "")
        For Each entry In ItemRequestedFieldTerms
            ' The filter exclusion keeps "السعر اكبر من 100" from adding an item_price column,
            ' because that price is a condition rather than a requested column.
            If VelratoCanonicalTerms.ContainsAny(userText, entry.Value) AndAlso Not IsItemFieldTermUsedAsFilter(userText, entry.Value) AndAlso Not result.Contains(entry.Key) Then result.Add(entry.Key)
        Next

        Return OrderItemFields(result)
    End Function

    ''' <summary>
    ''' Returns True when any alias, at the start of the text or after whitespace, is followed by an
    ''' optional copula and a comparison word or symbol. For example, "الرصيد اقل من 5" matches the
    ''' alias "الرصيد" and then "اقل من". A null alias list or an empty text gives False.
    ''' </summary>
    Private Shared Function IsItemFieldTermUsedAsFilter(ByVal userText As String, ByVal aliases As IEnumerable(Of String)) As Boolean
        Dim normalizedText = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        If normalizedText = "" OrElse aliases Is Nothing Then Return False

        Dim comparisonTerms = "(?:هو|هي|يساوي)?\s*(?:أكبر\s+من|اكبر\s+من|أقل\s+من|اقل\s+من|يساوي|لا\s+يساوي|فوق|تحت|=|<>|>|<|>=|<=)"
        For Each [alias] In aliases
            Dim normalizedAlias = VelratoCanonicalTerms.NormalizeArabic([alias]).ToLowerInvariant()
            If normalizedAlias = "" Then Continue For
            If Regex.IsMatch(normalizedText, "(^|\s)" & Regex.Escape(normalizedAlias) & "\s*" & comparisonTerms, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' The default columns are fixed and do not depend on plan. They are sorted into the item_id,
    ''' item_name, item_category, item_group, item_classification, item_balance, item_price order.
    ''' </summary>
    Public Shared Function GetDefaultItemReportFields(ByVal plan As SilaQueryPlan) As List(Of String)
        Dim result As New List(Of String)()
        result.Add("item_id")
        result.Add("item_name")
        result.Add("item_category")
        result.Add("item_group")
        result.Add("item_classification")
        result.Add("item_balance")
        result.Add("item_price")
        Return OrderItemFields(result)
    End Function

    ''' <summary>
    ''' Names-only requests, and requests with "only" or explicit projection wording, return just
    ''' the requested fields. Otherwise the defaults are extended with each requested field that is
    ''' not also a filter field in the plan. The filter test keeps a column someone filtered on from
    ''' being added twice.
    ''' </summary>
    Public Shared Function GetItemReportFields(ByVal plan As SilaQueryPlan, ByVal requestedFields As IEnumerable(Of String)) As List(Of String)
        Dim orderedRequestedFields = OrderItemFields(requestedFields)
        If IsOnlyItemNamesRequest(plan) Then Return OrderItemFields(New List(Of String) From {"item_name"})
        If IsExplicitOnlyProjectionRequest(plan) AndAlso orderedRequestedFields.Count > 0 Then Return orderedRequestedFields
        If IsExplicitItemProjectionRequest(plan) AndAlso orderedRequestedFields.Count > 0 Then Return orderedRequestedFields
        Dim result = GetDefaultItemReportFields(plan)
        For Each field In orderedRequestedFields
            If Not HasItemFieldFilter(plan, field) Then AddRequestedField(result, field)
        Next
        Return OrderItemFields(result)
    End Function

    Public Shared Function IsExplicitItemProjectionRequest(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return DetectExplicitItemProjectionFields(plan.UserText).Count > 0
    End Function

    ''' <summary>
    ''' Collects field names from up to four text clauses. These are an explicit "columns:" clause,
    ''' a clause after a show verb, a clause after a "by name/price..." prefix, and a trailing
    ''' "و+field" list. A clause is parsed by tokens first. Only when no token resolves is it
    ''' scanned alias by alias, with second and third price tested before plain price.
    ''' </summary>
    Private Shared Function DetectExplicitItemProjectionFields(ByVal userText As String) As List(Of String)
        Dim result As New List(Of String)()
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, "")).Trim()
        If normalized = "" Then Return result

        Dim clauses As New List(Of String)()
        Dim exactClause = ""
        If TryExtractExplicitItemColumnClause(normalized, exactClause) Then clauses.Add(exactClause)

        ' The first pattern captures the text after a show or want verb, up to a scoping word such
        ' as "من" or "فقط" or the end. The second pattern takes everything after a leading
        ' "بالاسم", "بالسعر" and similar prefixes.
        Dim genericPatterns = New String() {
            "(?:^|\s)(?:اعرض|أظهر|اظهر|هات|أريد|اريد)\s+(?:لي|لنا)?\s+(.+?)(?=\s+(?:للصنف|للأصناف|للاصناف|من|في|حسب|فقط)\b|$)",
            "^(?:بالاسم|بالرقم|بالسعر|بالرصيد|بالتكلفة|بالتصنيف|بالمجموعة|بالباركود|بالوحدة)\s+(.+)$"
        }
        For Each pattern In genericPatterns
            Dim match = Regex.Match(normalized, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If match.Success Then clauses.Add(match.Groups(1).Value)
        Next

        Dim inlineProjectionClause = ExtractInlineItemProjectionClause(normalized)
        If inlineProjectionClause <> "" Then clauses.Add(inlineProjectionClause)

        For Each clause In clauses
            Dim unknownColumns As List(Of String) = Nothing
            Dim parsedFields = ParseItemProjectionFieldsFromText(clause, unknownColumns)
            If parsedFields.Count > 0 Then
                For Each field In parsedFields
                    If Not result.Contains(field) Then result.Add(field)
                Next
                Continue For
            End If

            AddProjectionFieldIfPresent(result, clause, "item_second_price")
            AddProjectionFieldIfPresent(result, clause, "item_third_price")
            AddProjectionFieldIfPresent(result, clause, "item_id")
            AddProjectionFieldIfPresent(result, clause, "item_name")
            AddProjectionFieldIfPresent(result, clause, "item_barcode")
            AddProjectionFieldIfPresent(result, clause, "item_category")
            AddProjectionFieldIfPresent(result, clause, "item_group")
            AddProjectionFieldIfPresent(result, clause, "item_classification")
            AddProjectionFieldIfPresent(result, clause, "item_balance")
            AddProjectionFieldIfPresent(result, clause, "item_unit")
            AddProjectionFieldIfPresent(result, clause, "item_price")
            AddProjectionFieldIfPresent(result, clause, "item_cost")
            AddProjectionFieldIfPresent(result, clause, "item_currency")
        Next

        Return OrderItemFields(result)
    End Function

    ''' <summary>
    ''' Only the first pattern that matches is used. Its capture runs to the end of the text and is
    ''' cleaned. The method returns True only if something other than punctuation is left.
    ''' columnClause is always reset to "" before matching.
    ''' </summary>
    Public Shared Function TryExtractExplicitItemColumnClause(ByVal userText As String, ByRef columnClause As String) As Boolean
        columnClause = ""
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, "")).Trim()
        If normalized = "" Then Return False

        Dim explicitColumnPatterns = New String() {
            "(?:^|\s)(?:الأعمدة\s+المطلوبة|الاعمدة\s+المطلوبة|الأعمدة|الاعمدة|columns)\s*:?\s*(.+)$"
        }

        For Each pattern In explicitColumnPatterns
            Dim match = Regex.Match(normalized, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If Not match.Success Then Continue For
            columnClause = CleanItemProjectionColumnClause(match.Groups(1).Value)
            Return columnClause <> ""
        Next

        Return False
    End Function

    ''' <summary>
    ''' Captures the text from the first space-preceded "و" plus field word through to the end, then
    ''' removes the conjunction "و" before each field word. For example, "اعرض الأصناف والسعر
    ''' والرصيد" yields "السعر الرصيد" before the final clean.
    ''' </summary>
    Private Shared Function ExtractInlineItemProjectionClause(ByVal userText As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, "")).Trim()
        If normalized = "" Then Return ""

        Dim inlinePatterns = New String() {
            "(?:^|\s)(و(?:الاسم|اسم\s+الصنف|رقم\s+الصنف|السعر|الرصيد|التكلفة|التصنيف|المجموعة|الباركود|الوحدة).*)$"
        }

        For Each pattern In inlinePatterns
            Dim inlineMatch = Regex.Match(normalized, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If inlineMatch.Success Then
                Return CleanItemProjectionColumnClause(
                    Regex.Replace(inlineMatch.Groups(1).Value, "(^|\s)و(?=(?:الاسم|اسم\s+الصنف|رقم\s+الصنف|السعر|الرصيد|التكلفة|التصنيف|المجموعة|الباركود|الوحدة))", "$1", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
                )
            End If
        Next

        Return ""
    End Function
    ''' <summary>
    ''' Splits a column clause on " و ", "and", Latin or Arabic commas and semicolons, pipes or
    ''' slashes. It resolves each token by exact alias first and by contained alias second. For
    ''' example, "السعر والباركود" becomes "السعر و الباركود", which gives the tokens item_price and
    ''' item_barcode, returned as item_barcode, item_price in canonical order. Tokens that resolve
    ''' to nothing are collected once each in unknownColumns.
    ''' </summary>
    Public Shared Function ParseItemProjectionFieldsFromText(ByVal columnText As String, ByRef unknownColumns As List(Of String)) As List(Of String)
        unknownColumns = New List(Of String)()
        Dim result As New List(Of String)()
        Dim cleanedClause = CleanItemProjectionColumnClause(columnText)
        If cleanedClause = "" Then Return result

        ' This inserts spaces around a "و" prefix that is joined to the next word, so the split
        ' below can separate "السعر والرصيد" into two tokens.
        cleanedClause = Regex.Replace(cleanedClause, "\s+و(?=\S)", " و ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        cleanedClause = Regex.Replace(cleanedClause, "\s+و(?=\S)", " و ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Dim tokens = Regex.Split(cleanedClause, "\s+(?:و|and)\s+|[,،;؛\|/]+", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        For Each token In tokens
            Dim cleanedToken = CleanItemProjectionColumnToken(token)
            If cleanedToken = "" Then Continue For

            Dim normalizedField = NormalizeItemFieldName(cleanedToken)
            If normalizedField = "" Then
                normalizedField = DetectItemProjectionFieldFromToken(cleanedToken)
            End If

            If normalizedField <> "" Then
                If Not result.Contains(normalizedField) Then result.Add(normalizedField)
            ElseIf Not unknownColumns.Contains(cleanedToken) Then
                unknownColumns.Add(cleanedToken)
            End If
        Next

        Return OrderItemFields(result)
    End Function

    ''' <summary>
    ''' Strips a leading "columns:" label, collapses runs of whitespace, and trims punctuation and
    ''' the conjunction letter from both ends.
    ''' </summary>
    Private Shared Function CleanItemProjectionColumnClause(ByVal value As String) As String
        Dim cleaned = (If(value, "")).Trim()
        If cleaned = "" Then Return ""
        cleaned = Regex.Replace(cleaned, "^(?:الأعمدة\s+المطلوبة|الاعمدة\s+المطلوبة|الأعمدة|الاعمدة|columns)\s*:?\s*", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        cleaned = cleaned.Trim(" "c, ":"c, ","c, "."c, "و"c, ";"c, "و"c, "-"c)
        Return cleaned
    End Function

    ''' <summary>
    ''' Also drops a bare "المطلوبة" label and a trailing "only" or "فقط", so that a token such as
    ''' "السعر فقط" normalizes to its alias.
    ''' </summary>
    Private Shared Function CleanItemProjectionColumnToken(ByVal value As String) As String
        Dim cleaned = (If(value, "")).Trim()
        If cleaned = "" Then Return ""
        cleaned = Regex.Replace(cleaned, "^(?:الأعمدة\s+المطلوبة|الاعمدة\s+المطلوبة|الأعمدة|الاعمدة|columns|المطلوبة|مطلوبة)\s*:?\s*", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        cleaned = Regex.Replace(cleaned, "\s+(?:only|فقط)$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim()
        cleaned = cleaned.Trim(" "c, ":"c, ","c, "."c, "و"c, ";"c, "و"c, "-"c)
        Return cleaned
    End Function

    ''' <summary>
    ''' A bare "اسم" or "الاسم" maps straight to item_name. Other tokens are matched against aliases
    ''' contained in them, in this fixed priority. item_price is refused when the token also
    ''' contains a second or third price alias, so a plain-price alias inside "السعر الثاني" never
    ''' wins.
    ''' </summary>
    Private Shared Function DetectItemProjectionFieldFromToken(ByVal token As String) As String
        Dim cleanedToken = (If(token, "")).Trim()
        If cleanedToken = "" Then Return ""
        Dim nameTerms As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"الاسم", "item_name"},
            {"اسم", "item_name"}
        }
        Dim normalizedToken = VelratoCanonicalTerms.NormalizeArabic(cleanedToken).ToLowerInvariant()
        If nameTerms.ContainsKey(normalizedToken) Then Return nameTerms(normalizedToken)
        Dim preferredFieldOrder = {
            "item_second_price",
            "item_third_price",
            "item_id",
            "item_name",
            "item_barcode",
            "item_category",
            "item_group",
            "item_classification",
            "item_balance",
            "item_unit",
            "item_price",
            "item_cost",
            "item_currency"
        }
        For Each canonicalField In preferredFieldOrder
            Dim aliases As String() = Nothing
            If ItemRequestedFieldTerms.TryGetValue(canonicalField, aliases) AndAlso aliases IsNot Nothing Then
                For Each [alias] In aliases
                    If VelratoCanonicalTerms.ContainsAny(cleanedToken, {[alias]}) Then
                        If Not String.Equals(canonicalField, "item_price", StringComparison.OrdinalIgnoreCase) OrElse Not (VelratoCanonicalTerms.ContainsAny(cleanedToken, ItemRequestedFieldTerms("item_second_price")) OrElse VelratoCanonicalTerms.ContainsAny(cleanedToken, ItemRequestedFieldTerms("item_third_price"))) Then
                            Return canonicalField
                        End If
                    End If
                Next
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Adds the field at most once, on the first contained alias. It uses the same rule as
    ''' DetectItemProjectionFieldFromToken, so plain price is not added for a segment that names the
    ''' second or third price.
    ''' </summary>
    Private Shared Sub AddProjectionFieldIfPresent(ByVal result As IList(Of String), ByVal segment As String, ByVal canonicalField As String)
        If result Is Nothing OrElse String.IsNullOrWhiteSpace(canonicalField) OrElse result.Contains(canonicalField) Then Return
        Dim aliases As String() = Nothing
        If Not ItemRequestedFieldTerms.TryGetValue(canonicalField, aliases) OrElse aliases Is Nothing Then Return
        For Each [alias] In aliases
            If VelratoCanonicalTerms.ContainsAny(segment, {[alias]}) Then
                If Not String.Equals(canonicalField, "item_price", StringComparison.OrdinalIgnoreCase) OrElse Not (VelratoCanonicalTerms.ContainsAny(segment, ItemRequestedFieldTerms("item_second_price")) OrElse VelratoCanonicalTerms.ContainsAny(segment, ItemRequestedFieldTerms("item_third_price"))) Then
                    result.Add(canonicalField)
                    Return
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' A names-only request needs an "only" word from IsExplicitOnlyProjectionRequest and a names
    ''' phrase. Both callers then return just item_name.
    ''' </summary>
    Private Shared Function IsOnlyItemNamesRequest(ByVal plan As SilaQueryPlan) As Boolean
        If Not IsExplicitOnlyProjectionRequest(plan) Then Return False
        Return VelratoCanonicalTerms.ContainsAny(If(plan.UserText, ""), {"أسماء الأصناف", "اسماء الاصناف", "اسم الصنف", "الأسماء فقط", "الاسم فقط"})
    End Function

    Public Shared Function IsExplicitOnlyProjectionRequest(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, {"فقط", "بس", "only"})
    End Function

    ''' <summary>
    ''' Builds the account columns requested. A contact request returns at once with customer_name
    ''' plus mobile or phone, and customer_code or customer_address only when the plan lists them.
    ''' For other requests, the plan fields are added, then aliases found in the text, then
    ''' group-report columns. The debit column is left out of customer debtor reports unless the
    ''' text asks for debit explicitly.
    ''' </summary>
    Public Shared Function GetRequestedAccountFields(ByVal plan As SilaQueryPlan) As List(Of String)
        Dim result As New List(Of String)()
        If plan Is Nothing Then Return result
        Dim userText = If(plan.UserText, "")

        If IsCustomerContactIntent(plan) Then
            AddRequestedField(result, "customer_name")
            If plan.RequestedFields IsNot Nothing Then
                For Each field In plan.RequestedFields
                    Dim normalizedField = NormalizeAccountFieldName(field)
                    If normalizedField = "customer_code" OrElse normalizedField = "customer_address" Then AddRequestedField(result, normalizedField)
                Next
            End If
            If VelratoCanonicalTerms.ContainsAny(userText, {"جوال", "موبايل", "هاتف محمول"}) Then
                AddRequestedField(result, "customer_mobile")
            Else
                AddRequestedField(result, "customer_phone")
            End If
            Return OrderAccountFields(result)
        End If

        If plan.RequestedFields IsNot Nothing Then
            For Each field In plan.RequestedFields
                Dim normalizedField = NormalizeAccountFieldName(field)
                If normalizedField <> "" AndAlso Not result.Contains(normalizedField) Then result.Add(normalizedField)
            Next
        End If

        For Each entry In AccountRequestedFieldTerms
            ' In a debtor report the word "مدين" describes which customers to show, not a debit
            ' column. Only explicit wording such as "عمود مدين" brings the debit column back.
            If String.Equals(entry.Key, "debit", StringComparison.OrdinalIgnoreCase) AndAlso IsCustomerDebtorReport(plan) AndAlso IsDebtorIntent(plan) AndAlso Not IsExplicitDebitProjectionIntent(userText) Then Continue For
            If VelratoCanonicalTerms.ContainsAny(userText, entry.Value) AndAlso Not result.Contains(entry.Key) Then result.Add(entry.Key)
        Next

        If IsCustomerContactIntent(plan) Then
            AddRequestedField(result, "customer_name")
            If VelratoCanonicalTerms.ContainsAny(userText, {"جوال", "موبايل", "هاتف محمول"}) Then
                AddRequestedField(result, "customer_mobile")
            Else
                AddRequestedField(result, "customer_phone")
            End If
        End If
        If IsAccountGroupReportIntent(plan) Then
            AddRequestedField(result, "account_name")
            AddRequestedField(result, "account_balance")
        End If
        Return OrderAccountFields(result)
    End Function

    Public Shared Function GetDefaultAccountLookupFields(ByVal plan As SilaQueryPlan) As List(Of String)
        Return OrderAccountFields(New List(Of String) From {"account_name", "debit", "credit", "account_balance"})
    End Function

    ''' <summary>
    ''' Contact and group measures have fixed column sets. Other reports use code, name and balance.
    ''' Customer debtor reports use customer_name in place of account_name. Debit and credit columns
    ''' are added when the plan filters on them. A null plan returns the base list without
    ''' reordering.
    ''' </summary>
    Public Shared Function GetDefaultAccountReportFields(ByVal plan As SilaQueryPlan) As List(Of String)
        If String.Equals(If(plan Is Nothing, "", plan.Measure), "customer_contacts", StringComparison.OrdinalIgnoreCase) Then
            Return OrderAccountFields(New List(Of String) From {"customer_name", "customer_phone"})
        End If

        If String.Equals(If(plan Is Nothing, "", plan.Measure), "account_group_balance_report", StringComparison.OrdinalIgnoreCase) Then
            Return OrderAccountFields(New List(Of String) From {"account_code", "account_name", "account_group", "account_balance"})
        End If

        Dim result As New List(Of String) From {"account_code", If(IsCustomerDebtorReport(plan), "customer_name", "account_name"), "account_group", "account_balance"}
        If plan Is Nothing Then Return result
        If HasAccountFieldFilter(plan, "account_code") Then result.Insert(1, "account_code")
        If HasAccountFieldFilter(plan, "debit") Then result.Add("debit")
        If HasAccountFieldFilter(plan, "credit") Then result.Add("credit")
        Return OrderAccountFields(result)
    End Function

    ''' <summary>
    ''' An "only" request with requested fields returns just those fields. Otherwise each requested
    ''' field is added to the defaults, and the merged list is reordered and deduplicated.
    ''' </summary>
    Public Shared Function GetAccountReportFields(ByVal plan As SilaQueryPlan, ByVal requestedFields As IEnumerable(Of String)) As List(Of String)
        Dim orderedRequestedFields = OrderAccountFields(requestedFields)
        If IsExplicitOnlyProjectionRequest(plan) AndAlso orderedRequestedFields.Count > 0 Then Return orderedRequestedFields
        Dim result = GetDefaultAccountReportFields(plan)
        For Each field In orderedRequestedFields
            AddRequestedField(result, field)
        Next
        Return OrderAccountFields(result)
    End Function

    Public Shared Function GetDefaultAccountStatementFields(ByVal plan As SilaQueryPlan) As List(Of String)
        Return OrderAccountFields(New List(Of String) From {"document_date", "document_type", "reference", "debit", "credit", "running_balance"})
    End Function

    ''' <summary>
    ''' Returns the canonical key whose own name or any alias equals the normalized value, and only
    ''' if SilaSchemaCatalog supports that key. Partial matches do not count, so "سعر البيع الجديد"
    ''' gives "".
    ''' </summary>
    Public Shared Function NormalizeItemFieldName(ByVal value As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        If normalized = "" Then Return ""
        For Each entry In ItemRequestedFieldTerms
            If normalized = entry.Key AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(entry.Key) Then Return entry.Key
            For Each [alias] In entry.Value
                If normalized = VelratoCanonicalTerms.NormalizeArabic([alias]).ToLowerInvariant() AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(entry.Key) Then
                    Return entry.Key
                End If
            Next
        Next
        Return ""
    End Function

    ''' <summary>
    ''' A few fields have no alias table entry, such as contact columns, account_group and tree
    ''' level names. They are accepted by exact name when the catalog supports them. Everything else
    ''' goes through the alias table, and the first matching entry wins.
    ''' </summary>
    Public Shared Function NormalizeAccountFieldName(ByVal value As String) As String
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        If normalized = "" Then Return ""

        Select Case normalized
            Case "customer_code", "customer_phone", "customer_mobile", "customer_address", "account_group", "tree_name_3", "account_tree_level_3"
                If SilaSchemaCatalog.IsSupportedCanonicalField(normalized) Then
                    Return normalized
                End If
        End Select

        For Each entry In AccountRequestedFieldTerms
            If normalized = entry.Key AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(entry.Key) Then
                Return entry.Key
            End If
            For Each [alias] In entry.Value
                If normalized = VelratoCanonicalTerms.NormalizeArabic([alias]).ToLowerInvariant() AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(entry.Key) Then
                    Return entry.Key
                End If
            Next
        Next
        Return ""
    End Function

    Public Shared Function GetItemFieldCaption(ByVal fieldName As String) As String
        Return GetCanonicalFieldCaption(fieldName)
    End Function

    ''' <summary>
    ''' Falls back to the field name itself when the catalog has no definition, so a caption is
    ''' never empty for a non-empty field name.
    ''' </summary>
    Public Shared Function GetCanonicalFieldCaption(ByVal fieldName As String) As String
        Dim fieldDefinition As SilaCanonicalFieldDefinition = Nothing
        If SilaSchemaCatalog.TryGetCanonicalFieldDefinition(fieldName, fieldDefinition) AndAlso fieldDefinition IsNot Nothing Then
            Return fieldDefinition.DisplayName
        End If
        Return fieldName
    End Function

    ''' <summary>
    ''' Besides the explicit measure, this needs both a customer or account word and a phone or
    ''' mobile word in the text.
    ''' </summary>
    Public Shared Function IsCustomerContactIntent(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If String.Equals(If(plan.Measure, ""), "customer_contacts", StringComparison.OrdinalIgnoreCase) Then Return True

        Dim userText = If(plan.UserText, "")
        Dim customerTerms = New String() {"عميل", "عملاء", "العملاء", "حساب", "زبون"}
        Dim contactTerms = New String() {"هاتف", "هاتفه", "جوال", "موبايل", "تليفون", "رقم الهاتف", "رقم الجوال", "أرقام تواصل", "ارقام تواصل"}
        Return VelratoCanonicalTerms.ContainsAny(userText, customerTerms) AndAlso VelratoCanonicalTerms.ContainsAny(userText, contactTerms)
    End Function

    ''' <summary>
    ''' Besides the explicit measure, the text must name one of the known account groups and also
    ''' use report or balance wording.
    ''' </summary>
    Public Shared Function IsAccountGroupReportIntent(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If String.Equals(If(plan.Measure, ""), "account_group_balance_report", StringComparison.OrdinalIgnoreCase) Then Return True
        If DetectAccountGroupScopeValue(plan.UserText) = "" Then Return False
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, {"تقرير", "رصيد", "أرصدة", "ارصدة", "حسب مجموعة", "حسب نوع"})
    End Function

    ''' <summary>
    ''' Checks run in a fixed order, so debtor wording wins over creditor wording, which wins over
    ''' suppliers, expenses and revenue. The method returns one of these five fixed Arabic group
    ''' labels, or "".
    ''' </summary>
    Public Shared Function DetectAccountGroupScopeValue(ByVal userText As String) As String
        If VelratoCanonicalTerms.ContainsAny(userText, {"العملاء المدينون", "المدينون", "مدينون", "مدين"}) Then Return "العملاء المدينون"
        If VelratoCanonicalTerms.ContainsAny(userText, {"العملاء الدائنون", "الدائنون", "دائنون"}) Then Return "العملاء الدائنون"
        If VelratoCanonicalTerms.ContainsAny(userText, {"الموردون", "الموردين", "موردين"}) Then Return "الموردون"
        If VelratoCanonicalTerms.ContainsAny(userText, {"المصروفات", "المصاريف"}) Then Return "المصروفات"
        If VelratoCanonicalTerms.ContainsAny(userText, {"الإيرادات", "الايرادات", "الإيراد", "الايراد", "دخل"}) Then Return "الإيرادات"
        Return ""
    End Function

    Private Shared Sub AddRequestedField(ByVal result As IList(Of String), ByVal fieldName As String)
        If result Is Nothing OrElse String.IsNullOrWhiteSpace(fieldName) Then Return
        If Not result.Contains(fieldName) Then result.Add(fieldName)
    End Sub

    ''' <summary>
    ''' Prefers the catalog's SQL expression for item_price. When the catalog returns "", it builds
    ''' "t.ItemSar" for the alias "t", or a bare "ItemSar" when there is no alias.
    ''' </summary>
    Public Shared Function GetDefaultItemPriceSqlExpression(ByVal aliasName As String) As String
        Dim expression = SilaSchemaCatalog.GetCanonicalFieldSqlExpression("item_price", aliasName)
        If expression <> "" Then
            Return expression
        End If
        Return If(String.IsNullOrWhiteSpace(aliasName), "", aliasName.Trim() & ".") & "ItemSar"
    End Function

    ''' <summary>
    ''' Returns the trimmed input first, then laptop spellings in Arabic and English when any laptop
    ''' variant appears. Spaces are removed before the Arabic single-word check. The list grows only
    ''' through AddDistinctSearchTerm, so a variant that equals the input is not repeated. An empty
    ''' input gives an empty list.
    ''' </summary>
    Public Shared Function ExpandItemNameSearchTerms(ByVal value As String) As List(Of String)
        Dim result As New List(Of String)()
        Dim baseValue = (If(value, "")).Trim()
        If baseValue = "" Then Return result

        AddDistinctSearchTerm(result, baseValue)

        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(baseValue).ToLowerInvariant()
        normalized = Regex.Replace(normalized, "\s+", " ").Trim()
        Dim compact = normalized.Replace(" ", "")

        Dim isLaptop = normalized.Contains("laptop") OrElse normalized.Contains("labtop") OrElse normalized.Contains("notebook") OrElse normalized.Contains("note book") OrElse normalized.Contains("لاب توب") OrElse compact.Contains("لابتوب") OrElse compact.Contains("حاسوب")
        If isLaptop Then
            AddDistinctSearchTerm(result, "لاب توب")
            AddDistinctSearchTerm(result, "لابتوب")
            AddDistinctSearchTerm(result, "laptop")
            AddDistinctSearchTerm(result, "notebook")
            AddDistinctSearchTerm(result, "labtop")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Two terms count as duplicates if they match case-insensitively, either as given or after
    ''' NormalizeArabic. Blank values are ignored.
    ''' </summary>
    Private Shared Sub AddDistinctSearchTerm(ByVal items As List(Of String), ByVal value As String)
        If items Is Nothing Then Return
        Dim clean = (If(value, "")).Trim()
        If clean = "" Then Return
        For Each existingItem In items
            If String.Equals(existingItem, clean, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(VelratoCanonicalTerms.NormalizeArabic(existingItem), VelratoCanonicalTerms.NormalizeArabic(clean), StringComparison.OrdinalIgnoreCase) Then Return
        Next
        items.Add(clean)
    End Sub

    ''' <summary>
    ''' For each filterable field, the method scans every place its aliases occur. It strips a
    ''' leading copula or preposition from the text that follows and tries to read a comparison. The
    ''' first alias occurrence that parses gives one filter, and Exit For then skips that field's
    ''' remaining aliases. For example, "الرصيد اكبر من 10" yields item_balance with "&gt;" and
    ''' "10".
    ''' </summary>
    Public Shared Function DetectItemNumericFilters(ByVal userText As String) As List(Of VelratoPlanFilter)
        Dim result As New List(Of VelratoPlanFilter)()
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(userText).ToLowerInvariant()
        If normalized = "" Then Return result

        For Each entry In ItemNumericFilterTerms
            For Each [alias] In entry.Value
                Dim normalizedAlias = VelratoCanonicalTerms.NormalizeArabic([alias]).ToLowerInvariant()
                If normalizedAlias = "" Then Continue For
                Dim index As Integer = 0
                Do
                    Dim foundIndex = normalized.IndexOf(normalizedAlias, index, StringComparison.OrdinalIgnoreCase)
                    If foundIndex < 0 Then Exit Do
                    Dim tail = normalized.Substring(Math.Min(normalized.Length, foundIndex + normalizedAlias.Length)).Trim()
                    tail = Regex.Replace(tail, "^(هو|هي|يساوي|تساوي|من|عن|بين)\b", "").Trim()
                    Dim operatorValue As String = "", value As String = "", valueTo As String = ""
                    If TryParseArabicComparisonTail(tail, operatorValue, value, valueTo) Then
                        result.Add(New VelratoPlanFilter() With {.Field = entry.Key, .[Operator] = operatorValue, .Value = value, .ValueTo = valueTo})
                        Exit For
                    End If
                    ' Moving the search start past this occurrence lets a later use of the same
                    ' alias be tried when the first one has no parsable comparison.
                    index = foundIndex + normalizedAlias.Length
                Loop
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' This repeats the item scan over AccountNumericFilterTerms. Each account field contributes at
    ''' most one filter.
    ''' </summary>
    Public Shared Function DetectAccountNumericFilters(ByVal userText As String) As List(Of VelratoPlanFilter)
        Dim result As New List(Of VelratoPlanFilter)()
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(userText).ToLowerInvariant()
        If normalized = "" Then Return result

        For Each entry In AccountNumericFilterTerms
            For Each [alias] In entry.Value
                Dim normalizedAlias = VelratoCanonicalTerms.NormalizeArabic([alias]).ToLowerInvariant()
                If normalizedAlias = "" Then Continue For
                Dim index As Integer = 0
                Do
                    Dim foundIndex = normalized.IndexOf(normalizedAlias, index, StringComparison.OrdinalIgnoreCase)
                    If foundIndex < 0 Then Exit Do
                    Dim tail = normalized.Substring(Math.Min(normalized.Length, foundIndex + normalizedAlias.Length)).Trim()
                    tail = Regex.Replace(tail, "^(هو|هي|يساوي|تساوي|من|عن|بين)\b", "").Trim()
                    Dim operatorValue As String = "", value As String = "", valueTo As String = ""
                    If TryParseArabicComparisonTail(tail, operatorValue, value, valueTo) Then
                        result.Add(New VelratoPlanFilter() With {.Field = entry.Key, .[Operator] = operatorValue, .Value = value, .ValueTo = valueTo})
                        Exit For
                    End If
                    index = foundIndex + normalizedAlias.Length
                Loop
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' Accepts any of the stock-quantity field spellings, matched trimmed and case-insensitively.
    ''' The operator and value are not checked.
    ''' </summary>
    Public Shared Function HasNumericStockFilter(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each planFilter In plan.Filters
            If planFilter Is Nothing Then Continue For
            Select Case (If(planFilter.Field, "")).Trim().ToLowerInvariant()
                Case "item_melsavel", "stock_qty", "stock_balance", "item_balance"
                    Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' Cost is needed for value, profitability and invoice-profit measures. It is also needed when
    ''' item_cost is among the requested fields. Failing those, the text decides through
    ''' VelratoCanonicalTerms.IsExplicitCostRequest.
    ''' </summary>
    Public Shared Function WantsCost(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If String.Equals(If(plan.Measure, ""), "inventory_value", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(If(plan.Measure, ""), "inventory_value_report", StringComparison.OrdinalIgnoreCase) Then Return True
        If String.Equals(If(plan.Measure, ""), "item_profitability", StringComparison.OrdinalIgnoreCase) Then Return True
        If String.Equals(If(plan.Measure, ""), "sales_invoice_profit_report", StringComparison.OrdinalIgnoreCase) Then Return True
        If plan.RequestedFields IsNot Nothing Then
            For Each field In plan.RequestedFields
                If String.Equals(NormalizeItemFieldName(field), "item_cost", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
        End If
        Return VelratoCanonicalTerms.IsExplicitCostRequest(plan.UserText)
    End Function

    ''' <summary>
    ''' A balance filter counts as debtor intent only with "&gt;" or "&gt;=" against the exact
    ''' string "0". A value such as "0.00" is not recognised and falls back to the text check.
    ''' </summary>
    Public Shared Function IsDebtorIntent(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If plan.Filters IsNot Nothing Then
            For Each planFilter In plan.Filters
                If planFilter Is Nothing Then Continue For
                If String.Equals(If(planFilter.Field, ""), "account_balance", StringComparison.OrdinalIgnoreCase) AndAlso
                   (If(planFilter.Operator, "") = ">" OrElse If(planFilter.Operator, "") = ">=") AndAlso
                   String.Equals((If(planFilter.Value, "")).Trim(), "0", StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        End If
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, DebtorTerms)
    End Function

    Public Shared Function IsAccountRankingIntent(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, AccountRankingTerms)
    End Function

    ''' <summary>
    ''' Total intent is tested first and disqualifies a count, so "عدد" together with "اجمالي" is
    ''' treated as a total.
    ''' </summary>
    Public Shared Function IsAccountCountAggregateIntent(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If IsAccountTotalAggregateIntent(plan) Then Return False
        Dim action = (If(plan.Action, "")).Trim().ToLowerInvariant()
        If (If(plan.Measure, "")).Trim().ToLowerInvariant() = "debtor_customers_count" OrElse action = "count" Then Return True
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, AccountCountTerms)
    End Function

    Public Shared Function IsAccountTotalAggregateIntent(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If (If(plan.Measure, "")).Trim().ToLowerInvariant() = "debtor_customers_total_balance" Then Return True
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, AccountTotalTerms)
    End Function

    ''' <summary>
    ''' Only the four debtor measures qualify. Debtor wording in the text alone does not make this
    ''' True.
    ''' </summary>
    Public Shared Function IsCustomerDebtorReport(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim measure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        If measure = "debtor_customers" OrElse measure = "debtor_customers_count" OrElse measure = "debtor_customers_total_balance" OrElse measure = "top_debtors" Then Return True
        Return False
    End Function

    Public Shared Function IsExplicitDebitProjectionIntent(ByVal userText As String) As Boolean
        Return VelratoCanonicalTerms.ContainsAny(userText, {"مدين عليه", "المدين عليه", "مدين فقط", "عمود مدين", "debit"})
    End Function

    ''' <summary>
    ''' This mirrors IsDebtorIntent: a filter of "&lt;" or "&lt;=" against the exact string "0" on
    ''' account_balance, or creditor wording in the text.
    ''' </summary>
    Public Shared Function IsCreditorIntent(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        If plan.Filters IsNot Nothing Then
            For Each planFilter In plan.Filters
                If planFilter Is Nothing Then Continue For
                If String.Equals(If(planFilter.Field, ""), "account_balance", StringComparison.OrdinalIgnoreCase) AndAlso
                   (If(planFilter.Operator, "") = "<" OrElse If(planFilter.Operator, "") = "<=") AndAlso
                   String.Equals((If(planFilter.Value, "")).Trim(), "0", StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        End If
        Return VelratoCanonicalTerms.ContainsAny(plan.UserText, CreditorTerms)
    End Function

    ''' <summary>
    ''' The value is normalized to Western digits, then it must have no spaces and no Arabic-block
    ''' letters. It must also be 3 to 40 characters drawn from letters, digits and "._/-". For
    ''' example, "ABC-123" passes, while "12" fails on length.
    ''' </summary>
    Public Shared Function IsLikelyBarcodeValue(ByVal value As String) As Boolean
        Dim candidate = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(value, "")).Trim()
        If String.IsNullOrWhiteSpace(candidate) Then
            Return False
        End If
        If candidate.Contains(" ") Then
            Return False
        End If
        If Regex.IsMatch(candidate, "[\u0600-\u06FF]") Then
            Return False
        End If
        Return Regex.IsMatch(candidate, "^[0-9A-Za-z._/-]{3,40}$")
    End Function

    ''' <summary>
    ''' Builds a predicate that keeps rows whose flag is null or anything other than 1. With alias
    ''' "t" it gives "ISNULL(t.Del, 0) &lt;&gt; 1". The column name is inserted as given.
    ''' </summary>
    Public Shared Function SoftDeletePredicate(ByVal aliasName As String, Optional ByVal columnName As String = "Del") As String
        Dim prefix As String = ""
        If Not String.IsNullOrWhiteSpace(aliasName) Then
            prefix = aliasName.Trim() & "."
        End If
        Return "ISNULL(" & prefix & columnName & ", 0) <> 1"
    End Function

    ''' <summary>
    ''' Uses the same shape as SoftDeletePredicate on the waiting flag column, for example
    ''' "ISNULL(d.DocumentWait, 0) &lt;&gt; 1" with alias "d".
    ''' </summary>
    Public Shared Function WaitingPredicate(ByVal aliasName As String, Optional ByVal columnName As String = "DocumentWait") As String
        Dim prefix As String = ""
        If Not String.IsNullOrWhiteSpace(aliasName) Then
            prefix = aliasName.Trim() & "."
        End If
        Return "ISNULL(" & prefix & columnName & ", 0) <> 1"
    End Function

    Public Shared Function GetDocumentTypeForDomain(ByVal domain As String) As Integer?
        Select Case (If(domain, "")).Trim().ToLowerInvariant()
            Case "sales"
                Return 1
            Case "purchases"
                Return 2
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Only single-entity measures add a required entity. Item measures add "item" only when
    ''' RequiresSingleItem holds, which keeps generic movement out. Statements always require an
    ''' account.
    ''' </summary>
    Public Shared Function GetRequiredEntityTypes(ByVal plan As SilaQueryPlan) As List(Of String)
        Dim result As New List(Of String)()
        If plan Is Nothing Then Return result

        Select Case (If(plan.Measure, "")).Trim().ToLowerInvariant()
            Case "item_balance", "item_price", "item_details", "item_movement"
                If RequiresSingleItem(plan) Then result.Add("item")
            Case "account_balance"
                If RequiresSingleAccount(plan) Then result.Add("account")
            Case "account_statement", "account_statement_with_items"
                result.Add("account")
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Aggregate, count and balance actions return one row, ranking returns ten, and everything
    ''' else returns DefaultTopLimit.
    ''' </summary>
    Public Shared Function GetDefaultLimit(ByVal plan As SilaQueryPlan) As Integer
        If plan Is Nothing Then Return DefaultTopLimit
        Select Case (If(plan.Action, "")).Trim().ToLowerInvariant()
            Case "aggregate", "count", "balance"
                Return 1
            Case "ranking"
                Return 10
            Case Else
                Return DefaultTopLimit
        End Select
    End Function

    ''' <summary>
    ''' Returns one of the six known shapes, trimmed and lower-cased, or "" for anything else. An
    ''' unrecognised stored shape therefore behaves like an absent one.
    ''' </summary>
    Private Shared Function NormalizeQueryShape(ByVal value As String) As String
        Dim normalized = (If(value, "")).Trim().ToLowerInvariant()
        If normalized = "single_lookup" OrElse normalized = "list_report" OrElse normalized = "aggregate" OrElse normalized = "statement" OrElse normalized = "movement_report" OrElse normalized = "ranking" Then
            Return value.Trim().ToLowerInvariant()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns an Arabic message naming the missing entity type. Unknown types get a general
    ''' "request data incomplete" message.
    ''' </summary>
    Public Shared Function BuildMissingEntityMessage(ByVal entityType As String) As String
        Select Case (If(entityType, "")).Trim().ToLowerInvariant()
            Case "item"
                Return "لم يتم تحديد الصنف المطلوب."
            Case "account", "tree"
                Return "لم يتم تحديد الحساب المطلوب."
            Case "customer"
                Return "لم يتم تحديد العميل المطلوب."
            Case "cost_center", "tree_cost"
                Return "لم يتم تحديد مركز التكلفة."
        End Select
        Return "لم تكتمل البيانات المطلوبة للطلب."
    End Function

    ''' <summary>
    ''' This is True when any filter targets a numeric item field, including the alternative
    ''' stock-field spellings. DetermineItemQueryShape uses it to decide whether a filter turns a
    ''' request into a list.
    ''' </summary>
    Private Shared Function HasAnyNumericItemFilter(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each planFilter In plan.Filters
            If planFilter Is Nothing Then Continue For
            Dim field = (If(planFilter.Field, "")).Trim().ToLowerInvariant()
            Select Case field
                Case "item_balance", "item_melsavel", "stock_qty", "stock_balance", "item_price", "item_cost", "item_id", "item_reorder_level"
                    Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' Fields are first emitted in ItemFieldOrder, then any other normalized fields in input order.
    ''' A field that NormalizeItemFieldName cannot resolve is dropped, and each canonical field
    ''' appears once.
    ''' </summary>
    Private Shared Function OrderItemFields(ByVal fields As IEnumerable(Of String)) As List(Of String)
        Dim result As New List(Of String)()
        If fields Is Nothing Then Return result

        For Each canonicalField In ItemFieldOrder
            For Each field In fields
                If String.Equals(NormalizeItemFieldName(field), canonicalField, StringComparison.OrdinalIgnoreCase) AndAlso Not result.Contains(canonicalField) Then
                    result.Add(canonicalField)
                End If
            Next
        Next

        For Each field In fields
            Dim normalizedField = NormalizeItemFieldName(field)
            If normalizedField <> "" AndAlso Not result.Contains(normalizedField) Then
                result.Add(normalizedField)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Reads a comparison at the start of tail. The "بين x و y" form sets the between operator and
    ''' both bounds. Otherwise the first operator term the text starts with is used, followed by a
    ''' number, or by "صفر" or "zero" for 0. Longer phrases are listed before their prefixes, so
    ''' "اكبر من او يساوي 5" gives "&gt;=" rather than "&gt;". The value is written with the
    ''' invariant culture.
    ''' </summary>
    Private Shared Function TryParseArabicComparisonTail(ByVal tail As String, ByRef operatorValue As String, ByRef value As String, ByRef valueTo As String) As Boolean
        operatorValue = ""
        value = ""
        valueTo = ""
        Dim normalized = VelratoCanonicalTerms.NormalizeArabic(tail).ToLowerInvariant()
        If normalized = "" Then Return False

        If normalized.StartsWith("بين ", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(normalized, "بين", StringComparison.OrdinalIgnoreCase) Then
            Dim betweenMatch = Regex.Match(normalized, "بين\s+(-?\d+(?:\.\d+)?)\s+(?:و|الى|إلى|-)\s+(-?\d+(?:\.\d+)?)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If betweenMatch.Success Then
                operatorValue = "between"
                value = betweenMatch.Groups(1).Value
                valueTo = betweenMatch.Groups(2).Value
                Return True
            End If
        End If

        Dim operatorTerms As New List(Of KeyValuePair(Of String, String))() From {
            New KeyValuePair(Of String, String)("أكبر من أو يساوي", ">="),
            New KeyValuePair(Of String, String)("اكبر من او يساوي", ">="),
            New KeyValuePair(Of String, String)("على الأقل", ">="),
            New KeyValuePair(Of String, String)("علي الاقل", ">="),
            New KeyValuePair(Of String, String)("أقل من أو يساوي", "<="),
            New KeyValuePair(Of String, String)("اقل من او يساوي", "<="),
            New KeyValuePair(Of String, String)("على الأكثر", "<="),
            New KeyValuePair(Of String, String)("علي الاكثر", "<="),
            New KeyValuePair(Of String, String)("لا يساوي", "<>"),
            New KeyValuePair(Of String, String)("أكبر من", ">"),
            New KeyValuePair(Of String, String)("اكبر من", ">"),
            New KeyValuePair(Of String, String)("فوق", ">"),
            New KeyValuePair(Of String, String)("أقل من", "<"),
            New KeyValuePair(Of String, String)("اقل من", "<"),
            New KeyValuePair(Of String, String)("تحت", "<"),
            New KeyValuePair(Of String, String)("يساوي", "="),
            New KeyValuePair(Of String, String)(">=", ">="),
            New KeyValuePair(Of String, String)("<=", "<="),
            New KeyValuePair(Of String, String)("<>", "<>"),
            New KeyValuePair(Of String, String)(">", ">"),
            New KeyValuePair(Of String, String)("<", "<"),
            New KeyValuePair(Of String, String)("=", "=")
        }
        For Each operatorTerm In operatorTerms
            Dim operatorText = operatorTerm.Key
            If normalized.StartsWith(operatorText, StringComparison.OrdinalIgnoreCase) Then
                Dim remainder = normalized.Substring(operatorText.Length).Trim()
                Dim numericValue As Decimal = 0
                If Not VelratoCanonicalTerms.TryExtractLeadingNumber(remainder, numericValue) Then
                    If remainder.StartsWith("صفر", StringComparison.OrdinalIgnoreCase) OrElse remainder.StartsWith("zero", StringComparison.OrdinalIgnoreCase) Then
                        numericValue = 0
                    Else
                        ' An operator phrase with no number after it is skipped rather than
                        ' failing. This lets a later, shorter operator term still match.
                        Continue For
                    End If
                End If
                operatorValue = operatorTerm.Value
                value = numericValue.ToString(CultureInfo.InvariantCulture)
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Treats a missing reference as no candidate. Otherwise the reference's own HasUserValue
    ''' decides.
    ''' </summary>
    Private Shared Function HasEntityCandidate(ByVal entityRef As VelratoEntityRef) As Boolean
        Return entityRef IsNot Nothing AndAlso entityRef.HasUserValue()
    End Function

    ''' <summary>
    ''' This compares the filter field name exactly, after trimming and ignoring case. Unlike the
    ''' numeric-filter checks, it does not treat alternative spellings as the same field.
    ''' </summary>
    Private Shared Function HasItemFieldFilter(ByVal plan As SilaQueryPlan, ByVal fieldName As String) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            If String.Equals((If(item.Field, "")).Trim(), fieldName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Shared Function HasAnyNumericAccountFilter(ByVal plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each planFilter In plan.Filters
            If planFilter Is Nothing Then Continue For
            Select Case (If(planFilter.Field, "")).Trim().ToLowerInvariant()
                Case "account_balance", "debit", "credit", "account_id"
                    Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' This works like OrderItemFields, except that fields missing from AccountFieldOrder but
    ''' accepted by NormalizeAccountFieldName are kept. Contact columns such as customer_phone are
    ''' one example, and they are appended in input order.
    ''' </summary>
    Private Shared Function OrderAccountFields(ByVal fields As IEnumerable(Of String)) As List(Of String)
        Dim result As New List(Of String)()
        If fields Is Nothing Then Return result
        For Each canonicalField In AccountFieldOrder
            For Each field In fields
                If String.Equals(NormalizeAccountFieldName(field), canonicalField, StringComparison.OrdinalIgnoreCase) AndAlso Not result.Contains(canonicalField) Then result.Add(canonicalField)
            Next
        Next
        For Each field In fields
            Dim normalizedField = NormalizeAccountFieldName(field)
            If normalizedField <> "" AndAlso Not result.Contains(normalizedField) Then result.Add(normalizedField)
        Next
        Return result
    End Function

    Private Shared Function HasAccountFieldFilter(ByVal plan As SilaQueryPlan, ByVal fieldName As String) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            If String.Equals((If(item.Field, "")).Trim(), fieldName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds a string from whitespace-separated hexadecimal code points, so "0041 0042" gives
    ''' "AB". Parts that do not parse as hexadecimal are skipped. Each parsed value goes through
    ''' Char.ConvertFromUtf32, which accepts only valid Unicode scalar values.
    ''' </summary>
    Private Shared Function U(ByVal hexText As String) As String
        Dim raw = (If(hexText, "")).Trim()
        If raw = "" Then Return ""

        Dim parts = raw.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim sb As New StringBuilder()
        For Each part In parts
            Dim codePoint As Integer = 0
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codePoint) Then
                sb.Append(Char.ConvertFromUtf32(codePoint))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Decodes trimmed base64 text as UTF-8. Null or blank input, and any exception during
    ''' decoding, return "".
    ''' </summary>
    Private Shared Function A(ByVal base64Text As String) As String
        If String.IsNullOrWhiteSpace(base64Text) Then Return ""
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(base64Text.Trim()))
        Catch
            Return ""
        End Try
    End Function

End Class
