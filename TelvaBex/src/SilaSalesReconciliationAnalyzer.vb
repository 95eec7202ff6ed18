' Answers chat requests to reconcile invoice totals with the postings on a ledger account, in one
' of two modes: invoice value against one chosen account, or invoice item cost against an
' inventory account and all its sub-accounts. TryProcessMessage detects the request with phrase
' and regex tests, builds a SalesReconciliationDraft from the text and date range, and hands it to
' BuildResultForDraft. When the account name is ambiguous, the draft is stored as JSON in a
' pending session, and ProcessPendingRevenueAccountPick resumes it once the user picks an account.
' The result path runs read-only summary and audit queries, builds a short text message, and tries
' to attach a PDF report, falling back to text alone.
Imports System.Globalization
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

''' <summary>
''' Every member is Shared and the constructor is private, so the class is used only through its
''' Shared entry points and never instantiated.
''' </summary>
Public NotInheritable Class SilaSalesReconciliationAnalyzer
    ''' <summary>
    ''' BuildRevenueAccountPicker stores this tag in SilaPendingPlanSession.PendingEntityType, and
    ''' IsPendingType compares against it case-insensitively to recognise sessions this class owns.
    ''' </summary>
    Private Const PendingRevenueAccountEntityType As String = "sales_reconciliation_revenue_account"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False only when the text is empty or the intent test fails. Every other path returns
    ''' True with result set, including refusals and failures, so a True return does not mean a
    ''' successful report.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim cleanText As String = If(userText, "").Trim()
        ' Nothing and whitespace-only input are rejected before any normalising or logging
        ' happens.
        If cleanText = "" Then Return False

        ' The intent tests run on the normalized text, while account extraction and the date range
        ' use cleanText, so the regexes in ExtractRevenueAccountText see the user's own spelling.
        Dim normalized As String = SilaAccountingInsightService.Normalize(cleanText)
        If Not LooksLikeSalesReconciliationRequest(normalized) Then Return False

        ' The secrecy check comes after the intent test, so it only refuses messages this class
        ' would otherwise answer; a non-Nothing refusal becomes the handled result.
        Dim secrecyRefusal As SilaProcessResult = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If secrecyRefusal IsNot Nothing Then
            result = secrecyRefusal
            Return True
        End If

        ' An inventory-cost request may name no invoice kind. The kind then defaults to sales,
        ' which sets the document type, the label and the movement direction for the draft.
        Dim invoiceKind As String = DetectInvoiceDocumentKind(normalized)
        If invoiceKind = "" Then invoiceKind = "sales"
        ' Inventory mode changes three things later: which account text is extracted, which
        ' direction function is used, and MatchMode, which BuildResultForDraft uses to choose the
        ' inventory query set.
        Dim inventoryCostMode As Boolean = LooksLikeInventoryCostReconciliationRequest(normalized)
        SilaAiRuntimeLogger.WriteRuntimeEvent(
            "SALES_RECON_INTENT_DETECTED",
            "تم اكتشاف طلب مطابقة الفواتير مع الحساب.",
            New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"invoice_kind", invoiceKind},
                {"inventory_cost_mode", inventoryCostMode},
                {"user_text", cleanText}
            })

        ' ResolveDateRange may return Nothing or a range with a missing bound. The draft then
        ' keeps empty FromDate/ToDate strings, and the audit queries skip their
        ' qaid-date-outside-period test.
        Dim range As VelratoPlanDateRange = SilaAccountingInsightService.ResolveDateRange(cleanText, logContext)
        ' The draft is the only state carried from this call to a later account pick, so every
        ' field set here must survive a JSON round trip.
        Dim draft As New SalesReconciliationDraft With {
            .UserText = cleanText,
            .RevenueAccountText = ExtractRevenueAccountText(cleanText, invoiceKind, inventoryCostMode),
            .InvoiceDocumentKind = invoiceKind,
            .InvoiceDocumentType = GetInvoiceDocumentType(invoiceKind),
            .InvoiceKindLabel = GetInvoiceKindLabel(invoiceKind),
            .AccountMovementDirection = If(inventoryCostMode, GetInventoryAccountMovementDirection(invoiceKind), GetAccountMovementDirection(invoiceKind)),
            .MatchMode = If(inventoryCostMode, "inventory_cost", "invoice_account"),
            .FromDate = If(range Is Nothing, "", If(range.From, "")),
            .ToDate = If(range Is Nothing, "", If(range.To, ""))
        }

        ' A resolved sheet narrows every invoice query to that sheet. A sheet mention that cannot
        ' be pinned down stops the request with a failure instead of analysing all sheets.
        Dim optionalSheetError As String = ""
        If Not TryResolveOptionalSalesSheet(cleanText, normalized, draft, optionalSheetError, logContext) Then
            result = SilaProcessResult.CreateFailure(optionalSheetError, "")
            Return True
        End If
        ' Passing Nothing as the picked id makes BuildResultForDraft resolve the account from
        ' draft.RevenueAccountText.
        result = BuildResultForDraft(chatId, draft, Nothing, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Nothing is treated as empty, so a session without a type never matches.
    ''' </summary>
    Public Shared Function IsPendingType(pendingEntityType As String) As Boolean
        Return String.Equals(If(pendingEntityType, ""), PendingRevenueAccountEntityType, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Second half of the two-step flow. BuildRevenueAccountPicker saved the draft as JSON in
    ''' pending.PendingPlanJson; this call restores it and continues with the account id the user
    ''' chose.
    ''' </summary>
    Public Shared Function ProcessPendingRevenueAccountPick(chatId As Long, pending As SilaPendingPlanSession, entityId As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        ' The refusal is checked before the session is touched, so a refused pick leaves the
        ' pending plan in place.
        Dim secrecyRefusal As SilaProcessResult = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If secrecyRefusal IsNot Nothing Then Return secrecyRefusal
        ' A missing session, or one tagged for another route, gets the expired-choice failure;
        ' that session is not removed here.
        If pending Is Nothing OrElse Not IsPendingType(pending.PendingEntityType) Then
            Return SilaProcessResult.CreateFailure("انتهت صلاحية اختيار الحساب. أرسل طلب المطابقة مرة أخرى.", "")
        End If

        Dim draft As SalesReconciliationDraft = Nothing
        Try
            ' Malformed JSON is caught and handled like a missing draft, so a corrupt session ends
            ' with a message rather than an exception.
            draft = JsonConvert.DeserializeObject(Of SalesReconciliationDraft)(If(pending.PendingPlanJson, ""))
        Catch ex As Exception
            draft = Nothing
        End Try
        If draft Is Nothing Then
            ' The unreadable session is removed so the same broken choice cannot be picked again.
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع طلب المطابقة المعلق. أرسل السؤال مرة أخرى.", "")
        End If

        SilaAiRuntimeLogger.WriteRuntimeEvent(
            "SALES_RECON_ACCOUNT_SELECTED",
            "تم اختيار حساب المبيعات لاستكمال المطابقة.",
            New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"session_id", pending.SessionId},
                {"account_id", entityId},
                {"route", "invoice_account_reconciliation"}
            })
        ' The session is removed before the report is built, so a failing lookup or query still
        ' consumes it and the user must resend the request. An entityId of zero or less makes
        ' BuildResultForDraft fall back to text resolution, which may open a fresh picker.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        Return BuildResultForDraft(chatId, draft, entityId, logContext)
    End Function

    ''' <summary>
    ''' Combines several weak signals into a yes/no decision, and any inventory-cost request is
    ''' accepted first. Otherwise the rules accept an invoice kind with an account word and some
    ''' compare, qaid or contrast signal; an invoice kind with an explicit contrast phrase; and a
    ''' few fixed phrasings about invoices without qaids or qaids without invoices.
    ''' </summary>
    Public Shared Function LooksLikeSalesReconciliationRequest(normalized As String) As Boolean
        Dim text As String = If(normalized, "")
        If text = "" Then Return False
        If LooksLikeInventoryCostReconciliationRequest(text) Then Return True

        Dim hasInvoiceKind As Boolean = DetectInvoiceDocumentKind(text) <> ""
        ' The entry 'حساب ' with a trailing space matches that word followed by any other word, so
        ' almost any mention of an account sets this flag.
        Dim hasAccount As Boolean = VelratoCanonicalTerms.ContainsAny(text, {"حساب ", "حساب مبيعات", "حساب المبيعات", "حساب مشتريات", "حساب مردودات", "مبيعات البضاعة", "مشتريات لغرض البيع", "حساب الايراد", "حساب الإيراد"})
        Dim hasCompareIntent As Boolean = VelratoCanonicalTerms.ContainsAny(text, {"قارن", "مقارنة", "مطابقة", "طابق", "يطابق", "حلل", "تحليل", "اربط", "الربط", "ربط", "فرق", "فروقات", "يوجد فرق", "لا تساوي", "لا يساوي", "لا تطابق", "راجع", "قيودها", "قيدها", "ليس لها قيد", "لا يوجد لها قيد", "بدون فاتورة", "بدون فواتير", "من ناحية القيود"})
        Dim hasQaidScope As Boolean = VelratoCanonicalTerms.ContainsAny(text, {"قيود", "قيد", "من ناحية القيود", "كقيود", "القيد المالي", "القيود المالية"})
        ' Both contrast patterns allow up to 40 arbitrary characters on each side of the
        ' connective word. Together they match either order: invoices, connective, then account;
        ' or account, connective, then invoices.
        Dim invoiceContrastPattern As String = "(?:حركة\s+)?(?:تقرير\s+)?فواتير\s+.{0,40}(?:مع|مقابل|مقارنه|مقارنة|مطابقه|مطابقة)\s+.{0,40}(?:حساب|قيود|قيد|مبيعات\s+البضاعة)"
        Dim accountContrastPattern As String = "(?:حساب|مبيعات\s+البضاعة|قيود|قيد)\s+.{0,40}(?:مع|مقابل|مقارنه|مقارنة|مطابقه|مطابقة)\s+.{0,40}(?:فواتير|فاتورة)"
        Dim explicitContrast As Boolean = Regex.IsMatch(text, invoiceContrastPattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) OrElse
            Regex.IsMatch(text, accountContrastPattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        ' Example: a text containing 'فواتير المبيعات', 'حساب المبيعات' and 'مطابقة' sets
        ' hasInvoiceKind, hasAccount and hasCompareIntent, so this first rule accepts it.
        If hasInvoiceKind AndAlso hasAccount AndAlso (hasCompareIntent OrElse hasQaidScope OrElse explicitContrast) Then Return True
        If hasInvoiceKind AndAlso explicitContrast Then Return True
        If hasInvoiceKind AndAlso hasCompareIntent AndAlso hasQaidScope Then Return True
        ' This rule accepts a text with no detected kind when the singular invoice word appears
        ' with an account and a compare word; the draft then defaults to sales.
        If hasAccount AndAlso hasCompareIntent AndAlso text.Contains("فاتورة") Then Return True
        ' These fixed phrasings are accepted even when no invoice kind, account or compare word
        ' was detected.
        If text.Contains("الفواتير التي لا يوجد لها قيد") OrElse text.Contains("الفواتير التي ليس لها قيد") Then Return True
        ' The reverse case, qaids without an invoice, needs 'قيود', an account word and 'بدون
        ' فاتورة' all present.
        If text.Contains("قيود") AndAlso hasAccount AndAlso text.Contains("بدون فاتورة") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' An inventory-cost request needs three signals: some invoice mention, an inventory account
    ''' phrase, and a compare word combined with either a cost word or one of the scope phrases.
    ''' </summary>
    Private Shared Function LooksLikeInventoryCostReconciliationRequest(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If text = "" Then Return False

        ' Unlike DetectInvoiceDocumentKind alone, a bare 'فاتورة' or 'فواتير' is enough here.
        Dim hasInvoiceKind As Boolean = DetectInvoiceDocumentKind(text) <> "" OrElse text.Contains("فاتورة") OrElse text.Contains("فواتير")
        Dim hasInventoryAccount As Boolean = VelratoCanonicalTerms.ContainsAny(text,
            {"حساب المخزون السلعي", "المخزون السلعي", "حساب المخزون", "حسابات المخزون", "مخزون سلعي"})
        Dim hasCostWord As Boolean = VelratoCanonicalTerms.ContainsAny(text,
            {"بالتكلفة", "التكلفة", "اجمالي التكلفة", "إجمالي التكلفة", "القيمة بالتكلفة", "قيمتها الاجمالية بالتكلفة", "قيمة التكلفة", "تكلفة الفاتورة"})
        Dim hasCompareIntent As Boolean = VelratoCanonicalTerms.ContainsAny(text,
            {"قارن", "مطابقة", "طابق", "فرق", "فروقات", "راجع", "حلل", "تحليل", "لا تساوي", "لا يساوي", "لا تطابق"})
        Dim hasQaidScope As Boolean = VelratoCanonicalTerms.ContainsAny(text,
            {"الجرد المستمر", "جرد مستمر", "كقيود", "قيدها", "قيودها", "القيد المالي"})

        If Not hasInvoiceKind OrElse Not hasInventoryAccount Then Return False
        ' Example: an invoice word with 'حساب المخزون' and 'التكلفة' but no compare word returns
        ' False.
        Return (hasCostWord OrElse hasQaidScope) AndAlso hasCompareIntent
    End Function

    ''' <summary>
    ''' The tests run in a fixed order and the first hit wins: returns, then preliminary documents,
    ''' then plain purchases, then plain sales. Returns are tested first because their phrases also
    ''' contain the plain purchases or sales words.
    ''' </summary>
    Private Shared Function DetectInvoiceDocumentKind(normalizedText As String) As String
        Dim t As String = If(normalizedText, "")
        If t = "" Then Return ""

        If VelratoCanonicalTerms.ContainsAny(t, {
            "مردودات المشتريات", "مردودات مشتريات", "مردود مشتريات", "مرتجع مشتريات", "مرتجعات مشتريات"
        }) Then Return "purchase_return"

        If VelratoCanonicalTerms.ContainsAny(t, {
            "مردودات المبيعات", "مردودات مبيعات", "مردود مبيعات", "مرتجع مبيعات", "مرتجعات مبيعات"
        }) Then Return "sales_return"

        If VelratoCanonicalTerms.ContainsAny(t, {
            "مشتريات مبدئية", "مشتريات مبدئيه", "فواتير مشتريات مبدئية", "فاتورة مشتريات مبدئية",
            "طلب شراء", "طلبات الشراء"
        }) Then Return "purchase_preliminary"

        If VelratoCanonicalTerms.ContainsAny(t, {
            "مبيعات مبدئية", "مبيعات مبدئيه", "فواتير مبيعات مبدئية", "فاتورة مبيعات مبدئية",
            "عرض سعر", "عروض الأسعار"
        }) Then Return "sales_preliminary"

        ' The regex accepts 'فواتير' and 'مشتريات' up to 30 characters apart, in either order. It
        ' runs before the sales test, so a text where 'مشتريات' follows 'فواتير' within that span
        ' resolves to purchases even when sales are also named.
        If VelratoCanonicalTerms.ContainsAny(t, {
            "فواتير المشتريات", "فواتير مشتريات",
            "حركة فواتير المشتريات", "حركة فواتير مشتريات",
            "فاتورة مشتريات"
        }) OrElse Regex.IsMatch(t, "فواتير\s+.{0,30}مشتريات|مشتريات\s+.{0,30}فواتير", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            Return "purchases"
        End If

        If VelratoCanonicalTerms.ContainsAny(t, {
            "فواتير المبيعات", "فواتير مبيعات",
            "حركة فواتير المبيعات", "حركة فواتير مبيعات",
            "فواتير البيع", "فاتورة مبيعات"
        }) OrElse Regex.IsMatch(t, "فواتير\s+.{0,30}مبيعات|مبيعات\s+.{0,30}فواتير", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            Return "sales"
        End If

        ' An empty result means no kind was recognised; TryProcessMessage then uses sales.
        Return ""
    End Function

    ''' <summary>
    ''' Takes the first document type that SilaBusinessRules lists for the kind. An empty or Nothing
    ''' list falls back to 1, the same value the query builders use for a non-positive type.
    ''' </summary>
    Private Shared Function GetInvoiceDocumentType(invoiceKind As String) As Integer
        Dim values As List(Of Integer) = SilaBusinessRules.GetInvoiceDocumentTypesForKind(If(invoiceKind, ""))
        If values IsNot Nothing AndAlso values.Count > 0 Then Return values(0)
        Return 1
    End Function

    ''' <summary>
    ''' Unknown or empty kinds get the sales label, matching the draft's default.
    ''' </summary>
    Private Shared Function GetInvoiceKindLabel(invoiceKind As String) As String
        Select Case (If(invoiceKind, "")).Trim().ToLowerInvariant()
            Case "purchases" : Return "فواتير المشتريات"
            Case "sales_return" : Return "مردودات المبيعات"
            Case "purchase_return" : Return "مردودات المشتريات"
            Case "sales_preliminary" : Return "فواتير المبيعات المبدئية"
            Case "purchase_preliminary" : Return "فواتير المشتريات المبدئية"
            Case Else : Return "فواتير المبيعات"
        End Select
    End Function

    ''' <summary>
    ''' Gives the sign BuildAccountMovementExpression applies: -1 yields ma minus da, and 1 yields
    ''' da minus ma. Purchases, sales returns and preliminary purchases take -1; sales, purchase
    ''' returns, preliminary sales and unknown kinds take 1.
    ''' </summary>
    Private Shared Function GetAccountMovementDirection(invoiceKind As String) As Integer
        Select Case (If(invoiceKind, "")).Trim().ToLowerInvariant()
            Case "purchases", "sales_return", "purchase_preliminary"
                Return -1
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' Chosen instead of GetAccountMovementDirection in inventory-cost mode; it maps each kind to
    ''' the same sign.
    ''' </summary>
    Private Shared Function GetInventoryAccountMovementDirection(invoiceKind As String) As Integer
        Select Case (If(invoiceKind, "")).Trim().ToLowerInvariant()
            Case "purchases", "sales_return", "purchase_preliminary"
                Return -1
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' Fallback account name given to SilaTreeResolver when the text names no account; both
    ''' purchase kinds share one name.
    ''' </summary>
    Private Shared Function GetDefaultAccountText(invoiceKind As String) As String
        Select Case (If(invoiceKind, "")).Trim().ToLowerInvariant()
            Case "purchases", "purchase_preliminary" : Return "مشتريات لغرض البيع"
            Case "sales_return" : Return "مردودات مبيعات"
            Case "purchase_return" : Return "مردودات مشتريات"
            Case Else : Return "مبيعات البضاعة"
        End Select
    End Function

    ''' <summary>
    ''' Produces search text for the account, not an id. In inventory mode, fixed inventory phrases
    ''' win, then a regex capture, then the default inventory phrase. Otherwise fixed account
    ''' phrases win, then regex captures, then generic sales or purchases words, then the kind's
    ''' default. Contains tests use the normalized text, while the regexes run on the trimmed
    ''' original.
    ''' </summary>
    Private Shared Function ExtractRevenueAccountText(userText As String, invoiceKind As String, Optional inventoryCostMode As Boolean = False) As String
        Dim text As String = If(userText, "").Trim()
        Dim normalized As String = SilaAccountingInsightService.Normalize(text)
        If inventoryCostMode Then
            ' 'المخزون السلعي' is checked before 'حساب المخزون' because it is the longer, more
            ' specific phrase.
            If normalized.Contains("المخزون السلعي") Then Return "المخزون السلعي"
            If normalized.Contains("حساب المخزون") Then Return "المخزون"

            ' Each pattern captures lazily after 'حساب', stopping at the first terminator: an
            ' inventory or qaid phrase, 'شهر', 'من' followed by a digit, 'حتى', a question mark,
            ' or the end. Date wording therefore stays out of the captured name.
            Dim inventoryPatterns As String() = {
                "مع\s+حساب\s+(.+?)(?:\s+ف?الجرد|\s+في\s+الجرد|\s+كقيود|\s+شهر|\s+من\s+\d|\s+حتى|\?|$)",
                "حساب\s+(.+?)(?:\s+في\s+الجرد|\s+فالجرد|\s+كقيود|\s+شهر|\s+من\s+\d|\s+حتى|\?|$)"
            }
            For Each pattern In inventoryPatterns
                Dim match = Regex.Match(text, pattern, RegexOptions.IgnoreCase)
                If match.Success AndAlso match.Groups.Count > 1 Then
                    Dim candidate = CleanRevenueAccountCandidate(match.Groups(1).Value)
                    If candidate <> "" Then Return candidate
                End If
            Next
            ' Reached when no inventory pattern yields a non-empty cleaned candidate.
            Return "المخزون السلعي"
        End If
        If normalized.Contains("مبيعات البضاعة") Then Return "مبيعات البضاعة"
        If normalized.Contains("مشتريات لغرض البيع") Then Return "مشتريات لغرض البيع"

        ' Example: 'قارن فواتير المبيعات مع حساب الايرادات شهر 3' fails both fixed Contains
        ' checks. The first pattern then captures 'الايرادات', because the lazy group stops at '
        ' شهر'.
        Dim patterns As String() = {
            "مع\s+حساب\s+(.+?)(?:\s+دفتر|\s+شهر|\s+من\s+\d|\s+حتى|\?|$)",
            "حساب\s+(.+?)(?:\s+و\s*حركة\s+فواتير|\s+مع\s+فواتير|\s+دفتر|\s+شهر|\s+من\s+\d|\s+حتى|\?|$)",
            "حركة\s+حساب\s+(.+?)(?:\s+و\s*حركة\s+فواتير|\s+مع\s+فواتير|\s+دفتر|\s+شهر|\s+من\s+\d|\s+حتى|\?|$)"
        }
        ' Patterns are tried in order, and the first capture that is non-empty after cleaning is
        ' returned; an empty cleaned capture moves on to the next pattern.
        For Each pattern In patterns
            Dim match = Regex.Match(text, pattern, RegexOptions.IgnoreCase)
            If match.Success AndAlso match.Groups.Count > 1 Then
                Dim candidate = CleanRevenueAccountCandidate(match.Groups(1).Value)
                If candidate <> "" Then Return candidate
            End If
        Next

        ' Generic account mentions return only the bare sales or purchases word as the search
        ' text.
        If normalized.Contains("حساب المبيعات") OrElse normalized.Contains("حساب مبيعات") Then Return "المبيعات"
        If normalized.Contains("حساب المشتريات") OrElse normalized.Contains("حساب مشتريات") Then Return "المشتريات"
        Return GetDefaultAccountText(invoiceKind)
    End Function

    ''' <summary>
    ''' Normalises a regex capture: collapses whitespace, then drops a leading report word, a
    ''' trailing 'وحركة', and a trailing invoices word followed by a kind word. Example: 'حركة
    ''' المبيعات وحركة' becomes 'المبيعات'. An empty return tells the caller to try the next
    ''' pattern.
    ''' </summary>
    Private Shared Function CleanRevenueAccountCandidate(value As String) As String
        Dim text As String = If(value, "").Trim()
        text = Regex.Replace(text, "\s+", " ").Trim()
        text = Regex.Replace(text, "^(حركة|تحليل|تقرير)\s+", "", RegexOptions.IgnoreCase).Trim()
        text = Regex.Replace(text, "\s+(وحركة|و حركة)$", "", RegexOptions.IgnoreCase).Trim()
        text = Regex.Replace(text, "\s+(فواتير|الفواتير)\s+(المبيعات|مبيعات|المشتريات|مشتريات|مردودات|مردود)\s*$", "", RegexOptions.IgnoreCase).Trim()
        Return text
    End Function

    ''' <summary>
    ''' Returns True when no sheet narrowing is needed, or when a sheet was resolved and SheetId and
    ''' SheetName were filled in on the draft. Returns False with errorMessage set when the text
    ''' mentions a sheet that cannot be pinned down.
    ''' </summary>
    Private Shared Function TryResolveOptionalSalesSheet(userText As String, normalized As String, draft As SalesReconciliationDraft, ByRef errorMessage As String, logContext As SilaAiLogContext) As Boolean
        errorMessage = ""
        If draft Is Nothing Then Return True
        ' Only text containing 'دفتر' triggers sheet resolution. Otherwise SheetId stays 0 and
        ' every permitted sheet of the document type is analysed.
        If Not (If(normalized, "")).Contains("دفتر") Then Return True

        Dim sheetResult As SilaEntityResolutionResult = VelratoSheetResolver.ResolveInvoiceDocumentKind(draft.InvoiceDocumentKind, userText, logContext)
        If sheetResult IsNot Nothing AndAlso sheetResult.IsResolved Then
            ' GetValueOrDefault gives SheetId 0 for a resolved entity without an id, and the query
            ' builders treat 0 as no sheet filter.
            draft.SheetId = sheetResult.ResolvedEntity.Id.GetValueOrDefault()
            draft.SheetName = If(sheetResult.ResolvedEntity.Name, "")
            Return True
        End If

        ' Suggestions are listed as 'id - label' lines so the user can retype a more exact sheet
        ' name.
        If sheetResult IsNot Nothing AndAlso sheetResult.Suggestions IsNot Nothing AndAlso sheetResult.Suggestions.Count > 0 Then
            Dim sb As New StringBuilder()
            sb.AppendLine("دفتر " & draft.InvoiceKindLabel & " غير واضح.")
            sb.AppendLine("اكتب اسم الدفتر بشكل أدق، أو أعد الطلب بدون دفتر لتحليل كل الدفاتر المسموحة من نفس النوع.")
            sb.AppendLine()
            sb.AppendLine("اقتراحات الدفاتر:")
            For Each item As VelratoSuggestionOption In sheetResult.Suggestions
                If item IsNot Nothing Then
                    sb.AppendLine("- " & item.EntityId.ToString(CultureInfo.InvariantCulture) & " - " & item.Label)
                End If
            Next
            errorMessage = sb.ToString().Trim()
            Return False
        End If

        ' When the sheet is neither resolved nor suggested, the request fails rather than running
        ' unfiltered.
        errorMessage = "لم أجد دفتر " & draft.InvoiceKindLabel & " مطابقاً. أعد الطلب باسم دفتر أو بدون تحديد دفتر."
        Return False
    End Function

    ''' <summary>
    ''' Central step for both entry points. It obtains the account, either by id from a pick or by
    ''' resolving the draft text, then branches to the inventory-cost path by MatchMode. Otherwise
    ''' it runs the four invoice-account queries and returns a text result, with or without a PDF.
    ''' </summary>
    Private Shared Function BuildResultForDraft(chatId As Long, draft As SalesReconciliationDraft, pickedRevenueAccountId As Integer?, logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز طلب مطابقة الفواتير مع الحساب.", "")

        Dim revenueAccount As VelratoEntityRef = Nothing
        ' A picked id that is Nothing, zero or negative falls back to resolving the account by
        ' text.
        If pickedRevenueAccountId.HasValue AndAlso pickedRevenueAccountId.Value > 0 Then
            revenueAccount = SilaTreeResolver.LookupById(pickedRevenueAccountId.Value, "account", logContext)
        Else
            Dim accountResolution As SilaEntityResolutionResult = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = draft.RevenueAccountText}, "account", logContext)
            If accountResolution IsNot Nothing AndAlso accountResolution.IsResolved Then
                revenueAccount = accountResolution.ResolvedEntity
            ElseIf accountResolution IsNot Nothing AndAlso accountResolution.Suggestions IsNot Nothing AndAlso accountResolution.Suggestions.Count > 0 Then
                ' Several candidates and no single match: the draft is parked in a pending session
                ' and the user is asked to choose.
                Return BuildRevenueAccountPicker(chatId, draft, accountResolution.Suggestions, logContext)
            Else
                Return SilaProcessResult.CreateFailure("لم أجد الحساب المطلوب للمطابقة: «" & draft.RevenueAccountText & "». اكتب اسم الحساب الصحيح أو حدده بوضوح.", "")
            End If
        End If

        ' Guards both branches, including LookupById returning Nothing or an entity without a
        ' positive id.
        If revenueAccount Is Nothing OrElse Not revenueAccount.Id.HasValue OrElse revenueAccount.Id.Value <= 0 Then
            Return SilaProcessResult.CreateFailure("تعذر تحديد الحساب المطلوب للمطابقة.", "")
        End If

        ' The comparison is case-insensitive, and a Nothing MatchMode runs the invoice-account
        ' path.
        If String.Equals(If(draft.MatchMode, ""), "inventory_cost", StringComparison.OrdinalIgnoreCase) Then
            Return BuildInventoryCostResultForDraft(chatId, draft, revenueAccount, logContext)
        End If

        ' A fresh range is built from the draft strings because only the draft, not the original
        ' range object, survives the pending-pick round trip.
        Dim range As New VelratoPlanDateRange With {
            .From = draft.FromDate,
            .To = draft.ToDate
        }
        ' Four independent reads follow. They are: active-invoice totals, account movement totals,
        ' per-invoice problems (including deleted and waiting invoices), and account qaids with no
        ' linked invoice of this document type.
        Dim invoiceSummary As DataRow = LoadInvoiceSummary(draft, range, logContext)
        Dim qaidSummary As DataRow = LoadRevenueQaidSummary(draft, range, revenueAccount.Id.Value, logContext)
        Dim issueRows As DataTable = LoadInvoiceAuditRows(draft, range, revenueAccount.Id.Value, logContext)
        Dim orphanQaidRows As DataTable = LoadOrphanRevenueQaidAuditRows(draft, range, revenueAccount.Id.Value, logContext)
        BuildShortResponseMessage(draft, range, revenueAccount, invoiceSummary, qaidSummary, issueRows, orphanQaidRows, False, False, logContext)
        ' recordCount counts only the detail rows reported, that is invoice issues plus orphan
        ' qaids; summary rows are not included.
        Dim recordCount As Integer = 0
        If issueRows IsNot Nothing Then recordCount += issueRows.Rows.Count
        If orphanQaidRows IsNot Nothing Then recordCount += orphanQaidRows.Rows.Count

        Dim exportResult As SilaPdfExportResult = Nothing
        Try
            ' The report is built inside the Try, so an exception while building it is handled the
            ' same way as an export failure.
            exportResult = SilaPdfResultExporter.Export(BuildPdfReport(chatId, draft, range, revenueAccount, invoiceSummary, qaidSummary, issueRows, orphanQaidRows, logContext), logContext)
            ' An attachment needs a non-Nothing export result whose DocumentPath points to an
            ' existing file. Any other outcome falls through to the text-only success below.
            If exportResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(exportResult.DocumentPath) AndAlso File.Exists(exportResult.DocumentPath) Then
                Return SilaProcessResult.CreateSuccess(
                    BuildShortResponseMessage(draft, range, revenueAccount, invoiceSummary, qaidSummary, issueRows, orphanQaidRows, True, False, logContext),
                    "",
                    recordCount,
                    "invoice_account_reconciliation",
                    exportResult.DocumentPath,
                    exportResult.DocumentCaption,
                    exportResult.DocumentFileName,
                    "application/pdf")
            End If
        Catch ex As Exception
            ' Export exceptions are logged with the chat id and the full exception text, then
            ' handled like a missing file.
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "SALES_RECON_PDF_FAILED",
                "تعذر توليد PDF لمطابقة الفواتير مع الحساب.",
                New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"error", ex.ToString()}
                })
        End Try

        ' Text-only success. The message says the PDF could not be made, and the document fields
        ' are empty while the MIME type is still passed.
        Return SilaProcessResult.CreateSuccess(
            BuildShortResponseMessage(draft, range, revenueAccount, invoiceSummary, qaidSummary, issueRows, orphanQaidRows, False, True, logContext),
            "",
            recordCount,
            "invoice_account_reconciliation",
            "",
            "",
            "",
            "application/pdf")
    End Function

    ''' <summary>
    ''' Saves the draft as JSON in a pending session that expires 15 minutes after local Date.Now,
    ''' then builds an inline picker over the resolver's suggestions.
    ''' ProcessPendingRevenueAccountPick later restores the draft once IsPendingType recognises
    ''' PendingEntityType.
    ''' </summary>
    Private Shared Function BuildRevenueAccountPicker(chatId As Long, draft As SalesReconciliationDraft, options As List(Of VelratoSuggestionOption), logContext As SilaAiLogContext) As SilaProcessResult
        Dim pending As New SilaPendingPlanSession With {
            .ChatId = chatId,
            .UserText = draft.UserText,
            .OriginalUserText = draft.UserText,
            .RouteType = "invoice_account_reconciliation",
            .ExpectedEntityType = "account",
            .LastPromptType = "invoice_account_reconciliation_account",
            .SemanticSignature = "invoice_account_reconciliation:" & draft.InvoiceDocumentKind & ":" & draft.RevenueAccountText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = PendingRevenueAccountEntityType,
            .CreatedAt = Date.Now,
            .ExpiresAt = Date.Now.AddMinutes(15),
            .Options = options
        }
        ' The session is saved before the picker is built, and the picker receives
        ' pending.SessionId as it stands after the save.
        SilaAiSessionStore.SavePendingPlan(pending)
        Dim picker As Object = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, "account", options, logContext)
        Dim sb As New StringBuilder()
        sb.AppendLine("الحساب المطلوب للمطابقة غير واضح:")
        sb.AppendLine("«" & draft.RevenueAccountText & "»")
        sb.AppendLine()
        sb.AppendLine("اختر الحساب:")
        Return SilaProcessResult.CreateNeedUserPick(sb.ToString().Trim(), picker, pending)
    End Function

    ''' <summary>
    ''' Totals for active invoices only, since all three status filters are on. LineTotals
    ''' pre-aggregates non-hidden line sums per invoice, so the LEFT JOIN adds at most one row per
    ''' invoice and COUNT(1) and the header sums are not multiplied. Invoices without lines
    ''' contribute 0 to InvoiceLinesTotal.
    ''' </summary>
    Private Shared Function LoadInvoiceSummary(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, logContext As SilaAiLogContext) As DataRow
        Dim parameters As New List(Of SqlParameter)()
        Dim conditions As List(Of String) = BuildInvoiceConditions(draft, range, parameters, True, True, True, "sales_reconciliation_invoice_summary", logContext)
        Dim fatoraBaseMatchExpression As String = BuildFatoraBaseMatchExpression("f", draft)
        ' Line sums are multiplied by each invoice's CurrSarf so that they sit on the same basis
        ' as the FatoraTotal they are reported beside.
        Dim lineBaseTotalExpression As String = BuildLineBaseTotalExpression("l.LinesTotal", "f")

        Dim sql As String =
$"WITH LineTotals AS (
    SELECT h.FatoraID, h.DocumentType, SUM(ISNULL(h.[Sum], 0)) AS LinesTotal
    FROM TblFatoraHaraka h WITH (NOLOCK)
    WHERE ISNULL(h.HideRow, 0) = 0
    GROUP BY h.FatoraID, h.DocumentType
)
SELECT
    CAST(ISNULL(SUM(ISNULL(f.FatoraTotal, 0)), 0) AS decimal(18,3)) AS InvoiceGrossTotal,
    CAST(ISNULL(SUM(ISNULL(f.FatoraAlkhasm, 0)), 0) AS decimal(18,3)) AS InvoiceDiscountTotal,
    CAST(ISNULL(SUM(ISNULL(f.FatoraAlsafy, 0)), 0) AS decimal(18,3)) AS InvoiceNetTotal,
    CAST(ISNULL(SUM({fatoraBaseMatchExpression}), 0) AS decimal(18,3)) AS InvoiceMatchTotal,
    CAST(ISNULL(SUM({lineBaseTotalExpression}), 0) AS decimal(18,3)) AS InvoiceLinesTotal,
    CAST(ISNULL(SUM(ISNULL(f.CurrFatoraAlsafy, 0)), 0) AS decimal(18,3)) AS InvoiceForeignNetTotal,
    COUNT(1) AS InvoiceCount
FROM TblFatora f WITH (NOLOCK)
INNER JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
LEFT JOIN LineTotals l ON l.FatoraID = f.FatoraID AND l.DocumentType = f.DocumentType
WHERE {String.Join(vbCrLf & "  AND ", conditions)}"

        ' An aggregate without GROUP BY yields one row even when nothing matches, and the
        ' ISNULL-wrapped SUMs then give 0. A Nothing return therefore only reflects ExecuteSelect
        ' producing no rows.
        Dim table As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "sales_reconciliation_invoice_summary")
        If table IsNot Nothing AndAlso table.Rows.Count > 0 Then Return table.Rows(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the net movement on the chosen account over non-deleted, non-waiting qaids in the
    ''' period, signed by the draft direction. QaidCount counts the distinct qaids that touch the
    ''' account.
    ''' </summary>
    Private Shared Function LoadRevenueQaidSummary(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, revenueAccountId As Integer, logContext As SilaAiLogContext) As DataRow
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@revenue_account_id", SqlDbType.Int) With {.Value = revenueAccountId}
        }
        Dim conditions As List(Of String) = BuildQaidConditions(range, parameters, "q", "n")
        ' Matches the exact account only, with no sub-accounts, unlike the AccountScope used by
        ' the inventory-cost path.
        conditions.Add("q.TreeID = @revenue_account_id")
        Dim accountMovementExpression As String = BuildAccountMovementExpression("q", draft)

        Dim sql As String =
$"SELECT
    CAST(ISNULL(SUM({accountMovementExpression}), 0) AS decimal(18,3)) AS RevenueAccountTotal,
    COUNT(DISTINCT q.QaidID) AS QaidCount
FROM TblQaid q WITH (NOLOCK)
INNER JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE {String.Join(vbCrLf & "  AND ", conditions)}"

        Dim table As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "sales_reconciliation_qaid_summary")
        If table IsNot Nothing AndAlso table.Rows.Count > 0 Then Return table.Rows(0)
        Return Nothing
    End Function

    Private Shared Function BuildInvoiceConditions(
        draft As SalesReconciliationDraft,
        range As VelratoPlanDateRange,
        parameters As List(Of SqlParameter),
        includeWaitFilter As Boolean,
        includeDeleteFilter As Boolean,
        includeStopHarakaFilter As Boolean,
        source As String,
        logContext As SilaAiLogContext) As List(Of String)
        ' A missing draft or a zero or negative type falls back to 1.
        Dim invoiceDocumentType As Integer = If(draft Is Nothing OrElse draft.InvoiceDocumentType <= 0, 1, draft.InvoiceDocumentType)

        ' Filters on the sheet's DocumentType, reached through the join s.SheetID =
        ' f.DocumentType, so every sheet of that document type is included.
        Dim conditions As New List(Of String) From {
            "s.DocumentType = @invoice_document_type"
        }
        parameters.Add(New SqlParameter("@invoice_document_type", SqlDbType.Int) With {.Value = invoiceDocumentType})

        ' Sheet soft-delete is always applied, while invoice soft-delete depends on the flag.
        If includeDeleteFilter Then
            conditions.Add(SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblFatora", "f", "Del"))
        End If
        conditions.Add(SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblSheet", "s", "Del"))

        ' Status columns are tested only when the schema inspector finds them, so the SQL stays
        ' valid on databases without those columns.
        If includeWaitFilter AndAlso SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatora", "DocumentWait") Then
            conditions.Add("ISNULL(f.DocumentWait, 0) <> 1")
        End If
        If includeStopHarakaFilter AndAlso SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSheet", "StopFatoraHaraka") Then
            conditions.Add("ISNULL(s.StopFatoraHaraka, 0) <> 1")
        End If

        ' The period filters on the invoice date, while the qaid queries filter on the qaid header
        ' date, so an invoice and its qaid can fall into different periods.
        SilaAccountingInsightService.AppendDateCondition(conditions, parameters, "f.DocumentDate", range)
        If draft IsNot Nothing AndAlso draft.SheetId > 0 Then
            conditions.Add("f.DocumentType = @sheet_id")
            parameters.Add(New SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = draft.SheetId})
        End If

        ' Permission and owner predicates come back as SQL text and are added only when non-blank.
        Dim permissionCondition As String = SilaPermissionService.BuildCurrentSheetPermissionCondition("f.DocumentType", logContext, source)
        If Not String.IsNullOrWhiteSpace(permissionCondition) Then conditions.Add(permissionCondition)

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatora", "SaveUser") Then
            ' An empty FatoraType column name is passed when that column does not exist.
            Dim fatoraTypeColumn As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatora", "FatoraType"), "f.FatoraType", "")
            Dim ownerCondition As String = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", fatoraTypeColumn, logContext)
            If Not String.IsNullOrWhiteSpace(ownerCondition) Then conditions.Add(ownerCondition)
        End If

        Return conditions
    End Function

    ''' <summary>
    ''' Returns a signed SQL expression over one qaid line. Example: a line with da 100 and ma 0
    ''' gives 100 with direction 1 and -100 with direction -1. A Nothing or blank alias becomes q,
    ''' and a missing draft means direction 1.
    ''' </summary>
    Private Shared Function BuildAccountMovementExpression(qaidAlias As String, draft As SalesReconciliationDraft) As String
        Dim alias_ As String = If(qaidAlias, "q").Trim()
        If alias_ = "" Then alias_ = "q"
        If (If(draft Is Nothing, 1, draft.AccountMovementDirection)) < 0 Then
            Return "(ISNULL(" & alias_ & ".ma, 0) - ISNULL(" & alias_ & ".da, 0))"
        End If
        Return "(ISNULL(" & alias_ & ".da, 0) - ISNULL(" & alias_ & ".ma, 0))"
    End Function

    ''' <summary>
    ''' Returns FatoraTotal for every draft. BuildPdfReport prints this same name in its metadata,
    ''' so the report states which field was compared.
    ''' </summary>
    Private Shared Function GetFatoraBaseMatchFieldName(draft As SalesReconciliationDraft) As String
        Return "FatoraTotal"
    End Function

    ''' <summary>
    ''' Wraps the field in ISNULL so invoices with a NULL value count as 0.
    ''' </summary>
    Private Shared Function BuildFatoraBaseMatchExpression(fatoraAlias As String, draft As SalesReconciliationDraft) As String
        Dim alias_ As String = If(fatoraAlias, "f").Trim()
        If alias_ = "" Then alias_ = "f"
        Return "ISNULL(" & alias_ & "." & GetFatoraBaseMatchFieldName(draft) & ", 0)"
    End Function

    ''' <summary>
    ''' Multiplies a line-sum expression by the invoice's CurrSarf, treating NULL or 0 as 1.
    ''' Example: lines summing 50 with CurrSarf 4.8 give 240; with CurrSarf 0 they stay 50. A blank
    ''' lineSumExpression yields 0.
    ''' </summary>
    Private Shared Function BuildLineBaseTotalExpression(lineSumExpression As String, fatoraAlias As String) As String
        Dim alias_ As String = If(fatoraAlias, "f").Trim()
        If alias_ = "" Then alias_ = "f"

        Dim lineSum As String = If(String.IsNullOrWhiteSpace(lineSumExpression), "0", lineSumExpression)
        Return "(ISNULL(" & lineSum & ", 0) * ISNULL(NULLIF(" & alias_ & ".CurrSarf, 0), 1))"
    End Function

    ''' <summary>
    ''' Per-invoice audit. Invoices groups each invoice with its lines. QaidRevenue totals every
    ''' qaid's lines regardless of date, plus the part on the chosen account. QaidHeader exposes
    ''' each qaid's status and date without filters. AuditRows classifies each invoice by the first
    ''' matching CASE branch, and only rows with an issue are returned.
    ''' </summary>
    Private Shared Function LoadInvoiceAuditRows(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, revenueAccountId As Integer, logContext As SilaAiLogContext) As DataTable
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@revenue_account_id", SqlDbType.Int) With {.Value = revenueAccountId}
        }
        ' All status filters are off, so deleted and waiting invoices stay in and can be flagged
        ' when their qaid is still live. Document type, sheet soft-delete, period, sheet,
        ' permission and owner filters still apply.
        Dim conditions As List(Of String) = BuildInvoiceConditions(draft, range, parameters, False, False, False, "sales_reconciliation_invoice_audit_by_fatora_id", logContext)
        ' Optional header columns degrade to an empty string when the column does not exist.
        Dim qaidNoteExpr As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "QaidNote"), "qn.QaidNote", "N''")
        Dim qaidDocumentNoExpr As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "DocumentNo"), "CONVERT(NVARCHAR(100), qn.DocumentNo)", "N''")
        ' The outside-period test is active only when both bounds are set. It refers to @from_date
        ' and @to_date, which this method does not add itself, so the date condition must already
        ' have put them in parameters. With an open range the test becomes 1 = 0 and never fires.
        Dim qaidDateOutsideExpr As String = If(range IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(range.From) AndAlso Not String.IsNullOrWhiteSpace(range.To), "CONVERT(date, qh.QaidDate) NOT BETWEEN @from_date AND @to_date", "1 = 0")
        ' QaidRevenue applies this signed expression to lines on the chosen account. Example:
        ' FatoraMatchAmount 1000.000 against RevenueAmount 999.500 gives Difference 0.500. That
        ' exceeds the 0.001 tolerance, so an otherwise clean active invoice is flagged as an
        ' amount mismatch.
        Dim accountMovementExpression As String = BuildAccountMovementExpression("q", draft)
        Dim fatoraBaseMatchExpression As String = BuildFatoraBaseMatchExpression("f", draft)
        ' Here the line sum is an aggregate over the grouped join that skips hidden lines,
        ' converted by CurrSarf. LinesForeignTotal in the SQL keeps the unconverted sum.
        Dim lineBaseTotalExpression As String = BuildLineBaseTotalExpression("SUM(CASE WHEN ISNULL(h.HideRow, 0) = 0 THEN ISNULL(h.[Sum], 0) ELSE 0 END)", "f")
        Dim hasInvoiceWaitColumn As Boolean = SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatora", "DocumentWait")
        Dim invoiceWaitExpr As String = If(hasInvoiceWaitColumn, "ISNULL(f.DocumentWait, 0)", "0")
        ' Carries its own trailing comma, so the GROUP BY list stays valid when the column is
        ' absent and InvoiceWait is the constant 0.
        Dim invoiceWaitGroupBy As String = If(hasInvoiceWaitColumn, "f.DocumentWait,", "")

        ' Issue precedence in AuditRows runs as follows. First come a deleted invoice with a live
        ' qaid and a waiting invoice with a posted qaid. Then, for active invoices: no qaid id,
        ' dangling qaid id, deleted qaid, waiting qaid, unbalanced qaid, account absent from the
        ' qaid, amount mismatch, lines versus FatoraTotal, and qaid date outside the period.
        ' Deleted or waiting invoices whose qaid is missing or inactive fall to the empty ELSE and
        ' are dropped. Recommendation uses its own CASE without invoice-status guards.
        Dim sql As String =
$"WITH Invoices AS (
    SELECT
        f.FatoraID,
        f.DocumentType,
        CONVERT(NVARCHAR(100), f.DocumentNo) AS DocumentNo,
        f.DocumentDate,
        ISNULL(f.QaidID, 0) AS QaidID,
        {invoiceWaitExpr} AS InvoiceWait,
        ISNULL(f.Del, 0) AS InvoiceDel,
        ISNULL(s.SheetName, N'') AS SheetName,
        LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(100), t.TreeNum), N'') + N' - ' + ISNULL(t.TreeName, N''))) AS CustomerName,
        CAST(ISNULL(f.FatoraTotal, 0) AS decimal(18,3)) AS FatoraTotal,
        CAST(ISNULL(f.FatoraAlkhasm, 0) AS decimal(18,3)) AS FatoraAlkhasm,
        CAST(ISNULL(f.FatoraAlsafy, 0) AS decimal(18,3)) AS FatoraAlsafy,
        CAST({fatoraBaseMatchExpression} AS decimal(18,3)) AS FatoraMatchAmount,
        CAST(ISNULL(f.CurrFatoraTotal, 0) AS decimal(18,3)) AS CurrFatoraTotal,
        CAST(ISNULL(f.CurrFatoraAlkhasm, 0) AS decimal(18,3)) AS CurrFatoraAlkhasm,
        CAST(ISNULL(f.CurrFatoraAlsafy, 0) AS decimal(18,3)) AS CurrFatoraAlsafy,
        ISNULL(f.CurrID, 0) AS CurrID,
        CAST(ISNULL(NULLIF(f.CurrSarf, 0), 1) AS decimal(18,6)) AS CurrSarf,
        CAST({lineBaseTotalExpression} AS decimal(18,3)) AS LinesTotal,
        CAST(ISNULL(SUM(CASE WHEN ISNULL(h.HideRow, 0) = 0 THEN ISNULL(h.[Sum], 0) ELSE 0 END), 0) AS decimal(18,3)) AS LinesForeignTotal
    FROM TblFatora f WITH (NOLOCK)
    INNER JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
    LEFT JOIN TblFatoraHaraka h WITH (NOLOCK) ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
    LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = f.TreeID
    WHERE {String.Join(vbCrLf & "      AND ", conditions)}
    GROUP BY
        f.FatoraID,
        f.DocumentType,
        f.DocumentNo,
        f.DocumentDate,
        f.QaidID,
        {invoiceWaitGroupBy}
        f.Del,
        s.SheetName,
        t.TreeNum,
        t.TreeName,
        f.CurrFatoraTotal,
        f.FatoraTotal,
        f.CurrFatoraAlkhasm,
        f.FatoraAlkhasm,
        f.CurrFatoraAlsafy,
        f.FatoraAlsafy,
        f.CurrID,
        f.CurrSarf
),
QaidRevenue AS (
    SELECT
        q.QaidID,
        CAST(ISNULL(SUM(ISNULL(q.ma, 0)), 0) AS decimal(18,3)) AS TotalDebit,
        CAST(ISNULL(SUM(ISNULL(q.da, 0)), 0) AS decimal(18,3)) AS TotalCredit,
        CAST(ISNULL(SUM(CASE WHEN q.TreeID = @revenue_account_id THEN {accountMovementExpression} ELSE 0 END), 0) AS decimal(18,3)) AS RevenueAmount,
        SUM(CASE WHEN q.TreeID = @revenue_account_id THEN 1 ELSE 0 END) AS RevenueLineCount
    FROM TblQaid q WITH (NOLOCK)
    WHERE {SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")}
    GROUP BY q.QaidID
),
QaidHeader AS (
    SELECT
        qn.QaidID,
        ISNULL(qn.DocumentWait, 0) AS QaidWait,
        ISNULL(qn.Del, 0) AS QaidDel,
        qn.DocumentDate AS QaidDate,
        {qaidDocumentNoExpr} AS QaidDocumentNo,
        {qaidNoteExpr} AS QaidNote
    FROM TblQaidNo qn WITH (NOLOCK)
),
AuditRows AS (
    SELECT
        i.FatoraID,
        i.DocumentType,
        i.DocumentNo,
        i.DocumentDate,
        i.SheetName,
        i.CustomerName,
        i.QaidID,
        ISNULL(qh.QaidDocumentNo, N'') AS QaidDocumentNo,
        CASE
            WHEN ISNULL(i.InvoiceDel, 0) = 1 THEN N'محذوفة'
            WHEN ISNULL(i.InvoiceWait, 0) = 1 THEN N'منتظرة غير معتمدة'
            ELSE N'معتمدة'
        END AS InvoiceStatus,
        CASE
            WHEN ISNULL(i.QaidID, 0) = 0 THEN N'لا يوجد'
            WHEN qh.QaidID IS NULL THEN N'غير موجود'
            WHEN ISNULL(qh.QaidDel, 0) = 1 THEN N'محذوف'
            WHEN ISNULL(qh.QaidWait, 0) = 1 THEN N'منتظر'
            ELSE N'مرحل/معتمد'
        END AS QaidStatus,
        i.FatoraTotal,
        i.FatoraAlkhasm,
        i.FatoraAlsafy,
        i.FatoraMatchAmount,
        i.CurrFatoraTotal,
        i.CurrFatoraAlkhasm,
        i.CurrFatoraAlsafy,
        i.CurrID,
        i.CurrSarf,
        i.LinesTotal,
        i.LinesForeignTotal,
        CAST(ISNULL(qr.RevenueAmount, 0) AS decimal(18,3)) AS RevenueAccountCredit,
        CAST(ISNULL(i.FatoraMatchAmount, 0) - ISNULL(qr.RevenueAmount, 0) AS decimal(18,3)) AS Difference,
        CASE
            WHEN ISNULL(i.InvoiceDel, 0) = 1
                 AND ISNULL(i.QaidID, 0) > 0
                 AND qh.QaidID IS NOT NULL
                 AND ISNULL(qh.QaidDel, 0) <> 1
                 AND ISNULL(qh.QaidWait, 0) <> 1 THEN N'فاتورة محذوفة لها قيد فعال'
            WHEN ISNULL(i.InvoiceWait, 0) = 1
                 AND ISNULL(i.QaidID, 0) > 0
                 AND qh.QaidID IS NOT NULL
                 AND ISNULL(qh.QaidDel, 0) <> 1
                 AND ISNULL(qh.QaidWait, 0) <> 1 THEN N'فاتورة معلقة لها قيد مرحل'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ISNULL(i.QaidID, 0) = 0 THEN N'فاتورة فعالة بلا قيد'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ISNULL(i.QaidID, 0) > 0 AND qh.QaidID IS NULL THEN N'QaidID موجود لكن القيد غير موجود'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ISNULL(qh.QaidDel, 0) = 1 THEN N'قيد الفاتورة محذوف'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ISNULL(qh.QaidWait, 0) = 1 THEN N'قيد الفاتورة منتظر'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ABS(ISNULL(qr.TotalDebit, 0) - ISNULL(qr.TotalCredit, 0)) > 0.001 THEN N'القيد غير متوازن'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ISNULL(qr.RevenueLineCount, 0) = 0 THEN N'القيد لا يحتوي الحساب المطلوب'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ABS(ISNULL(i.FatoraMatchAmount, 0) - ISNULL(qr.RevenueAmount, 0)) > 0.001 THEN N'قيمة الحساب المطلوب لا تطابق إجمالي الفاتورة بالدينار'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND ABS(ISNULL(i.LinesTotal, 0) - ISNULL(i.FatoraTotal, 0)) > 0.001 THEN N'مجموع السطور بالدينار لا يطابق إجمالي الفاتورة بالدينار'
            WHEN ISNULL(i.InvoiceDel, 0) <> 1 AND ISNULL(i.InvoiceWait, 0) <> 1 AND qh.QaidDate IS NOT NULL AND {qaidDateOutsideExpr} THEN N'تاريخ القيد خارج فترة الفاتورة'
            ELSE N''
        END AS IssueType,
        CASE
            WHEN ISNULL(i.InvoiceDel, 0) = 1 AND ISNULL(i.QaidID, 0) > 0 AND qh.QaidID IS NOT NULL AND ISNULL(qh.QaidDel, 0) <> 1 AND ISNULL(qh.QaidWait, 0) <> 1 THEN N'راجع سبب بقاء قيد فعال لفاتورة محذوفة.'
            WHEN ISNULL(i.InvoiceWait, 0) = 1 AND ISNULL(i.QaidID, 0) > 0 AND qh.QaidID IS NOT NULL AND ISNULL(qh.QaidDel, 0) <> 1 AND ISNULL(qh.QaidWait, 0) <> 1 THEN N'راجع سبب ترحيل قيد فاتورة ما زالت معلقة.'
            WHEN ISNULL(i.QaidID, 0) = 0 THEN N'أعد اعتماد الفاتورة أو راجع إعدادات توليد القيد.'
            WHEN qh.QaidID IS NULL THEN N'راجع رقم القيد المخزن في الفاتورة.'
            WHEN ISNULL(qh.QaidDel, 0) = 1 THEN N'راجع حذف القيد المرتبط بالفاتورة.'
            WHEN ISNULL(qh.QaidWait, 0) = 1 THEN N'راجع ترحيل قيد الفاتورة.'
            WHEN ABS(ISNULL(qr.TotalDebit, 0) - ISNULL(qr.TotalCredit, 0)) > 0.001 THEN N'راجع سطور القيد وتوازنه.'
            WHEN ISNULL(qr.RevenueLineCount, 0) = 0 THEN N'تحقق من الحساب المستخدم في إعدادات الدفتر أو القيد.'
            WHEN ABS(ISNULL(i.FatoraMatchAmount, 0) - ISNULL(qr.RevenueAmount, 0)) > 0.001 THEN N'راجع قيد الفاتورة والحساب المطلوب بالدينار.'
            WHEN ABS(ISNULL(i.LinesTotal, 0) - ISNULL(i.FatoraTotal, 0)) > 0.001 THEN N'راجع تفاصيل الفاتورة وإجماليها بالدينار.'
            ELSE N'راجع تاريخ القيد وربطه بالفاتورة.'
        END AS Recommendation
    FROM Invoices i
    LEFT JOIN QaidHeader qh ON qh.QaidID = i.QaidID
    LEFT JOIN QaidRevenue qr ON qr.QaidID = i.QaidID
)
SELECT *
FROM AuditRows
WHERE IssueType <> N''
ORDER BY DocumentDate, FatoraID, DocumentType"

        ' A Nothing table from ExecuteSelect becomes an empty DataTable, so callers can read
        ' Rows.Count directly.
        Return If(SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "sales_reconciliation_invoice_audit_by_fatora_id"), New DataTable())
    End Function

    ''' <summary>
    ''' Lists qaids in the period that move the chosen account by more than 0.001 net and that no
    ''' invoice of the draft's document type references. The NOT EXISTS check ignores invoice
    ''' status, so a qaid linked only to a deleted or waiting invoice of that type is not listed.
    ''' </summary>
    Private Shared Function LoadOrphanRevenueQaidAuditRows(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, revenueAccountId As Integer, logContext As SilaAiLogContext) As DataTable
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@revenue_account_id", SqlDbType.Int) With {.Value = revenueAccountId}
        }
        ' Uses the same qaid filters as the revenue summary, so the orphan list and the account
        ' total cover the same set of lines.
        Dim conditions As List(Of String) = BuildQaidConditions(range, parameters, "q", "n")
        conditions.Add("q.TreeID = @revenue_account_id")
        Dim invoiceDocumentType As Integer = If(draft Is Nothing OrElse draft.InvoiceDocumentType <= 0, 1, draft.InvoiceDocumentType)
        ' Added by hand because this query does not use BuildInvoiceConditions, which normally
        ' supplies this parameter.
        parameters.Add(New SqlParameter("@invoice_document_type", SqlDbType.Int) With {.Value = invoiceDocumentType})
        ' Header columns are wrapped in MAX because the query groups by qaid id and date only.
        Dim qaidNoteExpr As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "QaidNote"), "MAX(n.QaidNote)", "N''")
        Dim qaidDocumentNoExpr As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "DocumentNo"), "MAX(CONVERT(NVARCHAR(100), n.DocumentNo))", "N''")
        Dim accountMovementExpression As String = BuildAccountMovementExpression("q", draft)

        Dim sql As String =
$"SELECT
    q.QaidID,
    n.DocumentDate,
    {qaidDocumentNoExpr} AS QaidDocumentNo,
    {qaidNoteExpr} AS QaidNote,
    CAST(ISNULL(SUM({accountMovementExpression}), 0) AS decimal(18,3)) AS RevenueAmount,
    N'قيد على الحساب المطلوب بدون فاتورة مرتبطة' AS IssueType
FROM TblQaid q WITH (NOLOCK)
INNER JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE {String.Join(vbCrLf & "  AND ", conditions)}
  AND NOT EXISTS (
      SELECT 1
      FROM TblFatora f WITH (NOLOCK)
      INNER JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
      WHERE s.DocumentType = @invoice_document_type
        AND ISNULL(f.QaidID, 0) = q.QaidID
  )
GROUP BY q.QaidID, n.DocumentDate
HAVING ABS(ISNULL(SUM({accountMovementExpression}), 0)) > 0.001
ORDER BY n.DocumentDate, q.QaidID"

        Return If(SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "sales_reconciliation_orphan_revenue_qaids"), New DataTable())
    End Function

    ''' <summary>
    ''' Shared filter for the qaid line and header tables. It excludes soft-deleted rows in both,
    ''' excludes waiting rows wherever a DocumentWait column exists, then adds the period on the
    ''' header's DocumentDate. A Nothing alias falls back to q or n, but a blank one is used as
    ''' given.
    ''' </summary>
    Private Shared Function BuildQaidConditions(range As VelratoPlanDateRange, parameters As List(Of SqlParameter), qaidAlias As String, qaidNoAlias As String) As List(Of String)
        Dim qAlias As String = If(qaidAlias, "q")
        Dim nAlias As String = If(qaidNoAlias, "n")

        Dim conditions As New List(Of String) From {
            SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", qAlias, "Del"),
            SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", nAlias, "Del")
        }
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "DocumentWait") Then
            conditions.Add("ISNULL(" & nAlias & ".DocumentWait, 0) <> 1")
        End If
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaid", "DocumentWait") Then
            conditions.Add("ISNULL(" & qAlias & ".DocumentWait, 0) <> 1")
        End If
        SilaAccountingInsightService.AppendDateCondition(conditions, parameters, nAlias & ".DocumentDate", range)
        Return conditions
    End Function

    ''' <summary>
    ''' Chat reply for the invoice-account mode. Difference is the invoice match total minus the
    ''' account total; for example, 12,000.000 invoiced against 11,850.000 posted prints 150.000.
    ''' pdfAttached takes precedence over pdfFailed, and with both False no PDF line is added.
    ''' </summary>
    Private Shared Function BuildShortResponseMessage(
        draft As SalesReconciliationDraft,
        range As VelratoPlanDateRange,
        revenueAccount As VelratoEntityRef,
        invoiceSummary As DataRow,
        qaidSummary As DataRow,
        issueRows As DataTable,
        orphanQaidRows As DataTable,
        pdfAttached As Boolean,
        pdfFailed As Boolean,
        logContext As SilaAiLogContext) As String
        Dim grossTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceGrossTotal")
        Dim matchTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceMatchTotal")
        Dim netTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceNetTotal")
        Dim linesTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceLinesTotal")
        Dim invoiceCount As Integer = SafeInt(invoiceSummary, "InvoiceCount")
        Dim revenueTotal As Decimal = SafeDecimal(qaidSummary, "RevenueAccountTotal")
        Dim difference As Decimal = matchTotal - revenueTotal
        Dim issueCount As Integer = If(issueRows Is Nothing, 0, issueRows.Rows.Count)
        Dim orphanCount As Integer = If(orphanQaidRows Is Nothing, 0, orphanQaidRows.Rows.Count)

        Dim sb As New StringBuilder()
        sb.AppendLine(BuildReportTitle(draft, revenueAccount))
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine("الحساب: " & BuildAccountLabel(revenueAccount))
        If draft IsNot Nothing AndAlso draft.SheetId > 0 Then sb.AppendLine("الدفتر: " & draft.SheetName)
        sb.AppendLine("عملة المطابقة: الدينار الليبي")
        sb.AppendLine("عدد الفواتير الفعالة: " & invoiceCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("إجمالي الفواتير بالدينار: " & FormatAmount(matchTotal))
        sb.AppendLine("إجمالي صافي الفواتير بالدينار: " & FormatAmount(netTotal))
        sb.AppendLine("إجمالي سطور الفواتير بالدينار: " & FormatAmount(linesTotal))
        sb.AppendLine("إجمالي حركة الحساب بالدينار: " & FormatAmount(revenueTotal))
        sb.AppendLine("الفرق بالدينار: " & FormatAmount(difference))
        sb.AppendLine("عدد المشاكل: " & issueCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("عدد قيود الحساب بدون فاتورة: " & orphanCount.ToString(CultureInfo.InvariantCulture))
        ' The 'nothing found' note appears only when there are no active invoices and the account
        ' total is within 0.001 of zero.
        If invoiceCount = 0 AndAlso Math.Abs(revenueTotal) <= 0.001D Then
            sb.AppendLine("لم أجد فواتير فعالة أو حركة على الحساب ضمن الفترة والفلاتر المحددة.")
        End If
        If pdfAttached Then
            sb.AppendLine("تم إرفاق تقرير PDF بالتفاصيل.")
        ElseIf pdfFailed Then
            sb.AppendLine("تم حساب التقرير، لكن تعذر توليد PDF. راجع اللوج لمعرفة السبب.")
        End If
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Builds the PDF table for the invoice-account mode. It holds seven summary rows in section 1,
    ''' invoice issues split across sections 2 to 4, orphan qaids in section 5 and four fixed notes
    ''' in section 6. Sections 2 to 5 get a single placeholder row when empty, so every section
    ''' appears.
    ''' </summary>
    Private Shared Function BuildPdfReport(
        chatId As Long,
        draft As SalesReconciliationDraft,
        range As VelratoPlanDateRange,
        revenueAccount As VelratoEntityRef,
        invoiceSummary As DataRow,
        qaidSummary As DataRow,
        issueRows As DataTable,
        orphanQaidRows As DataTable,
        logContext As SilaAiLogContext) As SilaGenericTableReport
        Dim grossTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceGrossTotal")
        Dim matchTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceMatchTotal")
        Dim netTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceNetTotal")
        Dim linesTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceLinesTotal")
        Dim invoiceCount As Integer = SafeInt(invoiceSummary, "InvoiceCount")
        Dim revenueTotal As Decimal = SafeDecimal(qaidSummary, "RevenueAccountTotal")
        Dim difference As Decimal = matchTotal - revenueTotal
        ' linesDifference compares the line totals with the account total. deltaText reports no
        ' material difference only when both differences are within 0.001.
        Dim linesDifference As Decimal = linesTotal - revenueTotal
        Dim deltaText As String = If(Math.Abs(difference) <= 0.001D AndAlso Math.Abs(linesDifference) <= 0.001D, "لا يوجد فرق جوهري", "يوجد فرق يحتاج مراجعة")
        Dim title As String = BuildReportTitle(draft, revenueAccount)

        ' The file name carries a millisecond timestamp, so repeated runs produce distinct names.
        Dim report As New SilaGenericTableReport With {
            .Title = title,
            .Subtitle = "",
            .Caption = title,
            .FileName = "invoice_account_reconciliation_" & Date.Now.ToString("yyyyMMdd_HHmmssfff", CultureInfo.InvariantCulture) & ".pdf",
            .ExecutedAt = Date.Now,
            .SourceRowCount = (If(issueRows Is Nothing, 0, issueRows.Rows.Count)) + (If(orphanQaidRows Is Nothing, 0, orphanQaidRows.Rows.Count)) + 8,
            .SuppressFooter = True,
            .UseGrayHeader = True
        }

        report.MetadataLines.Add("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        report.MetadataLines.Add("الحساب: " & BuildAccountLabel(revenueAccount))
        report.MetadataLines.Add("عملة المطابقة: الدينار الليبي")
        report.MetadataLines.Add("حقل الفاتورة المستخدم للمطابقة: " & GetFatoraBaseMatchFieldName(draft))
        Dim invoiceKindLabel As String = If(draft Is Nothing, "الفواتير", draft.InvoiceKindLabel)
        Dim sheetScopeLabel As String = If(draft IsNot Nothing AndAlso draft.SheetId > 0, draft.SheetName, "كل الدفاتر المسموحة من نفس النوع")
        report.MetadataLines.Add("دفاتر " & invoiceKindLabel & " المستخدمة: " & sheetScopeLabel)
        report.MetadataLines.Add("تاريخ التقرير: " & Date.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
        ' The user line is added only when an authenticated session exists for this chat.
        Dim authSession As SilaTelegramAuthSession = Nothing
        If SilaTelegramAuthService.TryGetAuthenticatedSession(chatId, authSession, logContext) AndAlso authSession IsNot Nothing Then
            report.MetadataLines.Add("المستخدم: " & authSession.UserName)
        End If

        ' Columns must be added before rows, and AddPdfRow writes its 17 cells in the same order
        ' as these columns.
        AddPdfColumns(report)

        ' Summary rows reuse the detail columns. The label goes in the id column and each value in
        ' the column that fits it, e.g. the invoice count in the invoice amount column and
        ' deltaText in the issue column.
        AddPdfRow(
            report,
            "قسم 1: ملخص المطابقة للفواتير الفعالة فقط",
            "عدد الفواتير الفعالة",
            "",
            "",
            "",
            "",
            "",
            "",
            invoiceCount.ToString(CultureInfo.InvariantCulture),
            "",
            "",
            "",
            deltaText,
            "",
            "",
            "",
            "")
        AddPdfRow(
            report,
            "قسم 1: ملخص المطابقة للفواتير الفعالة فقط",
            "إجمالي الفواتير بالدينار",
            "",
            "",
            "",
            "",
            "",
            "",
            FormatAmount(matchTotal),
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "")
        AddPdfRow(
            report,
            "قسم 1: ملخص المطابقة للفواتير الفعالة فقط",
            "إجمالي صافي الفواتير بالدينار",
            "",
            "",
            "",
            "",
            "",
            "",
            FormatAmount(netTotal),
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "")
        AddPdfRow(
            report,
            "قسم 1: ملخص المطابقة للفواتير الفعالة فقط",
            "مجموع سطور الفواتير بالدينار",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            FormatAmount(linesTotal),
            "",
            "",
            "",
            "",
            "",
            "",
            "")
        AddPdfRow(
            report,
            "قسم 1: ملخص المطابقة للفواتير الفعالة فقط",
            "إجمالي حركة الحساب بالدينار",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            FormatAmount(revenueTotal),
            "",
            "",
            "",
            "",
            "",
            "")
        AddPdfRow(
            report,
            "قسم 1: ملخص المطابقة للفواتير الفعالة فقط",
            "الفرق بالدينار",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            FormatAmount(difference),
            deltaText,
            "",
            "",
            "",
            "")
        AddPdfRow(
            report,
            "قسم 1: ملخص المطابقة للفواتير الفعالة فقط",
            "فرق السطور بالدينار",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            FormatAmount(linesDifference),
            deltaText,
            "",
            "",
            "",
            "")

        ' Each call scans all issue rows and keeps those that ResolveInvoiceIssueSection assigns
        ' to the named section, so every issue row lands in exactly one of sections 2 to 4.
        If AddInvoiceIssueRowsForSection(report, issueRows, "قسم 2: فواتير فعالة بها فرق") = 0 Then
            AddPdfRow(report, "قسم 2: فواتير فعالة بها فرق", "", "", "", "", "", "", "", "", "", "", "", "لم تظهر فواتير فعالة بها فرق", "", "", "", "")
        End If

        If AddInvoiceIssueRowsForSection(report, issueRows, "قسم 3: فواتير معلقة لها قيود مرحلة") = 0 Then
            AddPdfRow(report, "قسم 3: فواتير معلقة لها قيود مرحلة", "", "", "", "", "", "", "", "", "", "", "", "لا توجد فواتير معلقة لها قيود مرحلة", "", "", "", "")
        End If

        If AddInvoiceIssueRowsForSection(report, issueRows, "قسم 4: فواتير محذوفة لها قيود فعالة") = 0 Then
            AddPdfRow(report, "قسم 4: فواتير محذوفة لها قيود فعالة", "", "", "", "", "", "", "", "", "", "", "", "لا توجد فواتير محذوفة لها قيود فعالة", "", "", "", "")
        End If
        ' Orphan rows put the qaid id in both id columns and the account amount in both the
        ' invoice-amount and account-amount columns, with no lines or difference value.
        If orphanQaidRows IsNot Nothing AndAlso orphanQaidRows.Rows.Count > 0 Then
            For Each row As DataRow In orphanQaidRows.Rows
                AddPdfRow(
                    report,
                    "قسم 5: قيود على الحساب بدون فاتورة",
                    SafeInt(row, "QaidID").ToString(CultureInfo.InvariantCulture),
                    SafeString(row, "QaidDocumentNo"),
                    FormatDate(SafeDate(row, "DocumentDate")),
                    "",
                    SafeString(row, "QaidNote"),
                    SafeInt(row, "QaidID").ToString(CultureInfo.InvariantCulture),
                    "",
                    FormatAmount(SafeDecimal(row, "RevenueAmount")),
                    "",
                    FormatAmount(SafeDecimal(row, "RevenueAmount")),
                    "",
                    SafeString(row, "IssueType"),
                    "راجع مصدر القيد وربطه بالفواتير.",
                    "",
                    "",
                    "")
            Next
        Else
            AddPdfRow(report, "قسم 5: قيود على الحساب بدون فاتورة", "", "", "", "", "", "", "", "", "", "", "", "لا توجد قيود مشتبه بها", "", "", "", "")
        End If

        ' Fixed notes, numbered 1 to 4 in the id column.
        AddPdfRow(report, "قسم 6: ملاحظات وتوصيات", "1", "", "", "", "", "", "", "", "", "", "", "الإجماليات الأساسية تستبعد الفواتير المحذوفة والمعلقة.", "", "", "", "")
        AddPdfRow(report, "قسم 6: ملاحظات وتوصيات", "2", "", "", "", "", "", "", "", "", "", "", "راجع فواتير الحالة الشاذة فقط إذا ظهر لها قيد فعال.", "", "", "", "")
        AddPdfRow(report, "قسم 6: ملاحظات وتوصيات", "3", "", "", "", "", "", "", "", "", "", "", "تحقق من فواتير بلا قيد ومن قيود يدوية على الحساب المطلوب.", "", "", "", "")
        AddPdfRow(report, "قسم 6: ملاحظات وتوصيات", "4", "", "", "", "", "", "", "", "", "", "", "هذا التقرير قراءة فقط ولم يغيّر أي بيانات.", "", "", "", "")

        Return report
    End Function

    ''' <summary>
    ''' Seventeen columns in display order; AddPdfRow's cell list follows this FieldName order.
    ''' </summary>
    Private Shared Sub AddPdfColumns(report As SilaGenericTableReport)
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "SectionName", .Caption = "القسم", .Alignment = "right", .Width = 160})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "FatoraOrQaidId", .Caption = "FatoraID / QaidID", .Alignment = "center", .Width = 95})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "DocumentNo", .Caption = "رقم المستند", .Alignment = "center", .Width = 85})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "DocumentDate", .Caption = "التاريخ", .Alignment = "center", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "SheetName", .Caption = "الدفتر", .Alignment = "right", .Width = 120})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "PartyName", .Caption = "العميل / البيان", .Alignment = "right", .Width = 180})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "QaidID", .Caption = "QaidID", .Alignment = "center", .Width = 80})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "StatusText", .Caption = "الحالة", .Alignment = "right", .Width = 135})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "InvoiceNet", .Caption = "قيمة الفاتورة بالدينار", .Alignment = "right", .Width = 120})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "LinesTotal", .Caption = "مجموع السطور بالدينار", .Alignment = "right", .Width = 120})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "RevenueAmount", .Caption = "حركة الحساب بالدينار", .Alignment = "right", .Width = 125})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Difference", .Caption = "الفرق بالدينار", .Alignment = "right", .Width = 100})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "ForeignNet", .Caption = "صافي الفاتورة بالعملة", .Alignment = "right", .Width = 120})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "CurrencyText", .Caption = "العملة", .Alignment = "center", .Width = 70})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "ExchangeRate", .Caption = "سعر الصرف", .Alignment = "right", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "IssueType", .Caption = "نوع الخلل", .Alignment = "right", .Width = 170})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Recommendation", .Caption = "توصية", .Alignment = "right", .Width = 220})
    End Sub

    ''' <summary>
    ''' Routes an issue text to a section by substring. Texts containing 'معلقة لها قيد' or 'منتظرة
    ''' لها قيد' go to section 3, and texts containing 'محذوفة لها قيد' go to section 4. Everything
    ''' else, including empty text, goes to section 2. The returned names must equal the section
    ''' names BuildPdfReport passes in.
    ''' </summary>
    Private Shared Function ResolveInvoiceIssueSection(issueType As String) As String
        Dim text As String = If(issueType, "")
        If text.Contains("معلقة لها قيد") OrElse text.Contains("منتظرة لها قيد") Then
            Return "قسم 3: فواتير معلقة لها قيود مرحلة"
        End If
        If text.Contains("محذوفة لها قيد") Then
            Return "قسم 4: فواتير محذوفة لها قيود فعالة"
        End If
        Return "قسم 2: فواتير فعالة بها فرق"
    End Function

    ''' <summary>
    ''' Returns how many rows were added, so the caller can add a placeholder when none were. The
    ''' status cell joins invoice status and qaid status with ' / '.
    ''' </summary>
    Private Shared Function AddInvoiceIssueRowsForSection(report As SilaGenericTableReport, issueRows As DataTable, sectionName As String) As Integer
        If report Is Nothing OrElse issueRows Is Nothing OrElse issueRows.Rows.Count = 0 Then Return 0
        Dim added As Integer = 0
        For Each row As DataRow In issueRows.Rows
            If String.Equals(ResolveInvoiceIssueSection(SafeString(row, "IssueType")), sectionName, StringComparison.OrdinalIgnoreCase) Then
                AddPdfRow(
                    report,
                    sectionName,
                    SafeInt(row, "FatoraID").ToString(CultureInfo.InvariantCulture),
                    SafeString(row, "DocumentNo"),
                    FormatDate(SafeDate(row, "DocumentDate")),
                    SafeString(row, "SheetName"),
                    SafeString(row, "CustomerName"),
                    SafeInt(row, "QaidID").ToString(CultureInfo.InvariantCulture),
                    SafeString(row, "InvoiceStatus") & " / " & SafeString(row, "QaidStatus"),
                    FormatAmount(SafeDecimal(row, "FatoraMatchAmount")),
                    FormatAmount(SafeDecimal(row, "LinesTotal")),
                    FormatAmount(SafeDecimal(row, "RevenueAccountCredit")),
                    FormatAmount(SafeDecimal(row, "Difference")),
                    SafeString(row, "IssueType"),
                    SafeString(row, "Recommendation"),
                    FormatAmount(SafeDecimal(row, "CurrFatoraAlsafy")),
                    SafeString(row, "CurrID"),
                    FormatAmount(SafeDecimal(row, "CurrSarf")))
                added += 1
            End If
        Next
        Return added
    End Function

    ''' <summary>
    ''' Inventory-cost counterpart of the invoice-account path, called from BuildResultForDraft once
    ''' the account is resolved. It reads invoice costs, movement on the account and its
    ''' sub-accounts, per-invoice cost issues and up to 50 orphan qaids. Export exceptions are
    ''' caught without logging and lead to the text-only result.
    ''' </summary>
    Private Shared Function BuildInventoryCostResultForDraft(chatId As Long, draft As SalesReconciliationDraft, inventoryAccount As VelratoEntityRef, logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز طلب مطابقة تكلفة المخزون.", "")
        If inventoryAccount Is Nothing OrElse Not inventoryAccount.Id.HasValue OrElse inventoryAccount.Id.Value <= 0 Then
            Return SilaProcessResult.CreateFailure("تعذر تحديد حساب المخزون المطلوب للمطابقة.", "")
        End If

        Dim range As New VelratoPlanDateRange With {
            .From = draft.FromDate,
            .To = draft.ToDate
        }
        Dim invoiceSummary As DataRow = LoadInventoryCostInvoiceSummary(draft, range, logContext)
        Dim qaidSummary As DataRow = LoadInventoryCostQaidSummary(draft, range, inventoryAccount.Id.Value, logContext)
        Dim issueRows As DataTable = LoadInventoryCostIssueRows(draft, range, inventoryAccount.Id.Value, logContext)
        Dim orphanRows As DataTable = LoadOrphanInventoryAccountQaidRows(draft, range, inventoryAccount.Id.Value, logContext)
        ' As in the invoice-account path, only detail rows are counted.
        Dim recordCount As Integer = (If(issueRows Is Nothing, 0, issueRows.Rows.Count)) + (If(orphanRows Is Nothing, 0, orphanRows.Rows.Count))
        BuildInventoryCostShortMessage(draft, range, inventoryAccount, invoiceSummary, qaidSummary, issueRows, orphanRows, False, False, logContext)

        Try
            Dim exportResult As SilaPdfExportResult = SilaPdfResultExporter.Export(
                BuildInventoryCostPdfReport(chatId, draft, range, inventoryAccount, invoiceSummary, qaidSummary, issueRows, orphanRows, logContext),
                logContext)
            ' Uses the same success test as the invoice-account path: an existing file at
            ' DocumentPath.
            If exportResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(exportResult.DocumentPath) AndAlso File.Exists(exportResult.DocumentPath) Then
                Return SilaProcessResult.CreateSuccess(
                    BuildInventoryCostShortMessage(draft, range, inventoryAccount, invoiceSummary, qaidSummary, issueRows, orphanRows, True, False, logContext),
                    "",
                    recordCount,
                    "inventory_account_reconciliation",
                    exportResult.DocumentPath,
                    exportResult.DocumentCaption,
                    exportResult.DocumentFileName,
                    "application/pdf")
            End If
        Catch ex As Exception
        End Try

        Return SilaProcessResult.CreateSuccess(
            BuildInventoryCostShortMessage(draft, range, inventoryAccount, invoiceSummary, qaidSummary, issueRows, orphanRows, False, True, logContext),
            "",
            recordCount,
            "inventory_account_reconciliation",
            "",
            "",
            "",
            "application/pdf")
    End Function

    ''' <summary>
    ''' Active-invoice totals for inventory mode. Lines are joined directly, so each invoice repeats
    ''' once per line, and InvoiceCount counts distinct 'FatoraID|DocumentType' strings instead.
    ''' Cost is ItemCost times Kmia over non-hidden lines; e.g. lines of 10 × 3 and 5 × 2 give
    ''' 40.000.
    ''' </summary>
    Private Shared Function LoadInventoryCostInvoiceSummary(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, logContext As SilaAiLogContext) As DataRow
        Dim parameters As New List(Of SqlParameter)()
        Dim conditions As List(Of String) = BuildInvoiceConditions(draft, range, parameters, True, True, True, "inventory_account_recon_invoice_cost_summary", logContext)
        Dim sql As String =
$"SELECT
    COUNT(DISTINCT CONVERT(NVARCHAR(30), f.FatoraID) + N'|' + CONVERT(NVARCHAR(30), f.DocumentType)) AS InvoiceCount,
    CAST(ISNULL(SUM(CASE WHEN ISNULL(h.HideRow, 0) = 0 THEN ISNULL(h.ItemCost, 0) * ISNULL(h.Kmia, 0) ELSE 0 END), 0) AS decimal(18,3)) AS InvoiceCostTotal,
    CAST(ISNULL(SUM(CASE WHEN ISNULL(h.HideRow, 0) = 0 THEN ISNULL(h.[Sum], 0) ELSE 0 END), 0) AS decimal(18,3)) AS InvoiceLinesTotal
FROM TblFatora f WITH (NOLOCK)
INNER JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
LEFT JOIN TblFatoraHaraka h WITH (NOLOCK) ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
WHERE {String.Join(vbCrLf & "  AND ", conditions)}"

        Dim table As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_account_recon_invoice_cost_summary")
        If table IsNot Nothing AndAlso table.Rows.Count > 0 Then Return table.Rows(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' AccountScope walks down from the chosen account through TreeParentID to every non-deleted
    ''' descendant, and lines on any of them count. OPTION (MAXRECURSION 32) ends the query with a
    ''' SQL error if the tree below the account is deeper than 32 levels.
    ''' </summary>
    Private Shared Function LoadInventoryCostQaidSummary(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, inventoryAccountId As Integer, logContext As SilaAiLogContext) As DataRow
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = inventoryAccountId}
        }
        ' No exact-account condition is added here; the scope EXISTS in the SQL takes its place.
        Dim conditions As List(Of String) = BuildQaidConditions(range, parameters, "q", "n")
        ' In this mode the draft's direction was set by GetInventoryAccountMovementDirection.
        Dim accountMovementExpression As String = BuildAccountMovementExpression("q", draft)
        Dim sql As String =
$"WITH AccountScope AS (
    SELECT t.TreeID
    FROM TblTree t WITH (NOLOCK)
    WHERE t.TreeID = @inventory_account_id
    UNION ALL
    SELECT c.TreeID
    FROM TblTree c WITH (NOLOCK)
    INNER JOIN AccountScope p ON p.TreeID = c.TreeParentID
    WHERE ISNULL(c.Del, 0) <> 1
)
SELECT
    CAST(ISNULL(SUM({accountMovementExpression}), 0) AS decimal(18,3)) AS InventoryAccountTotal,
    COUNT(DISTINCT q.QaidID) AS QaidCount
FROM TblQaid q WITH (NOLOCK)
INNER JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE {String.Join(vbCrLf & "  AND ", conditions)}
  AND EXISTS (SELECT 1 FROM AccountScope scope WHERE scope.TreeID = q.TreeID)
OPTION (MAXRECURSION 32)"

        Dim table As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_account_recon_qaid_summary")
        If table IsNot Nothing AndAlso table.Rows.Count > 0 Then Return table.Rows(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' Per-invoice cost audit. Status filters are on, so only active invoices are checked. CASE
    ''' order: no visible lines, no qaid id, dangling qaid id, deleted qaid, waiting qaid,
    ''' unbalanced qaid, no scope lines in the qaid, cost versus inventory amount over 0.001, zero
    ''' cost, then qaid date outside the period. Rows with no issue are dropped.
    ''' </summary>
    Private Shared Function LoadInventoryCostIssueRows(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, inventoryAccountId As Integer, logContext As SilaAiLogContext) As DataTable
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = inventoryAccountId}
        }
        Dim conditions As List(Of String) = BuildInvoiceConditions(draft, range, parameters, True, True, True, "inventory_account_recon_invoice_cost_audit", logContext)
        Dim accountMovementExpression As String = BuildAccountMovementExpression("q", draft)
        ' Same outside-period rule as the invoice-account audit: active only with both bounds set,
        ' and relying on @from_date and @to_date already being in parameters.
        Dim qaidDateOutsideExpr As String = If(range IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(range.From) AndAlso Not String.IsNullOrWhiteSpace(range.To),
            "CONVERT(date, qh.QaidDate) NOT BETWEEN @from_date AND @to_date", "1 = 0")
        ' QaidInventory joins a DISTINCT list of scope TreeIDs, so a qaid line is counted once
        ' even if AccountScope lists an id twice. An invoice with zero cost whose scope lines sum
        ' to 0 passes the mismatch test and is caught by the zero-cost branch.
        Dim sql As String =
$"WITH AccountScope AS (
    SELECT t.TreeID
    FROM TblTree t WITH (NOLOCK)
    WHERE t.TreeID = @inventory_account_id
    UNION ALL
    SELECT c.TreeID
    FROM TblTree c WITH (NOLOCK)
    INNER JOIN AccountScope p ON p.TreeID = c.TreeParentID
    WHERE ISNULL(c.Del, 0) <> 1
),
Invoices AS (
    SELECT
        f.FatoraID,
        f.DocumentType,
        CONVERT(NVARCHAR(100), f.DocumentNo) AS DocumentNo,
        f.DocumentDate,
        ISNULL(f.QaidID, 0) AS QaidID,
        ISNULL(s.SheetName, N'') AS SheetName,
        LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(100), t.TreeNum), N'') + N' - ' + ISNULL(t.TreeName, N''))) AS CustomerName,
        COUNT(CASE WHEN ISNULL(h.HideRow, 0) = 0 THEN 1 END) AS LineCount,
        CAST(ISNULL(SUM(CASE WHEN ISNULL(h.HideRow, 0) = 0 THEN ISNULL(h.ItemCost, 0) * ISNULL(h.Kmia, 0) ELSE 0 END), 0) AS decimal(18,3)) AS CostTotal,
        CAST(ISNULL(SUM(CASE WHEN ISNULL(h.HideRow, 0) = 0 THEN ISNULL(h.[Sum], 0) ELSE 0 END), 0) AS decimal(18,3)) AS LinesTotal
    FROM TblFatora f WITH (NOLOCK)
    INNER JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
    LEFT JOIN TblFatoraHaraka h WITH (NOLOCK) ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
    LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = f.TreeID
    WHERE {String.Join(vbCrLf & "      AND ", conditions)}
    GROUP BY f.FatoraID, f.DocumentType, f.DocumentNo, f.DocumentDate, f.QaidID, s.SheetName, t.TreeNum, t.TreeName
),
QaidInventory AS (
    SELECT
        q.QaidID,
        CAST(ISNULL(SUM(ISNULL(q.ma, 0)), 0) AS decimal(18,3)) AS TotalDebit,
        CAST(ISNULL(SUM(ISNULL(q.da, 0)), 0) AS decimal(18,3)) AS TotalCredit,
        CAST(ISNULL(SUM(CASE
            WHEN scope.TreeID IS NOT NULL
            THEN {accountMovementExpression}
            ELSE 0
        END), 0) AS decimal(18,3)) AS InventoryAmount,
        SUM(CASE WHEN scope.TreeID IS NOT NULL THEN 1 ELSE 0 END) AS InventoryLineCount
    FROM TblQaid q WITH (NOLOCK)
    LEFT JOIN (SELECT DISTINCT TreeID FROM AccountScope) scope ON scope.TreeID = q.TreeID
    WHERE {SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")}
    GROUP BY q.QaidID
),
QaidHeader AS (
    SELECT qn.QaidID, ISNULL(qn.DocumentWait, 0) AS QaidWait, ISNULL(qn.Del, 0) AS QaidDel, qn.DocumentDate AS QaidDate
    FROM TblQaidNo qn WITH (NOLOCK)
),
AuditRows AS (
    SELECT
        i.FatoraID,
        i.DocumentType,
        i.DocumentNo,
        i.DocumentDate,
        i.SheetName,
        i.CustomerName,
        i.QaidID,
        CASE
            WHEN ISNULL(i.QaidID, 0) = 0 THEN N'لا يوجد'
            WHEN qh.QaidID IS NULL THEN N'غير موجود'
            WHEN ISNULL(qh.QaidDel, 0) = 1 THEN N'محذوف'
            WHEN ISNULL(qh.QaidWait, 0) = 1 THEN N'منتظر'
            ELSE N'مرحل/معتمد'
        END AS QaidStatus,
        i.LineCount,
        i.CostTotal,
        i.LinesTotal,
        CAST(ISNULL(qi.InventoryAmount, 0) AS decimal(18,3)) AS InventoryAccountAmount,
        CAST(ISNULL(i.CostTotal, 0) - ISNULL(qi.InventoryAmount, 0) AS decimal(18,3)) AS Difference,
        CASE
            WHEN ISNULL(i.LineCount, 0) = 0 THEN N'فاتورة فعالة بلا أصناف'
            WHEN ISNULL(i.QaidID, 0) = 0 THEN N'فاتورة فعالة بلا قيد'
            WHEN qh.QaidID IS NULL THEN N'QaidID موجود لكن القيد غير موجود'
            WHEN ISNULL(qh.QaidDel, 0) = 1 THEN N'قيد الفاتورة محذوف'
            WHEN ISNULL(qh.QaidWait, 0) = 1 THEN N'قيد الفاتورة منتظر'
            WHEN ABS(ISNULL(qi.TotalDebit, 0) - ISNULL(qi.TotalCredit, 0)) > 0.001 THEN N'القيد غير متوازن'
            WHEN ISNULL(qi.InventoryLineCount, 0) = 0 THEN N'القيد لا يحتوي حساب المخزون المطلوب'
            WHEN ABS(ISNULL(i.CostTotal, 0) - ISNULL(qi.InventoryAmount, 0)) > 0.001 THEN N'تكلفة الفاتورة لا تطابق قيد حساب المخزون'
            WHEN ABS(ISNULL(i.CostTotal, 0)) <= 0.001 THEN N'تكلفة الفاتورة صفرية'
            WHEN qh.QaidDate IS NOT NULL AND {qaidDateOutsideExpr} THEN N'تاريخ القيد خارج فترة الفاتورة'
            ELSE N''
        END AS IssueType,
        CASE
            WHEN ISNULL(i.LineCount, 0) = 0 THEN N'راجع تفاصيل الفاتورة؛ لا توجد سطور فعالة.'
            WHEN ISNULL(i.QaidID, 0) = 0 THEN N'أعد اعتماد الفاتورة من المسار الآمن إذا كان ذلك مطلوباً.'
            WHEN qh.QaidID IS NULL THEN N'راجع رقم القيد المخزن في الفاتورة.'
            WHEN ISNULL(qh.QaidDel, 0) = 1 OR ISNULL(qh.QaidWait, 0) = 1 THEN N'راجع حالة قيد الفاتورة.'
            WHEN ABS(ISNULL(qi.TotalDebit, 0) - ISNULL(qi.TotalCredit, 0)) > 0.001 THEN N'راجع توازن القيد قبل أي ترصيد.'
            WHEN ISNULL(qi.InventoryLineCount, 0) = 0 THEN N'تحقق من حساب المخزون في القيد أو من الحساب المختار.'
            WHEN ABS(ISNULL(i.CostTotal, 0) - ISNULL(qi.InventoryAmount, 0)) > 0.001 THEN N'راجع تكلفة الأصناف وقيد المخزون لهذه الفاتورة.'
            ELSE N'راجع تاريخ القيد وربطه بالفاتورة.'
        END AS Recommendation
    FROM Invoices i
    LEFT JOIN QaidHeader qh ON qh.QaidID = i.QaidID
    LEFT JOIN QaidInventory qi ON qi.QaidID = i.QaidID
)
SELECT *
FROM AuditRows
WHERE IssueType <> N''
ORDER BY DocumentDate, FatoraID, DocumentType
OPTION (MAXRECURSION 32)"

        Return If(SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_account_recon_invoice_cost_audit"), New DataTable())
    End Function

    ''' <summary>
    ''' Orphans for inventory mode: qaids that move any account in the scope by more than 0.001 net
    ''' and are not referenced by an invoice of the draft's document type, in any status. TOP 50
    ''' with the ORDER BY keeps the 50 earliest by date, then by qaid id.
    ''' </summary>
    Private Shared Function LoadOrphanInventoryAccountQaidRows(draft As SalesReconciliationDraft, range As VelratoPlanDateRange, inventoryAccountId As Integer, logContext As SilaAiLogContext) As DataTable
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = inventoryAccountId},
            New SqlParameter("@invoice_document_type", SqlDbType.Int) With {.Value = If(draft Is Nothing OrElse draft.InvoiceDocumentType <= 0, 1, draft.InvoiceDocumentType)}
        }
        Dim conditions As List(Of String) = BuildQaidConditions(range, parameters, "q", "n")
        Dim accountMovementExpression As String = BuildAccountMovementExpression("q", draft)
        Dim qaidNoteExpr As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblQaidNo", "QaidNote"), "MAX(n.QaidNote)", "N''")
        Dim sql As String =
$"WITH AccountScope AS (
    SELECT t.TreeID
    FROM TblTree t WITH (NOLOCK)
    WHERE t.TreeID = @inventory_account_id
    UNION ALL
    SELECT c.TreeID
    FROM TblTree c WITH (NOLOCK)
    INNER JOIN AccountScope p ON p.TreeID = c.TreeParentID
    WHERE ISNULL(c.Del, 0) <> 1
)
SELECT TOP 50
    q.QaidID,
    n.DocumentDate,
    {qaidNoteExpr} AS QaidNote,
    CAST(ISNULL(SUM({accountMovementExpression}), 0) AS decimal(18,3)) AS InventoryAccountAmount,
    N'قيد على حساب المخزون بدون فاتورة مرتبطة' AS IssueType
FROM TblQaid q WITH (NOLOCK)
INNER JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
WHERE {String.Join(vbCrLf & "  AND ", conditions)}
  AND EXISTS (SELECT 1 FROM AccountScope scope WHERE scope.TreeID = q.TreeID)
  AND NOT EXISTS (
      SELECT 1
      FROM TblFatora f WITH (NOLOCK)
      INNER JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
      WHERE s.DocumentType = @invoice_document_type
        AND ISNULL(f.QaidID, 0) = q.QaidID
  )
GROUP BY q.QaidID, n.DocumentDate
HAVING ABS(ISNULL(SUM({accountMovementExpression}), 0)) > 0.001
ORDER BY n.DocumentDate, q.QaidID
OPTION (MAXRECURSION 32)"

        Return If(SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_account_recon_orphan_qaids"), New DataTable())
    End Function

    ''' <summary>
    ''' Chat reply for inventory mode. Difference is invoice cost minus inventory account movement;
    ''' e.g. cost 5,000.000 against movement 4,980.000 prints 20.000. Unlike the invoice-account
    ''' message, the PDF line comes before the 'nothing found' note.
    ''' </summary>
    Private Shared Function BuildInventoryCostShortMessage(
        draft As SalesReconciliationDraft,
        range As VelratoPlanDateRange,
        inventoryAccount As VelratoEntityRef,
        invoiceSummary As DataRow,
        qaidSummary As DataRow,
        issueRows As DataTable,
        orphanRows As DataTable,
        pdfAttached As Boolean,
        pdfFailed As Boolean,
        logContext As SilaAiLogContext) As String
        Dim costTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceCostTotal")
        Dim linesTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceLinesTotal")
        Dim invoiceCount As Integer = SafeInt(invoiceSummary, "InvoiceCount")
        Dim inventoryTotal As Decimal = SafeDecimal(qaidSummary, "InventoryAccountTotal")
        Dim qaidCount As Integer = SafeInt(qaidSummary, "QaidCount")
        Dim difference As Decimal = costTotal - inventoryTotal
        Dim issueCount As Integer = If(issueRows Is Nothing, 0, issueRows.Rows.Count)
        Dim orphanCount As Integer = If(orphanRows Is Nothing, 0, orphanRows.Rows.Count)

        Dim sb As New StringBuilder()
        sb.AppendLine(BuildInventoryCostTitle(draft, inventoryAccount))
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine("حساب المخزون: " & BuildAccountLabel(inventoryAccount))
        If draft IsNot Nothing AndAlso draft.SheetId > 0 Then sb.AppendLine("الدفتر: " & draft.SheetName)
        sb.AppendLine("وضع التحليل: قراءة فقط")
        sb.AppendLine("أساس التكلفة: ItemCost * Kmia من تفاصيل الفاتورة")
        sb.AppendLine("عدد الفواتير الفعالة: " & invoiceCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("إجمالي تكلفة الفواتير: " & FormatAmount(costTotal))
        sb.AppendLine("إجمالي سطور الفواتير للبيع/الشراء: " & FormatAmount(linesTotal))
        sb.AppendLine("إجمالي حركة حساب المخزون: " & FormatAmount(inventoryTotal))
        sb.AppendLine("الفرق: " & FormatAmount(difference))
        sb.AppendLine("عدد الفواتير التي بها خلل: " & issueCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("قيود مخزون بدون فاتورة: " & orphanCount.ToString(CultureInfo.InvariantCulture))
        If pdfAttached Then
            sb.AppendLine("تم إرفاق تقرير PDF بالتفاصيل.")
        ElseIf pdfFailed Then
            sb.AppendLine("تم حساب التقرير، لكن تعذر توليد PDF.")
        End If
        If invoiceCount = 0 AndAlso Math.Abs(inventoryTotal) <= 0.001D Then
            sb.AppendLine("لم أجد فواتير فعالة أو حركة على الحساب ضمن الفترة والفلاتر.")
        End If
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Builds the PDF with twelve columns: three summary rows, then cost issues, orphan qaids and
    ''' two fixed notes. Sections 2 and 3 get a placeholder row when empty.
    ''' </summary>
    Private Shared Function BuildInventoryCostPdfReport(
        chatId As Long,
        draft As SalesReconciliationDraft,
        range As VelratoPlanDateRange,
        inventoryAccount As VelratoEntityRef,
        invoiceSummary As DataRow,
        qaidSummary As DataRow,
        issueRows As DataTable,
        orphanRows As DataTable,
        logContext As SilaAiLogContext) As SilaGenericTableReport
        Dim costTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceCostTotal")
        Dim linesTotal As Decimal = SafeDecimal(invoiceSummary, "InvoiceLinesTotal")
        Dim invoiceCount As Integer = SafeInt(invoiceSummary, "InvoiceCount")
        Dim inventoryTotal As Decimal = SafeDecimal(qaidSummary, "InventoryAccountTotal")
        Dim qaidCount As Integer = SafeInt(qaidSummary, "QaidCount")
        Dim difference As Decimal = costTotal - inventoryTotal
        Dim title As String = BuildInventoryCostTitle(draft, inventoryAccount)

        Dim report As New SilaGenericTableReport With {
            .Title = title,
            .Caption = title,
            .FileName = "inventory_account_reconciliation_" & Date.Now.ToString("yyyyMMdd_HHmmssfff", CultureInfo.InvariantCulture) & ".pdf",
            .ExecutedAt = Date.Now,
            .SourceRowCount = (If(issueRows Is Nothing, 0, issueRows.Rows.Count)) + (If(orphanRows Is Nothing, 0, orphanRows.Rows.Count)) + 6,
            .SuppressFooter = True,
            .UseGrayHeader = True
        }

        report.MetadataLines.Add("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        report.MetadataLines.Add("حساب المخزون: " & BuildAccountLabel(inventoryAccount))
        Dim invoiceKindLabel As String = If(draft Is Nothing, "الفواتير", draft.InvoiceKindLabel)
        Dim sheetScopeLabel As String = If(draft IsNot Nothing AndAlso draft.SheetId > 0, draft.SheetName, "كل الدفاتر المسموحة من نفس النوع")
        report.MetadataLines.Add("دفاتر " & invoiceKindLabel & ": " & sheetScopeLabel)
        report.MetadataLines.Add("أساس التكلفة: SUM(ItemCost * Kmia) كما في FrmFatora.FatoraTotalCost")
        report.MetadataLines.Add("وضع التقرير: قراءة فقط")

        AddInventoryCostPdfColumns(report)
        ' The invoice count sits in the cost column, and the qaid count is written into the issue
        ' column text.
        AddInventoryCostPdfRow(report, "قسم 1: ملخص المطابقة", "عدد الفواتير الفعالة", "", "", "", "", "", invoiceCount.ToString(CultureInfo.InvariantCulture), "", "", "عدد قيود الحساب: " & qaidCount.ToString(CultureInfo.InvariantCulture), "")
        ' Only this row carries a verdict, based on the cost difference alone; the lines-total row
        ' below is marked as display only.
        AddInventoryCostPdfRow(report, "قسم 1: ملخص المطابقة", "إجمالي تكلفة الفواتير", "", "", "", "", "", FormatAmount(costTotal), FormatAmount(inventoryTotal), FormatAmount(difference), If(Math.Abs(difference) <= 0.001D, "لا يوجد فرق جوهري", "يوجد فرق يحتاج مراجعة"), "")
        AddInventoryCostPdfRow(report, "قسم 1: ملخص المطابقة", "إجمالي سطور الفواتير", "", "", "", "", "", FormatAmount(linesTotal), "", "", "للعرض فقط", "")

        If issueRows IsNot Nothing AndAlso issueRows.Rows.Count > 0 Then
            For Each row As DataRow In issueRows.Rows
                AddInventoryCostPdfRow(
                    report,
                    "قسم 2: فواتير تكلفة المخزون غير مطابقة",
                    SafeInt(row, "FatoraID").ToString(CultureInfo.InvariantCulture),
                    SafeString(row, "DocumentNo"),
                    FormatDate(SafeDate(row, "DocumentDate")),
                    SafeString(row, "SheetName"),
                    SafeString(row, "CustomerName"),
                    SafeInt(row, "QaidID").ToString(CultureInfo.InvariantCulture),
                    FormatAmount(SafeDecimal(row, "CostTotal")),
                    FormatAmount(SafeDecimal(row, "InventoryAccountAmount")),
                    FormatAmount(SafeDecimal(row, "Difference")),
                    SafeString(row, "IssueType"),
                    SafeString(row, "Recommendation"))
            Next
        Else
            AddInventoryCostPdfRow(report, "قسم 2: فواتير تكلفة المخزون غير مطابقة", "", "", "", "", "", "", "", "", "", "لا توجد فواتير تكلفة مخزون غير مطابقة", "")
        End If

        If orphanRows IsNot Nothing AndAlso orphanRows.Rows.Count > 0 Then
            For Each row As DataRow In orphanRows.Rows
                ' Orphan rows have no document number. The qaid id fills both id columns and the
                ' amount goes in the inventory column.
                AddInventoryCostPdfRow(
                    report,
                    "قسم 3: قيود على حساب المخزون بدون فاتورة",
                    SafeInt(row, "QaidID").ToString(CultureInfo.InvariantCulture),
                    "",
                    FormatDate(SafeDate(row, "DocumentDate")),
                    "",
                    SafeString(row, "QaidNote"),
                    SafeInt(row, "QaidID").ToString(CultureInfo.InvariantCulture),
                    "",
                    FormatAmount(SafeDecimal(row, "InventoryAccountAmount")),
                    "",
                    SafeString(row, "IssueType"),
                    "راجع مصدر القيد وربطه بالفواتير.")
            Next
        Else
            AddInventoryCostPdfRow(report, "قسم 3: قيود على حساب المخزون بدون فاتورة", "", "", "", "", "", "", "", "", "", "لا توجد قيود مشتبه بها", "")
        End If

        AddInventoryCostPdfRow(report, "قسم 4: توصيات", "1", "", "", "", "", "", "", "", "", "هذا التقرير لا يغير أي بيانات.", "")
        AddInventoryCostPdfRow(report, "قسم 4: توصيات", "2", "", "", "", "", "", "", "", "", "راجع تكلفة الأصناف وقيد الفاتورة قبل إعادة الاعتماد.", "")
        Return report
    End Function

    ''' <summary>
    ''' AddInventoryCostPdfRow's twelve cells follow this column order.
    ''' </summary>
    Private Shared Sub AddInventoryCostPdfColumns(report As SilaGenericTableReport)
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "SectionName", .Caption = "القسم", .Alignment = "right", .Width = 165})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "FatoraOrQaidId", .Caption = "FatoraID / QaidID", .Alignment = "center", .Width = 95})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "DocumentNo", .Caption = "رقم المستند", .Alignment = "center", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "DocumentDate", .Caption = "التاريخ", .Alignment = "center", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "SheetName", .Caption = "الدفتر", .Alignment = "right", .Width = 125})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "PartyName", .Caption = "الحساب / البيان", .Alignment = "right", .Width = 190})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "QaidID", .Caption = "QaidID", .Alignment = "center", .Width = 80})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "CostTotal", .Caption = "تكلفة الفاتورة", .Alignment = "right", .Width = 110})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "InventoryAmount", .Caption = "حركة حساب المخزون", .Alignment = "right", .Width = 125})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Difference", .Caption = "الفرق", .Alignment = "right", .Width = 95})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "IssueType", .Caption = "نوع الخلل", .Alignment = "right", .Width = 175})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Recommendation", .Caption = "توصية", .Alignment = "right", .Width = 230})
    End Sub

    ''' <summary>
    ''' A Nothing report is ignored, and Nothing arguments become empty cells.
    ''' </summary>
    Private Shared Sub AddInventoryCostPdfRow(report As SilaGenericTableReport, sectionName As String, fatoraOrQaidId As String, documentNo As String, documentDate As String, sheetName As String, partyName As String, qaidId As String, costTotal As String, inventoryAmount As String, difference As String, issueType As String, recommendation As String)
        If report Is Nothing Then Return
        report.Rows.Add(New SilaGenericTableRow With {
            .Cells = New List(Of String) From {
                If(sectionName, ""), If(fatoraOrQaidId, ""), If(documentNo, ""), If(documentDate, ""), If(sheetName, ""),
                If(partyName, ""), If(qaidId, ""), If(costTotal, ""), If(inventoryAmount, ""),
                If(difference, ""), If(issueType, ""), If(recommendation, "")
            }
        })
    End Sub

    ''' <summary>
    ''' The title falls back from the account label to the draft's account text and then to a fixed
    ''' inventory phrase, so it is never empty.
    ''' </summary>
    Private Shared Function BuildInventoryCostTitle(draft As SalesReconciliationDraft, account As VelratoEntityRef) As String
        Dim kind As String = If(draft Is Nothing OrElse String.IsNullOrWhiteSpace(draft.InvoiceKindLabel), "الفواتير", draft.InvoiceKindLabel)
        Dim accountLabel As String = BuildAccountLabel(account)
        If accountLabel = "" AndAlso draft IsNot Nothing Then accountLabel = draft.RevenueAccountText
        If accountLabel = "" Then accountLabel = "حساب المخزون"
        Return "مطابقة تكلفة " & kind & " مع " & accountLabel
    End Function

    ''' <summary>
    ''' Uses the same fallback chain as BuildInventoryCostTitle, ending in a generic account word.
    ''' </summary>
    Private Shared Function BuildReportTitle(draft As SalesReconciliationDraft, account As VelratoEntityRef) As String
        Dim kind As String = If(draft Is Nothing OrElse String.IsNullOrWhiteSpace(draft.InvoiceKindLabel), "الفواتير", draft.InvoiceKindLabel)
        Dim accountLabel As String = BuildAccountLabel(account)
        If accountLabel = "" AndAlso draft IsNot Nothing Then accountLabel = draft.RevenueAccountText
        If accountLabel = "" Then accountLabel = "الحساب"
        Return "مطابقة " & kind & " مع حساب " & accountLabel
    End Function

    ''' <summary>
    ''' Parameter order differs from cell order. The three optional currency values are written
    ''' before issueType and recommendation so the cells line up with AddPdfColumns. report must not
    ''' be Nothing here.
    ''' </summary>
    Private Shared Sub AddPdfRow(
        report As SilaGenericTableReport,
        sectionName As String,
        fatoraOrQaidId As String,
        documentNo As String,
        documentDate As String,
        sheetName As String,
        partyName As String,
        qaidId As String,
        statusText As String,
        invoiceNet As String,
        linesTotal As String,
        revenueAmount As String,
        difference As String,
        issueType As String,
        recommendation As String,
        Optional foreignNet As String = "",
        Optional currencyText As String = "",
        Optional exchangeRate As String = "")
        report.Rows.Add(New SilaGenericTableRow With {
            .Cells = New List(Of String) From {
                If(sectionName, ""), If(fatoraOrQaidId, ""), If(documentNo, ""), If(documentDate, ""), If(sheetName, ""),
                If(partyName, ""), If(qaidId, ""), If(statusText, ""), If(invoiceNet, ""), If(linesTotal, ""),
                If(revenueAmount, ""), If(difference, ""), If(foreignNet, ""), If(currencyText, ""), If(exchangeRate, ""),
                If(issueType, ""), If(recommendation, "")
            }
        })
    End Sub

    ''' <summary>
    ''' Example: Code '4101' with Name 'Sales' gives '4101 - Sales'; an account with only Id 7 gives
    ''' '#7'. With nothing set the result is empty, and the title builders replace that empty
    ''' result.
    ''' </summary>
    Private Shared Function BuildAccountLabel(account As VelratoEntityRef) As String
        If account Is Nothing Then Return ""
        Dim code As String = If(account.Code, "").Trim()
        Dim name As String = If(account.Name, "").Trim()
        If code <> "" AndAlso name <> "" Then Return code & " - " & name
        If name <> "" Then Return name
        If code <> "" Then Return code
        If account.Id.HasValue Then Return "#" & account.Id.Value.ToString(CultureInfo.InvariantCulture)
        Return ""
    End Function

    ''' <summary>
    ''' Reads the column as text in invariant culture and parses it back. A missing row, table or
    ''' column, a DBNull, or an unparsable value gives 0.
    ''' </summary>
    Private Shared Function SafeDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0D
        Dim value As Decimal = 0D
        Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Follows the same pattern for integers; a fractional value such as 12.5 fails
    ''' Integer.TryParse and yields 0.
    ''' </summary>
    Private Shared Function SafeInt(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Dim value As Integer = 0
        Integer.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' DBNull and missing columns give an empty string; other values are trimmed.
    ''' </summary>
    Private Shared Function SafeString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return ""
        Return Convert.ToString(row(columnName)).Trim()
    End Function

    ''' <summary>
    ''' Converts to text and parses back, both in the current culture. Failure yields Nothing, which
    ''' FormatDate prints as an empty cell.
    ''' </summary>
    Private Shared Function SafeDate(row As DataRow, columnName As String) As Date?
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return Nothing
        Dim value As Date
        If Date.TryParse(Convert.ToString(row(columnName)), value) Then Return value
        Return Nothing
    End Function

    ''' <summary>
    ''' Always three decimals with comma grouping; e.g. 1234.5 becomes '1,234.500' and -0.25 becomes
    ''' '-0.250'.
    ''' </summary>
    Private Shared Function FormatAmount(value As Decimal) As String
        Return value.ToString("#,##0.000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Formats as year-month-day without time; Nothing gives an empty string.
    ''' </summary>
    Private Shared Function FormatDate(value As Date?) As String
        If Not value.HasValue Then Return ""
        Return value.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Truncates to maxLength characters, and a non-positive maxLength returns the text unchanged.
    ''' Example: ('abcdef', 3) gives 'abc'.
    ''' </summary>
    Private Shared Function LeftSafe(value As String, maxLength As Integer) As String
        Dim text As String = If(value, "")
        If maxLength <= 0 OrElse text.Length <= maxLength Then Return text
        Return text.Substring(0, maxLength)
    End Function

    Private Const AmountTolerance As Decimal = 0.001D

    ''' <summary>
    ''' Request state that TryProcessMessage builds and BuildRevenueAccountPicker serialises with
    ''' Newtonsoft.Json into the pending session. The defaults describe the plain sales case, so
    ''' properties missing from stored JSON keep sales values after deserialising.
    ''' </summary>
    Private Class SalesReconciliationDraft
        Public Property UserText As String = ""
        Public Property RevenueAccountText As String = ""
        Public Property InvoiceDocumentKind As String = "sales"
        ''' <summary>
        ''' The document type used in SQL; zero or negative values are replaced by 1 when the
        ''' queries are built.
        ''' </summary>
        Public Property InvoiceDocumentType As Integer = 1
        Public Property InvoiceKindLabel As String = "فواتير المبيعات"
        ''' <summary>
        ''' The sign for BuildAccountMovementExpression: a negative value means ma minus da, and any
        ''' other value means da minus ma.
        ''' </summary>
        Public Property AccountMovementDirection As Integer = 1
        ''' <summary>
        ''' 'inventory_cost' (case-insensitive) selects the inventory path in BuildResultForDraft;
        ''' any other value runs the invoice-account path.
        ''' </summary>
        Public Property MatchMode As String = "invoice_account"
        ''' <summary>
        ''' Period bounds as text, empty when unknown. Both must be non-blank for the audit queries'
        ''' date-outside test to run.
        ''' </summary>
        Public Property FromDate As String = ""
        Public Property ToDate As String = ""
        ''' <summary>
        ''' 0 means no sheet filter; only TryResolveOptionalSalesSheet sets a positive value.
        ''' </summary>
        Public Property SheetId As Integer = 0
        Public Property SheetName As String = ""
    End Class
End Class
