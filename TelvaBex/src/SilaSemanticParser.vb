' Turns a user's question into a SilaQueryPlan using keyword lists and regular expressions.
' ParseAsync calls BuildFallbackPlan, which infers domain, action, detail level, measure and
' date-range kind, and fills entity text from the words that follow keywords. For account
' statements it then cleans the account text, resolves the date range and adds a currency filter.
' Currency detection and account-text cleanup both read currency names through LoadCurrencyNames,
' which queries the database on every call and yields an empty list when no connection string is
' set or the query fails. Helpers for pulling a JSON plan out of model output and for filling null
' plan collections sit beside this path.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaSemanticParser
    Private Const JsonRepairSystemPrompt As String =
        "You repair malformed SILA query plan JSON. Return JSON only. No SQL. No explanation."

    ''' <summary>
    ''' The private constructor blocks instances, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Cuts the outermost braces out of the raw text, then deserializes them; returns Nothing when
    ''' nothing was extracted or when both parse attempts throw. Only the first attempt backfills
    ''' UserText from userText; the JToken attempt returns the converted object as it is.
    ''' </summary>
    Private Shared Function TryParsePlan(rawText As String, userText As String) As SilaQueryPlan
        Dim jsonText As String = ExtractJsonObject(rawText)
        If jsonText = "" Then Return Nothing

        Try
            Dim obj = JsonConvert.DeserializeObject(Of SilaQueryPlan)(jsonText)
            If obj Is Nothing Then Return Nothing
            If String.IsNullOrWhiteSpace(obj.UserText) Then obj.UserText = If(userText, "")
            Return obj
        Catch
            ' The second attempt parses generically and rejects any top-level token that is not an
            ' object before converting.
            Try
                Dim tok = JToken.Parse(jsonText)
                If tok Is Nothing OrElse tok.Type <> JTokenType.Object Then Return Nothing
                Return tok.ToObject(Of SilaQueryPlan)()
            Catch
                Return Nothing
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Replaces a null plan, and each null collection or sub-object, with an empty instance so
    ''' later code can iterate without null checks. Domain, Action and Measure are left as they are.
    ''' </summary>
    Private Shared Function ApplySafeDefaults(plan As SilaQueryPlan, context As SilaAiRequestContext) As SilaQueryPlan
        If plan Is Nothing Then plan = New SilaQueryPlan()
        ' The nested If covers both a null context and a null context.UserText, so UserText ends
        ' up as "" rather than Nothing.
        If String.IsNullOrWhiteSpace(plan.UserText) Then plan.UserText = If(If(context Is Nothing, "", context.UserText), "")
        If String.IsNullOrWhiteSpace(plan.IntentType) Then plan.IntentType = "query"
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        If plan.DateRange Is Nothing Then plan.DateRange = New VelratoPlanDateRange()
        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        If plan.GroupBy Is Nothing Then plan.GroupBy = New List(Of String)()
        If plan.Sort Is Nothing Then plan.Sort = New List(Of VelratoPlanSort)()
        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()
        If plan.Ambiguities Is Nothing Then plan.Ambiguities = New List(Of VelratoPlanAmbiguity)()
        Return plan
    End Function

    ''' <summary>
    ''' Order matters here: Domain and Action are set first, DetailLevel is derived from Action, and
    ''' all three feed InferMetric. Entities are filled before the domain-specific checks and the
    ''' statement recovery, which read them.
    ''' </summary>
    Private Shared Function BuildFallbackPlan(context As SilaAiRequestContext,
                                              Optional logContext As SilaAiLogContext = Nothing) As SilaQueryPlan
        Dim userText As String = If(context Is Nothing, "", context.UserText)
        userText = If(userText, "")
        Dim plan As New SilaQueryPlan() With {
            .UserText = userText,
            .Domain = VelratoDomainCatalog.InferDomainFromText(userText),
            .Action = InferActionFromText(userText)
        }
        ' Example: Action "statement" gives DetailLevel "detail", while "count" or "lookup" gives
        ' "summary".
        plan.DetailLevel = If(plan.Action = "detail" OrElse
                              plan.Action = "movement" OrElse
                              plan.Action = "statement", "detail", "summary")
        plan.Measure = VelratoBusinessMetricsCatalog.InferMetric(plan.Domain, plan.Action, userText, plan.DetailLevel)
        plan.DateRange.Kind = InferDateRangeKind(userText)

        ' Runs before the items case, so a barcode already taken here (which needs a barcode
        ' keyword) blocks the looser keyword-free match below.
        PopulateFallbackEntities(plan, userText)
        Select Case plan.Domain
            Case "items"
                ' In the items domain, any run of 6 to 20 digits that has no digit on either side
                ' is taken as the barcode, with no keyword needed. Digits are made Western first
                ' so other numeral forms match. A 5-digit or a 25-digit run yields nothing,
                ' because the lookarounds stop a partial match inside a longer run.
                If Not plan.Entities.Barcode.HasUserValue AndAlso Regex.IsMatch(VelratoCanonicalTerms.NormalizeDigitsToWestern(userText), "(?<!\d)\d{6,20}(?!\d)") Then
                    plan.Entities.Barcode.Text = Regex.Match(VelratoCanonicalTerms.NormalizeDigitsToWestern(userText), "(?<!\d)\d{6,20}(?!\d)").Value
                End If
            Case "accounts"
                If plan.Measure = "account_statement" OrElse plan.Measure = "account_balance" Then
                    ' Statement and balance measures flag "account" for resolution; the Contains
                    ' check keeps the flag from being added twice.
                    If Not plan.NeedsResolution.Contains("account") Then plan.NeedsResolution.Add("account")
                End If
        End Select
        ' Called for every domain; the method itself returns early unless the domain is accounts.
        RecoverFallbackStatementScope(plan, userText, logContext)

        ' A fixed confidence marks the plan as heuristic, not model-produced.
        plan.Confidence = 0.35D
        Return plan
    End Function

    ''' <summary>
    ''' Keyword groups are tested in a fixed order and the first hit wins, so text holding both a
    ''' count word and a statement phrase becomes "count". Text that matches no group, including
    ''' empty text, falls through to "lookup".
    ''' </summary>
    Private Shared Function InferActionFromText(userText As String) As String
        Dim value As String = If(userText, "")
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"عدد", "كم"}) Then Return "count"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"كشف حساب", "بيان حساب"}) Then Return "statement"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"حركة", "تحرك"}) Then Return "movement"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"اجمالي", "إجمالي", "مجموع", "قيمة"}) Then Return "aggregate"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"اكبر", "أكبر", "اعلى", "أعلى", "top"}) Then Return "ranking"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"تفصيل", "تفاصيل", "بنود"}) Then Return "detail"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"رصيد", "صافي"}) Then Return "balance"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"اعرض", "هات", "اعطني", "أعطني", "قائمة"}) Then Return "list"
        Return "lookup"
    End Function

    ''' <summary>
    ''' Same first-match order: relative phrases are checked before the numeric pattern. "custom" is
    ''' returned only for three digit groups of 1–4, 1–2 and 1–4 digits joined by slash, dash or
    ''' dot, with digits normalized first.
    ''' </summary>
    Private Shared Function InferDateRangeKind(userText As String) As String
        Dim value As String = If(userText, "")
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"اليوم", "هذا اليوم"}) Then Return "today"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"امس", "أمس"}) Then Return "yesterday"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"هذا الاسبوع", "هذا الأسبوع", "الاسبوع الحالي", "الأسبوع الحالي"}) Then Return "this_week"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"الاسبوع الماضي", "الأسبوع الماضي", "الاسبوع السابق", "الأسبوع السابق"}) Then Return "last_week"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"هذا الشهر", "الشهر الحالي"}) Then Return "this_month"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"الشهر الماضي", "الشهر السابق"}) Then Return "last_month"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"هذه السنه", "هذه السنة", "هذا العام", "السنة الحالية"}) Then Return "this_year"
        If VelratoCanonicalTerms.ContainsAny(value, New String() {"السنه الماضيه", "السنة الماضية", "السنه السابقه", "السنة السابقة", "العام الماضي", "العام السابق"}) Then Return "last_year"
        If Regex.IsMatch(VelratoCanonicalTerms.NormalizeDigitsToWestern(value), "\d{1,4}[\/\-\.]\d{1,2}[\/\-\.]\d{1,4}") Then Return "custom"
        Return "none"
    End Function

    ''' <summary>
    ''' Each entity's text comes from the words after its keyword list and is then cleaned. An
    ''' entity is set only when the cleaned text is non-empty, so existing values are never blanked.
    ''' </summary>
    Private Shared Sub PopulateFallbackEntities(plan As SilaQueryPlan, userText As String)
        If plan Is Nothing Then Exit Sub
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()

        Dim itemText As String = VelratoCanonicalTerms.ExtractTextAfterKeywords(userText, New String() {"الصنف", "صنف", "المنتج", "منتج", "المادة", "مادة", "الباركود", "باركود"})
        ' True selects the item-only step that drops a trailing store clause, so a store name does
        ' not leak into the item text.
        itemText = CleanFallbackMovementEntityText(itemText, True)
        If itemText <> "" Then
            plan.Entities.Item.Text = itemText
        End If

        Dim storeText As String = CleanFallbackMovementEntityText(VelratoCanonicalTerms.ExtractTextAfterKeywords(userText, New String() {"المخزن", "مخزن", "المستودع", "مستودع"}), False)
        If storeText <> "" Then
            plan.Entities.Store.Text = storeText
        End If

        Dim accountText As String = CleanFallbackStatementAccountText(VelratoCanonicalTerms.ExtractTextAfterKeywords(userText, New String() {"الحساب", "حساب", "العميل", "عميل", "المورد", "مورد"}))
        If accountText <> "" Then
            plan.Entities.Account.Text = accountText
            ' The same cleaned text goes to both Account and Customer, because the keyword list
            ' mixes account, customer and supplier words.
            plan.Entities.Customer.Text = accountText
        End If

        ' Unlike the items-domain rule, this requires an explicit barcode keyword next to the 6–20
        ' digit run.
        If Regex.IsMatch(VelratoCanonicalTerms.NormalizeDigitsToWestern(userText), "(?<!\d)\d{6,20}(?!\d)") AndAlso
           VelratoCanonicalTerms.ContainsAny(userText, New String() {"باركود", "barcode"}) Then
            plan.Entities.Barcode.Text = Regex.Match(VelratoCanonicalTerms.NormalizeDigitsToWestern(userText), "(?<!\d)\d{6,20}(?!\d)").Value
        End If
    End Sub

    ''' <summary>
    ''' Steps run in order: collapse whitespace, drop a cost-center clause, cut at the first
    ''' connector, drop trailing date words and cost words, apply item or store rules, then trim
    ''' punctuation. From the cost-center step on, the text is the NormalizeArabic form, so the
    ''' result may differ in letter forms from the user's input.
    ''' </summary>
    Private Shared Function CleanFallbackMovementEntityText(value As String, isItemText As Boolean) As String
        Dim result As String = If(value, "").Trim()
        If result = "" Then Return ""

        result = Regex.Replace(result, "\s+", " ").Trim()

        ' Cost-center grouping is an output option, not an item/store scope.
        result = StripFallbackCostCenterSegment(result)
        ' Cuts from the first space-delimited connector to the end, so "X from A to B" keeps only
        ' X. The spaces required on both sides stop cuts inside longer words.
        result = Regex.Replace(result, "\s+(من|الى|إلى|لغاية|حتى|خلال)\s+.*$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        result = Regex.Replace(result, "\s+(هذا الشهر|الشهر الحالي|اليوم|امس|أمس)\s*$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

        Dim costTailPattern As String =
            "\s+(مع\s+)?(التكلفة|التكلفه|تكلفة|تكلفه|الكلفة|الكلفه|كلفة|كلفه|سعر التكلفة|سعر التكلفه|بالكلفة|بالكلفه|بالتكلفة|بالتكلفه)\s*$"
        result = Regex.Replace(result, costTailPattern, "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()

        If isItemText Then
            ' Removes a store clause and everything after it. If what remains still begins with a
            ' store phrase, or is only the bare preposition, the keyword captured no item, so ""
            ' is returned.
            result = Regex.Replace(result, "\s+(في|داخل|ب)?\s*(المخزن|مخزن|المستودع|مستودع)\s+.*$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
            Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(result).Trim()
            If normalized.StartsWith("في المخزن", StringComparison.OrdinalIgnoreCase) OrElse
               normalized.StartsWith("داخل المخزن", StringComparison.OrdinalIgnoreCase) OrElse
               normalized.StartsWith("بالمخزن", StringComparison.OrdinalIgnoreCase) OrElse
               normalized = "في" Then
                Return ""
            End If
        Else
            ' Store text only loses a leading preposition, so the store name itself stays.
            result = Regex.Replace(result, "^(في|داخل)\s+", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        End If

        ' Trims colon, Arabic comma and dash left over at the edges after the cuts.
        Return result.Trim(":"c, "،"c, "-"c).Trim()
    End Function

    ''' <summary>
    ''' Matching runs on NormalizeArabic output, not raw text. Each pattern cuts from the
    ''' cost-center phrase to the end only when at least one more word follows it, so a bare phrase
    ''' at the very end stays. Cuts are replaced by a space and then whitespace is collapsed.
    ''' </summary>
    Private Shared Function StripFallbackCostCenterSegment(value As String) As String
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(value, ""))
        If normalized = "" Then Return ""

        normalized = Regex.Replace(
            normalized,
            "\s*(?:حسب\s+|ل|ب|على\s+)?مركز\s+(?:ال)?(?:تكلفه|كلفه)\s+.+$",
            " ",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalized = Regex.Replace(
            normalized,
            "\s*(?:حسب\s+|ل|ب|على\s+)?مراكز\s+(?:ال)?(?:تكلفه|كلفه)\s+.+$",
            " ",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        normalized = Regex.Replace(
            normalized,
            "\s*cost\s*center\s+.+$",
            " ",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        Return Regex.Replace(normalized, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Acts only on accounts-domain plans that look like a statement: a statement or movement
    ''' action, the account_statement measure, or a statement phrase in the text. It makes sure the
    ''' objects it writes to exist, cleans or recovers the account text, resolves dates and adds a
    ''' currency filter.
    ''' </summary>
    Private Shared Sub RecoverFallbackStatementScope(plan As SilaQueryPlan, userText As String, logContext As SilaAiLogContext)
        If plan Is Nothing Then Exit Sub

        Dim domainText As String = If(plan.Domain, "").Trim().ToLowerInvariant()
        Dim actionText As String = If(plan.Action, "").Trim().ToLowerInvariant()
        Dim measureText As String = If(plan.Measure, "").Trim().ToLowerInvariant()
        If domainText <> "accounts" Then Exit Sub
        If actionText <> "statement" AndAlso actionText <> "movement" AndAlso
           measureText <> "account_statement" AndAlso
           Not VelratoCanonicalTerms.ContainsAny(userText, New String() {"كشف حساب", "بيان حساب", "حركة حساب"}) Then
            Exit Sub
        End If

        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        If plan.Entities.Account Is Nothing Then plan.Entities.Account = New VelratoEntityRef("account")
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        If plan.DateRange Is Nothing Then plan.DateRange = New VelratoPlanDateRange()

        If plan.Entities.Account.HasUserValue Then
            Dim rawAccountText As String = FirstStatementEntityValue(plan.Entities.Account)
            Dim cleanedAccountText As String = CleanFallbackStatementAccountText(rawAccountText)
            ' Text is replaced only when cleaning gives a non-empty, different value. If cleaning
            ' would wipe it out, for example text that was only a currency name, the original
            ' stays. Name is cleared so an old name cannot outrank the cleaned Text.
            If cleanedAccountText <> "" AndAlso Not String.Equals(cleanedAccountText, rawAccountText, StringComparison.Ordinal) Then
                plan.Entities.Account.Text = cleanedAccountText
                plan.Entities.Account.Name = ""
            End If
        End If
        If Not plan.Entities.Account.HasUserValue Then
            ' Recovery adds the multi-word statement phrases to the keyword list, so the name that
            ' follows them can still be captured.
            Dim accountText As String = VelratoCanonicalTerms.ExtractTextAfterKeywords(userText, New String() {"كشف حساب", "بيان حساب", "حركة حساب", "الحساب", "حساب", "العميل", "عميل", "المورد", "مورد"})
            accountText = CleanFallbackStatementAccountText(accountText)
            If accountText <> "" Then plan.Entities.Account.Text = accountText
        End If

        ' A null result from the resolver keeps the existing DateRange instead of removing it.
        Dim resolvedDateRange As VelratoPlanDateRange = SilaDateRangeResolver.Resolve(userText, plan.DateRange, logContext)
        If resolvedDateRange IsNot Nothing Then plan.DateRange = resolvedDateRange

        Dim currencyFilter As VelratoPlanFilter = Nothing
        ' EnsureFallbackFilter skips the add when an equal currency filter already exists.
        If TryDetectStatementCurrencyFilter(userText, currencyFilter) Then
            EnsureFallbackFilter(plan, currencyFilter)
        End If
    End Sub

    ''' <summary>
    ''' Works in three stages and returns on the first success: an explicit id phrase, then the
    ''' longest currency name found in the text, then a fixed alias list. Example: "curr_id=3" gives
    ''' the filter currency_id = "3" without touching the database.
    ''' </summary>
    Public Shared Function TryDetectStatementCurrencyFilter(userText As String, ByRef filterItem As VelratoPlanFilter) As Boolean
        filterItem = Nothing
        Dim text As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, ""))
        If text = "" Then Return False

        ' The first pattern accepts currid, curr_id, currency id and similar forms, each with an
        ' optional ":" or "=" before the number.
        Dim idPatterns As String() = {
            "(?i)\bcurr(?:ency)?\s*_?id\s*[:=]?\s*(\d+)\b",
            "رقم\s+العملة\s*[:=]?\s*(\d+)",
            "معرف\s+العملة\s*[:=]?\s*(\d+)",
            "id\s+العملة\s*[:=]?\s*(\d+)"
        }
        For Each pattern As String In idPatterns
            Dim idMatch As Match = Regex.Match(text, pattern, RegexOptions.IgnoreCase)
            If idMatch.Success Then
                filterItem = New VelratoPlanFilter() With {
                    .Field = "currency_id",
                    .Operator = "=",
                    .Value = idMatch.Groups(1).Value
                }
                Return True
            End If
        Next

        Dim normalizedText As String = VelratoCanonicalTerms.NormalizeArabic(text).ToLowerInvariant()
        ' Database names are compared after NormalizeArabic and lowercasing. If the list is empty,
        ' both later stages find nothing and False is returned.
        Dim currencyRows As List(Of KeyValuePair(Of Long, String)) = LoadCurrencyNames()
        Dim bestCurrencyId As Long = 0
        Dim bestName As String = ""
        For Each entry As KeyValuePair(Of Long, String) In currencyRows
            Dim normalizedName As String = VelratoCanonicalTerms.NormalizeArabic(entry.Value).Trim().ToLowerInvariant()
            If normalizedName = "" OrElse normalizedName.Length < 2 Then Continue For
            ' The strict ">" makes the longest contained name win. On equal lengths the first row
            ' seen is kept, and rows come ordered by name length descending and then CurrID
            ' ascending. Names shorter than two characters are skipped to avoid matches on single
            ' letters.
            If normalizedText.Contains(normalizedName) AndAlso normalizedName.Length > bestName.Length Then
                bestCurrencyId = entry.Key
                bestName = normalizedName
            End If
        Next

        If bestCurrencyId > 0 Then
            filterItem = New VelratoPlanFilter() With {
                .Field = "currency_id",
                .Operator = "=",
                .Value = bestCurrencyId.ToString(CultureInfo.InvariantCulture)
            }
            Return True
        End If

        Return TryDetectCurrencyAlias(normalizedText, currencyRows, filterItem)
    End Function

    ''' <summary>
    ''' For each alias group found in the text, takes the first currency row whose normalized name
    ''' contains that group's key. Since rows come longest name first, the longest such name wins. A
    ''' group found in the text with no matching row moves on to the next group.
    ''' </summary>
    Private Shared Function TryDetectCurrencyAlias(normalizedText As String,
                                                   currencyRows As List(Of KeyValuePair(Of Long, String)),
                                                   ByRef filterItem As VelratoPlanFilter) As Boolean
        filterItem = Nothing
        If String.IsNullOrWhiteSpace(normalizedText) OrElse currencyRows Is Nothing Then Return False

        Dim aliases As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
            {"دينار", New String() {"دينار", "دنانير"}},
            {"دولار", New String() {"دولار", "دولارات"}},
            {"يوان", New String() {"يوان"}}
        }

        For Each aliasEntry As KeyValuePair(Of String, String()) In aliases
            If VelratoCanonicalTerms.ContainsAny(normalizedText, aliasEntry.Value) Then
                For Each currencyEntry As KeyValuePair(Of Long, String) In currencyRows
                    If VelratoCanonicalTerms.NormalizeArabic(currencyEntry.Value).Trim().ToLowerInvariant().Contains(VelratoCanonicalTerms.NormalizeArabic(aliasEntry.Key).ToLowerInvariant()) Then
                        filterItem = New VelratoPlanFilter() With {
                            .Field = "currency_id",
                            .Operator = "=",
                            .Value = currencyEntry.Key.ToString(CultureInfo.InvariantCulture)
                        }
                        Return True
                    End If
                Next
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Treats a filter as a duplicate when field, operator and value all match, ignoring case, with
    ''' a null operator read as "=" and a null field or value as "". Returns whether the filter was
    ''' added.
    ''' </summary>
    Private Shared Function EnsureFallbackFilter(plan As SilaQueryPlan, filterItem As VelratoPlanFilter) As Boolean
        If plan Is Nothing OrElse filterItem Is Nothing Then Return False
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()

        For Each existing As VelratoPlanFilter In plan.Filters
            If existing Is Nothing Then Continue For
            If String.Equals(If(existing.Field, ""), If(filterItem.Field, ""), StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(If(existing.Operator, "="), If(filterItem.Operator, "="), StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(If(existing.Value, ""), If(filterItem.Value, ""), StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
        Next

        plan.Filters.Add(filterItem)
        Return True
    End Function

    ''' <summary>
    ''' Precedence is Text, then Name, then Code, each trimmed; all blank gives "".
    ''' </summary>
    Private Shared Function FirstStatementEntityValue(entityRef As VelratoEntityRef) As String
        If entityRef Is Nothing Then Return ""
        If Not String.IsNullOrWhiteSpace(entityRef.Text) Then Return entityRef.Text.Trim()
        If Not String.IsNullOrWhiteSpace(entityRef.Name) Then Return entityRef.Name.Trim()
        If Not String.IsNullOrWhiteSpace(entityRef.Code) Then Return entityRef.Code.Trim()
        Return ""
    End Function

    ''' <summary>
    ''' Removes date expressions, explicit currency-id phrases, every database currency name (with
    ''' an optional currency-word prefix) and common aliases, then collapses whitespace and trims
    ''' punctuation. In VB a Nothing string equals "", so a null from StripDateExpressions also
    ''' returns early, before any database query.
    ''' </summary>
    Private Shared Function CleanFallbackStatementAccountText(value As String) As String
        Dim result As String = SilaDateRangeResolver.StripDateExpressions(value)
        If result = "" Then Return ""

        result = Regex.Replace(result, "(?i)\bcurr(?:ency)?\s*_?id\s*[:=]?\s*\d+\b", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        result = Regex.Replace(result, "(?:رقم\s+العملة|معرف\s+العملة|id\s+العملة)\s*[:=]?\s*\d+", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        For Each currencyEntry As KeyValuePair(Of Long, String) In LoadCurrencyNames()
            Dim currencyName As String = If(currencyEntry.Value, "").Trim()
            If currencyName = "" Then Continue For
            ' Regex.Escape makes names containing dots or parentheses match literally. The
            ' lookahead leaves the following delimiter in place. Because rows come longest first,
            ' a long name is removed before a shorter name it contains.
            result = Regex.Replace(result,
                                   "(?:^|\s)?(?:بعملة|بالعملة|عملة|بال|ب)?\s*" & Regex.Escape(currencyName) & "(?=\s|$|[،,.:؛])",
                                   " ",
                                   RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Next

        result = StripCommonCurrencyAliases(result)
        result = Regex.Replace(result, "\s+", " ").Trim()
        Return result.Trim(" "c, ":"c, "-"c, "،"c, ","c)
    End Function

    ''' <summary>
    ''' Public entry point to the same account-text cleanup, for callers outside this class.
    ''' </summary>
    Public Shared Function CleanStatementAccountScopeText(value As String) As String
        Return CleanFallbackStatementAccountText(value)
    End Function

    ''' <summary>
    ''' Runs the extended list first and then this shorter list. This second pass also takes the
    ''' trailing space or end of string, which clears leftovers the lookahead version kept.
    ''' </summary>
    Private Shared Function StripCommonCurrencyAliases(value As String) As String
        Dim result As String = If(value, "")
        result = StripExtendedCurrencyAliases(result)
        For Each alias_text As String In New String() {"الدينار", "دينار", "الدولار", "دولار", "اليوان", "يوان"}
            result = Regex.Replace(result,
                                   "(?:^|\s)(?:ب|بال|عملة\s+)?" & Regex.Escape(alias_text) & "(?:\s|$)",
                                   " ",
                                   RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Next
        Return result
    End Function

    Private Shared Function StripExtendedCurrencyAliases(value As String) As String
        Dim result As String = If(value, "")
        ' The bare currency word is listed before its two-word form, so the bare word is usually
        ' removed first and leaves the adjective behind; the next two lines clear such leftovers
        ' at the end of the text.
        For Each alias_text As String In New String() {
            "الدينار", "دينار", "الدولار", "دولار", "دولار امريكي", "دولار أمريكي",
            "اليوان", "يوان", "الدينار الليبي", "دينار ليبي", "اليوان الصيني", "يوان صيني"
        }
            result = Regex.Replace(result,
                                   "(?:^|\s)(?:بعملة|بالعملة|عملة|بال|ب)?\s*" & Regex.Escape(alias_text) & "(?=\s|$|[،,.:؛])",
                                   " ",
                                   RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Next
        ' Drops a currency-word prefix left dangling at the end after the name that followed it
        ' was removed.
        result = Regex.Replace(result, "(?:بعملة|بالعملة|عملة)\s*$", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Drops a nationality adjective left at the end once its currency word is gone.
        result = Regex.Replace(result, "(?:^|\s)(?:امريكي|أمريكي|ليبي|صيني)\s*$", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Return result
    End Function

    ''' <summary>
    ''' Rows marked deleted, and rows with a zero id or a blank name, are excluded. The order is
    ''' longest name first, which the matching and removal code above depends on. Any exception is
    ''' swallowed, and rows read before the failure are still returned.
    ''' </summary>
    Private Shared Function LoadCurrencyNames() As List(Of KeyValuePair(Of Long, String))
        Dim rows As New List(Of KeyValuePair(Of Long, String))()
        Dim connectionString As String = SilaSchemaCatalog.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then Return rows

        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Dim sql As String =
                    "SELECT CAST(CurrID AS bigint) AS CurrID, CONVERT(nvarchar(200), CurrName) AS CurrName " &
                    "FROM TblCurrency WHERE ISNULL(Del, 0) <> 1 AND ISNULL(CurrID, 0) > 0 AND ISNULL(CurrName, N'') <> N'' " &
                    "ORDER BY LEN(CONVERT(nvarchar(200), CurrName)) DESC, CurrID ASC"
                Using cmd As New SqlCommand(sql, conn)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            Dim currencyId As Long = 0
                            ' An id that fails to parse stays 0, and the check below skips that
                            ' row.
                            Long.TryParse(Convert.ToString(dr("CurrID"), CultureInfo.InvariantCulture), currencyId)
                            Dim currencyName As String = Convert.ToString(dr("CurrName"), CultureInfo.InvariantCulture)
                            If currencyId > 0 AndAlso Not String.IsNullOrWhiteSpace(currencyName) Then
                                rows.Add(New KeyValuePair(Of Long, String)(currencyId, currencyName))
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch
            ' Currency grounding is helpful, but the statement should still proceed without it.
        End Try

        Return rows
    End Function

    ''' <summary>
    ''' Returns "" for empty replies and for ERR:, TIMEOUT: and BUSY: status replies. Otherwise it
    ''' strips a code fence and returns the span from the first "{" to the last "}". Example: 'Here:
    ''' {"a":1} done' gives {"a":1}. Two separate objects give a span that is not valid JSON, so the
    ''' later parse fails.
    ''' </summary>
    Private Shared Function ExtractJsonObject(rawText As String) As String
        Dim text As String = If(rawText, "").Trim()
        If text = "" Then Return ""
        If text.StartsWith("ERR:", StringComparison.OrdinalIgnoreCase) OrElse
           text.StartsWith("TIMEOUT:", StringComparison.OrdinalIgnoreCase) OrElse
           text.StartsWith("BUSY:", StringComparison.OrdinalIgnoreCase) Then Return ""

        text = Regex.Replace(text, "^\s*```(?:json)?\s*", "", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "\s*```\s*$", "", RegexOptions.IgnoreCase)

        Dim startIndex As Integer = text.IndexOf("{"c)
        Dim endIndex As Integer = text.LastIndexOf("}"c)
        If startIndex >= 0 AndAlso endIndex > startIndex Then
            Return text.Substring(startIndex, endIndex - startIndex + 1)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' A null context becomes an empty one, so the fallback sees empty text. The "parse" stage is
    ''' marked before any work. The plan is built synchronously and wrapped in a finished task, so
    ''' the await never yields.
    ''' </summary>
    Public Shared Async Function ParseAsync(context As SilaAiRequestContext,
                                            Optional logContext As SilaAiLogContext = Nothing) As Task(Of SilaQueryPlan)
        If context Is Nothing Then context = New SilaAiRequestContext()
        SilaAiRuntimeLogger.MarkStage(logContext, "parse")
        Return Await Task.FromResult(BuildFallbackPlan(context, logContext)).ConfigureAwait(False)
    End Function
End Class
