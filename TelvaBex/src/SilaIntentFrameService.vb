' Turns a user's free-text request, written mostly in Arabic, into an intent frame. It normalizes
' the text and tests it against fixed keyword and regular-expression rules, and for item queries
' it also builds a query plan. BuildAsync normalizes the text, writes it back onto the request
' context, and passes it to BuildDeterministicFrame. That method tries the Looks-like predicates
' in a fixed order and hands the first hit to its builder. The item builders pull search text, an
' item id or a balance filter out of the normalized text and fill both the frame and a
' SilaQueryPlan, while the write intents get only a frame.
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaIntentFrameService
    ''' <summary>
    ''' The private constructor prevents instances, so every member is reached through the class
    ''' name and no state is kept between calls.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Const MinimumConfidence As Decimal = 0.75D

    ''' <summary>
    ''' Rewrites the text into the single form the detection and extraction rules below are written
    ''' against, so any new keyword rule must be written in this normalized form.
    ''' </summary>
    Public Shared Function NormalizeIntentText(ByVal text As String) As String
        ' Null becomes an empty string. The text then passes through the Arabic normalization,
        ' lowercasing and trimming, and digit conversion, so later numeric regexes only need to
        ' match ASCII digits.
        Dim clean As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant().Trim())
        ' Collapses every whitespace run to one space, which the single-space phrases matched
        ' further down depend on.
        clean = Regex.Replace(clean, "\s+", " ").Trim()
        ' Each of these three rewrites touches only a whole space-delimited token. An existing
        ' word that already begins with the extra letter is left alone, because that letter, not a
        ' space or the start, comes before the matched part.
        clean = Regex.Replace(clean, "(^|\s)صيدها(?=\s|$)", "$1رصيدها", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        clean = Regex.Replace(clean, "(^|\s)صيده(?=\s|$)", "$1رصيده", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        clean = Regex.Replace(clean, "(^|\s)صيد(?=\s|$)", "$1رصيد", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Joins the spaced or unspaced Arabic spelling into one English token, so that
        ' ExtractItemSearchText can short-circuit on "laptop".
        clean = Regex.Replace(clean, "لاب\s*توب", "laptop", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Folds the remaining spellings into "laptop". Any "notebook" in the text also becomes
        ' "laptop".
        clean = clean.Replace("لابتوب", "laptop").Replace("labtop", "laptop").Replace("notebook", "laptop")
        ' Replaces the spelled-out word for zero after each comparison phrase with the digit 0,
        ' and folds the hamza and "more than" variants into fewer forms. TryExtractBalanceFilter
        ' needs this because it only captures digits.
        clean = clean.Replace("اكبر من صفر", "اكبر من 0").Replace("أكبر من صفر", "اكبر من 0").Replace("اكثر من صفر", "اكبر من 0").Replace("أكثر من صفر", "اكبر من 0").Replace("اصغر من صفر", "اصغر من 0").Replace("أصغر من صفر", "اصغر من 0").Replace("اقل من صفر", "اقل من 0").Replace("أقل من صفر", "اقل من 0")
        ' Rewrites a quantity written with x, ×, * or / as a token, the word for count, then the
        ' number. For example "laptop x 3" becomes "laptop عدد 3" and "سكر*2.5" becomes "سكر عدد
        ' 2.5".
        clean = Regex.Replace(clean, "(\S+)\s*[xX×*/]\s*(\d+(?:\.\d+)?)", "$1 عدد $2", RegexOptions.CultureInvariant)
        Return clean
    End Function

    ''' <summary>
    ''' Entry point: returns a failure result for a null context, otherwise the deterministic frame
    ''' when a rule matches, or a failure result when none does.
    ''' </summary>
    Public Shared Async Function BuildAsync(ByVal context As SilaAiRequestContext, ByVal logContext As SilaAiLogContext, Optional ByVal allowAi As Boolean = True) As Task(Of SilaIntentFrameBuildResult)
        Dim deterministicResult As SilaIntentFrameBuildResult
        If context Is Nothing Then
            Return New SilaIntentFrameBuildResult() With {
                .FailureReason = "missing_context"
            }
        End If

        ' The raw text is trimmed but otherwise kept for the frame's RawText, and only the
        ' normalized copy drives detection.
        Dim rawText As String = If(context.UserText, "").Trim()
        Dim normalizedText As String = NormalizeIntentText(rawText)
        ' Mutates the caller's context, so code holding the same context can read the normalized
        ' text after this call.
        context.NormalizedText = normalizedText

        ' A result with a null Frame counts the same as no match.
        deterministicResult = BuildDeterministicFrame(rawText, normalizedText, logContext)
        If deterministicResult IsNot Nothing AndAlso deterministicResult.Frame IsNot Nothing Then
            deterministicResult.UsedDeterministic = True
            ' ShouldUseRoute is true only when the route registry knows the chosen intent key.
            ' Frames for unknown keys are still returned, just flagged.
            deterministicResult.ShouldUseRoute = VelratoRouteRegistry.IsKnownRoute(deterministicResult.Frame.IntentKey)
            LogFrame(logContext, deterministicResult, "deterministic")
            Return deterministicResult
        End If

        ' Reached when no rule fired, and the result carries no frame or plan.
        Return Await Task.FromResult(New SilaIntentFrameBuildResult() With {
            .FailureReason = "no_deterministic_frame"
        }).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' First match wins, so the order of these checks decides overlaps. For example "تفاصيل الصنف
    ''' 15 ورصيده" passes both the id check and the list check because "ورصيده" contains the balance
    ''' word, and the earlier id check makes it a lookup. The confidence for each rule is a fixed
    ''' constant.
    ''' </summary>
    Private Shared Function BuildDeterministicFrame(ByVal rawText As String, ByVal normalizedText As String, ByVal logContext As SilaAiLogContext) As SilaIntentFrameBuildResult
        If LooksLikeItemMovement(normalizedText) Then Return BuildItemMovementFrame(rawText, normalizedText)
        If LooksLikeItemDetailById(normalizedText) Then Return BuildItemDetailByIdFrame(rawText, normalizedText)
        If LooksLikeItemListReport(normalizedText) Then Return BuildItemListFrame(rawText, normalizedText)
        ' The four write intents get a frame with no plan, and the operation type marks them as
        ' pending confirmation.
        If LooksLikeJournalEntry(normalizedText) Then Return BuildRouteOnlyFrame(rawText, normalizedText, "journal_entry", "write_pending_confirmation", "journal", "create", "draft", 0.96D)
        If LooksLikeReceiptEntry(normalizedText) Then Return BuildRouteOnlyFrame(rawText, normalizedText, "receipt_entry", "write_pending_confirmation", "receipts", "create", "draft", 0.93D)
        If LooksLikeInvoiceEntry(normalizedText) Then Return BuildRouteOnlyFrame(rawText, normalizedText, "invoice_entry", "write_pending_confirmation", "invoices", "create", "draft", 0.93D)
        If LooksLikeInventoryCount(normalizedText) Then Return BuildRouteOnlyFrame(rawText, normalizedText, "inventory_count", "write_pending_confirmation", "inventory", "count", "draft", 0.92D)
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a list report over items with a name filter, a balance filter, or both, always sorted
    ''' by item name ascending. The frame carries 0.94 confidence while the plan keeps the 0.95 set
    ''' by CreateBasePlan.
    ''' </summary>
    Private Shared Function BuildItemListFrame(ByVal rawText As String, ByVal normalizedText As String) As SilaIntentFrameBuildResult
        Dim frame As SilaIntentFrame = CreateBaseFrame(rawText, normalizedText, "item_list_report", "read_only", "items", "list", "list_report", 0.94D)
        Dim plan As SilaQueryPlan = CreateBasePlan(rawText, "items", "list", "list_report", "list", False)

        ' An empty result means no name filter, and the report then covers all items subject to
        ' any balance filter.
        Dim itemText As String = ExtractItemSearchText(normalizedText)
        If itemText <> "" Then
            frame.Entities.Add(New SilaIntentEntity() With {.Type = "item_text", .Text = itemText, .Required = False})
            ' The frame filter keeps the expanded spelling variants for matching, while the plan
            ' filter below carries only the single search text with a plain contains operator.
            frame.Filters.Add(New SilaIntentFilter() With {.Field = "item_name", .Operator = "contains_any", .Value = itemText, .Values = ExpandSimpleItemTerms(itemText)})
            plan.Filters.Add(New VelratoPlanFilter() With {.Field = "item_name", .Operator = "contains", .Value = itemText})
        End If

        Dim balanceOperator As String = ""
        Dim balanceValue As String = ""
        ' For normalized text such as "الاصناف التي فيها laptop ورصيدها اكبر من 0", the balance
        ' regex finds "رصيدها اكبر من 0", giving ">" and "0" on both the frame and the plan.
        If TryExtractBalanceFilter(normalizedText, balanceOperator, balanceValue) Then
            frame.Filters.Add(New SilaIntentFilter() With {.Field = "item_balance", .Operator = balanceOperator, .Value = balanceValue})
            plan.Filters.Add(New VelratoPlanFilter() With {.Field = "item_balance", .Operator = balanceOperator, .Value = balanceValue})
        End If

        plan.Sort.Add(New VelratoPlanSort() With {.Field = "item_name", .Direction = "asc"})
        Return New SilaIntentFrameBuildResult() With {.Frame = frame, .Plan = plan}
    End Function

    ''' <summary>
    ''' Builds an item movement report. The item name is whatever follows the first movement cue in
    ''' the text.
    ''' </summary>
    Private Shared Function BuildItemMovementFrame(ByVal rawText As String, ByVal normalizedText As String) As SilaIntentFrameBuildResult
        Dim frame As SilaIntentFrame = CreateBaseFrame(rawText, normalizedText, "item_movement_report", "read_only", "items", "movement", "movement_report", 0.95D)
        Dim plan As SilaQueryPlan = CreateBasePlan(rawText, "items", "movement", "movement_report", "detail", True)
        ' The cue with no article is tried first, and the one with the article only if the first
        ' is absent.
        Dim itemText As String = ExtractTextAfterCue(normalizedText, "حركه صنف")
        If itemText = "" Then itemText = ExtractTextAfterCue(normalizedText, "حركه الصنف")

        If itemText <> "" Then
            ' Cuts trailing date or store qualifiers. For example, the text after the cue in "حركه
            ' صنف سكر شهر 3" is "سكر شهر 3", which cleans down to "سكر".
            itemText = CleanTrailingReportTerms(itemText)
            frame.Entities.Add(New SilaIntentEntity() With {.Type = "item", .Text = itemText, .Required = True})
            plan.Entities.Item.Text = itemText
        Else
            ' With no item named, the frame is still returned as a match but asks the user which
            ' item to analyse and records the missing "item" slot.
            frame.ShouldAskUser = True
            frame.ClarificationQuestion = "أي صنف تريد تحليل حركته؟"
            frame.MissingSlots.Add(New SilaIntentMissingSlot() With {.SlotName = "item", .Prompt = frame.ClarificationQuestion})
        End If

        Return New SilaIntentFrameBuildResult() With {.Frame = frame, .Plan = plan}
    End Function

    ''' <summary>
    ''' Builds a single-item lookup by numeric id. The intent key stays item_list_report, and the
    ''' lookup action and shape tell it apart from a list.
    ''' </summary>
    Private Shared Function BuildItemDetailByIdFrame(ByVal rawText As String, ByVal normalizedText As String) As SilaIntentFrameBuildResult
        Dim itemId As Integer = 0
        ' The alternatives allow forms such as "رقم الصنف 7", "الصنف رقم 7", "صنف 7", "item id 7"
        ' and "item7". The first run of digits after the keyword is captured.
        Dim match As Match = Regex.Match(normalizedText, "(?:رقم الصنف|(?:ال)?صنف(?:\s*رقم)?|item\s*id|item)\s*(\d+)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' TryParse leaves itemId at 0 when the digits overflow Int32, and the check below then
        ' adds no entity.
        If match.Success Then Integer.TryParse(match.Groups(1).Value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, itemId)

        Dim frame As SilaIntentFrame = CreateBaseFrame(rawText, normalizedText, "item_list_report", "read_only", "items", "lookup", "single_lookup", 0.96D)
        Dim plan As SilaQueryPlan = CreateBasePlan(rawText, "items", "lookup", "single_lookup", "detail", True)
        ' The plan's item is marked resolved only when a positive id was parsed, so a lookup
        ' without an id reaches the caller unresolved.
        If itemId > 0 Then
            frame.Entities.Add(New SilaIntentEntity() With {.Type = "item", .Id = itemId, .Required = True})
            plan.Entities.Item.Id = itemId
            plan.Entities.Item.Resolved = True
        End If
        Return New SilaIntentFrameBuildResult() With {.Frame = frame, .Plan = plan}
    End Function

    ''' <summary>
    ''' Used for the write intents, which carry a frame only and leave Plan empty.
    ''' </summary>
    Private Shared Function BuildRouteOnlyFrame(ByVal rawText As String, ByVal normalizedText As String, ByVal intentKey As String, ByVal operationType As String, ByVal domain As String, ByVal action As String, ByVal queryShape As String, ByVal confidence As Decimal) As SilaIntentFrameBuildResult
        Return New SilaIntentFrameBuildResult() With {
            .Frame = CreateBaseFrame(rawText, normalizedText, intentKey, operationType, domain, action, queryShape, confidence)
        }
    End Function

    ''' <summary>
    ''' Shared frame shape for every builder. Null texts become empty strings, and output preference
    ''' starts as "auto".
    ''' </summary>
    Private Shared Function CreateBaseFrame(ByVal rawText As String, ByVal normalizedText As String, ByVal intentKey As String, ByVal operationType As String, ByVal domain As String, ByVal action As String, ByVal queryShape As String, ByVal confidence As Decimal) As SilaIntentFrame
        Return New SilaIntentFrame() With {
            .RawText = If(rawText, ""),
            .NormalizedText = If(normalizedText, ""),
            .OperationType = operationType,
            .IntentKey = intentKey,
            .Domain = domain,
            .Action = action,
            .QueryShape = queryShape,
            .OutputPreference = "auto",
            .Confidence = confidence
        }
    End Function

    ''' <summary>
    ''' Every plan built here is a "query" with no measure and a fixed 0.95 confidence, whatever the
    ''' frame's own confidence is.
    ''' </summary>
    Private Shared Function CreateBasePlan(ByVal rawText As String, ByVal domain As String, ByVal action As String, ByVal queryShape As String, ByVal detailLevel As String, ByVal requiresSingleEntity As Boolean) As SilaQueryPlan
        Return New SilaQueryPlan() With {
            .UserText = If(rawText, ""),
            .IntentType = "query",
            .Domain = domain,
            .Action = action,
            .Measure = "",
            .DetailLevel = detailLevel,
            .QueryShape = queryShape,
            .RequiresSingleEntity = requiresSingleEntity,
            .OutputPreference = "auto",
            .Confidence = 0.95D
        }
    End Function

    Private Shared Function BuildFrameFromPlan(ByVal rawText As String, ByVal normalizedText As String, ByVal plan As SilaQueryPlan, ByVal decision As SilaSemanticDecision) As SilaIntentFrame
        Dim intentKey As String = MapPlanToIntentKey(plan, rawText, normalizedText)
        Dim operationType As String = If(VelratoRouteRegistry.IsWritePendingConfirmationRoute(intentKey), "write_pending_confirmation", "read_only")
        Dim confidence As Decimal = 0.8D
        If plan IsNot Nothing AndAlso plan.Confidence.HasValue Then confidence = plan.Confidence.Value
        If decision IsNot Nothing AndAlso decision.Confidence.HasValue Then confidence = decision.Confidence.Value
        Dim frame As SilaIntentFrame = CreateBaseFrame(rawText, normalizedText, intentKey, operationType, If(If(plan Is Nothing, "", plan.Domain), "unknown"), If(If(plan Is Nothing, "", plan.Action), ""), If(If(plan Is Nothing, "", plan.QueryShape), ""), confidence)

        If plan IsNot Nothing Then
            If plan.RequestedFields IsNot Nothing Then frame.RequestedFields = New List(Of String)(plan.RequestedFields)
            frame.DateRange = plan.DateRange
            frame.OutputPreference = If(plan.OutputPreference, "auto")

            If plan.Filters IsNot Nothing Then
                For Each filter As VelratoPlanFilter In plan.Filters
                    If filter Is Nothing Then Continue For
                    frame.Filters.Add(New SilaIntentFilter() With {
                        .Field = If(filter.Field, ""),
                        .Operator = If(filter.Operator, ""),
                        .Value = If(filter.Value, ""),
                        .ValueTo = If(filter.ValueTo, "")
                    })
                Next
            End If

            CopyPlanEntity(frame, "item", If(plan.Entities Is Nothing, Nothing, plan.Entities.Item))
            CopyPlanEntity(frame, "account", If(plan.Entities Is Nothing, Nothing, plan.Entities.Account))
            CopyPlanEntity(frame, "customer", If(plan.Entities Is Nothing, Nothing, plan.Entities.Customer))
            CopyPlanEntity(frame, "store", If(plan.Entities Is Nothing, Nothing, plan.Entities.Store))
            CopyPlanEntity(frame, "invoice", If(plan.Entities Is Nothing, Nothing, plan.Entities.Invoice))
        End If

        Return frame
    End Function

    Private Shared Sub CopyPlanEntity(ByVal frame As SilaIntentFrame, ByVal entityType As String, ByVal entityRef As VelratoEntityRef)
        If frame Is Nothing OrElse entityRef Is Nothing OrElse Not entityRef.HasUserValue() Then Return
        frame.Entities.Add(New SilaIntentEntity() With {.Type = entityType, .Text = If(entityRef.Text, ""), .Id = entityRef.Id, .Name = If(entityRef.Name, ""), .Required = False})
    End Sub

    Private Shared Function MapPlanToIntentKey(ByVal plan As SilaQueryPlan, ByVal rawText As String, ByVal normalizedText As String) As String
        If plan Is Nothing Then Return ""
        Dim domain As String = If(plan.Domain, "").Trim().ToLowerInvariant()
        Dim queryShape As String = If(plan.QueryShape, "").Trim().ToLowerInvariant()
        Dim measure As String = If(plan.Measure, "").Trim().ToLowerInvariant()
        Dim action As String = If(plan.Action, "").Trim().ToLowerInvariant()
        Dim compact As String = If(normalizedText, "")

        If LooksLikeItemMovement(compact) OrElse (domain = "items" AndAlso queryShape = "movement_report") Then Return "item_movement_report"
        If domain = "items" OrElse (domain = "inventory" AndAlso (queryShape = "list_report" OrElse queryShape = "single_lookup" OrElse action = "list")) Then Return "item_list_report"
        If domain = "accounts" AndAlso (queryShape = "statement" OrElse action = "statement") Then Return "account_statement"
        If domain = "invoices" OrElse domain = "sales" Then Return "invoice_report"
        If measure.Contains("trial_balance") OrElse compact.Contains("ميزان المراجعة") Then Return "trial_balance"
        If compact.Contains("حساب المتاجرة") OrElse compact.Contains("الارباح") OrElse compact.Contains("الميزانية") OrElse compact.Contains("ملخص الدخل") Then Return "final_report"
        Return ""
    End Function

    ''' <summary>
    ''' Needs both an item word and a list or report cue. Movement requests, for items or stock, are
    ''' excluded first so they never become list reports.
    ''' </summary>
    Private Shared Function LooksLikeItemListReport(ByVal normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If LooksLikeItemMovement(text) Then Return False
        If text.Contains("حركه المخزون") OrElse text.Contains("حركه مخزون") Then Return False
        ' Matching is by substring, so these short terms also hit inside longer words. For example
        ' "الصنف" already contains "صنف".
        Dim itemTerms() As String = {"صنف", "الصنف", "اصناف", "الأصناف", "الاصناف", "منتج", "مادة", "مواد"}
        Dim listTerms() As String = {"تقرير", "قائمة", "اعطني", "اعطيني", "كل", "جميع", "التي", "التى", "تحتوي", "رصيد", "صيد", "مجموعة", "تصنيف", "اعمدة", "الأعمدة"}
        Dim hasItems As Boolean = ContainsAny(text, itemTerms)
        Dim hasList As Boolean = ContainsAny(text, listTerms)
        Return hasItems AndAlso hasList
    End Function

    ''' <summary>
    ''' Every cue contains "حركه صنف" or "حركه الصنف", so those two substrings decide the result.
    ''' </summary>
    Private Shared Function LooksLikeItemMovement(ByVal normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        Return text.Contains("حركه صنف") OrElse text.Contains("حركه الصنف") OrElse text.Contains("تحليل حركه صنف") OrElse text.Contains("حلل حركه صنف")
    End Function

    ''' <summary>
    ''' Requires a details keyword, an item word within 20 characters after it, and digits within 8
    ''' characters after that. The 8-character gap leaves room for "رقم " between the item word and
    ''' the number.
    ''' </summary>
    Private Shared Function LooksLikeItemDetailById(ByVal normalizedText As String) As Boolean
        Return Regex.IsMatch(If(normalizedText, ""), "(?:بيانات|تفاصيل|معلومات).{0,20}(?:الصنف|صنف|item).{0,8}\d+", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    End Function

    ''' <summary>
    ''' Report or review phrasing about entries is rejected before the plain entry words are tested,
    ''' so "تقرير القيود" is not treated as creating an entry.
    ''' </summary>
    Private Shared Function LooksLikeJournalEntry(ByVal normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If ContainsAny(text, {"حركه القيود", "تقرير القيود", "حلل القيود", "راجع القيود"}) Then Return False
        Return ContainsAny(text, {"قيد", "قيود", "قيد مالي", "قيد محاسبي"})
    End Function

    ''' <summary>
    ''' Rejects anything that is already a journal entry or reads as a report or print request, and
    ''' otherwise needs a cash action word. For example, "سند قبض من العميل" has both the receipt
    ''' phrase and "قبض", so it returns True.
    ''' </summary>
    Private Shared Function LooksLikeReceiptEntry(ByVal normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If LooksLikeJournalEntry(text) Then Return False
        If ContainsAny(text, {"حركه", "تقرير", "اطبع", "طباعه"}) Then Return False
        Dim hasReceiptWord As Boolean = ContainsAny(text, {"ايصال", "إيصال", "ايصالات", "سند قبض", "سند دفع"})
        Dim hasCashAction As Boolean = ContainsAny(text, {"قبض", "دفع", "صرف"})
        Dim hasCreate As Boolean = ContainsAny(text, {"انشي", "انشاء", "سجل", "اعمل", "ادخال"})
        Return (hasReceiptWord AndAlso hasCashAction) OrElse (hasCreate AndAlso hasCashAction AndAlso text.Contains("ايصال"))
    End Function

    ''' <summary>
    ''' Needs an invoice word plus a create cue, and report, print or re-approval phrasing vetoes it
    ''' first.
    ''' </summary>
    Private Shared Function LooksLikeInvoiceEntry(ByVal normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If ContainsAny(text, {"حركه", "تقرير", "اطبع", "طباعه", "اعاده اعتماد"}) Then Return False
        Return ContainsAny(text, {"فاتوره", "فواتير"}) AndAlso ContainsAny(text, {"انشي", "انشاء", "سجل", "اعمل", "ادخال", "فاتوره جديده"})
    End Function

    ''' <summary>
    ''' Needs the stock-count word plus an item, store or quantity word, and analysis, report or
    ''' reconciliation words veto it.
    ''' </summary>
    Private Shared Function LooksLikeInventoryCount(ByVal normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If ContainsAny(text, {"حركه", "تقرير", "تحليل", "حلل", "طابق"}) Then Return False
        Return text.Contains("جرد") AndAlso ContainsAny(text, {"صنف", "اصناف", "مخزن", "مخزون", "كميه", "عدد"})
    End Function

    ''' <summary>
    ''' Returns the item name to search for, or an empty string. "laptop" is returned outright
    ''' because normalization has already folded its spellings into that token.
    ''' </summary>
    Private Shared Function ExtractItemSearchText(ByVal normalizedText As String) As String
        Dim text As String = If(normalizedText, "")
        If text.Contains("laptop") Then Return "laptop"

        ' Captures lazily from a containment phrase up to a balance or relative-clause word or the
        ' end of the text. For example "الاصناف التي فيها سكر" yields "سكر".
        Dim match As Match = Regex.Match(text, "(?:تحتوي على|يحتوي على|فيها|فيه|اسمها يحتوي على|اسم الصنف يحتوي على)\s+(.+?)(?:\s+و\s+رصيد|\s+رصيد|\s+وصيد|\s+و\s+صيد|\s+والتي|\s+التي|$)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If match.Success Then Return CleanTrailingReportTerms(match.Groups(1).Value)

        ' Fallback: takes the text right after an item word, stopping at a balance word or the
        ' end.
        match = Regex.Match(text, "(?:اصناف|الأصناف|الاصناف|صنف)\s+(.+?)(?:\s+رصيد|\s+وصيد|\s+و\s+رصيد|$)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If match.Success Then
            Dim value As String = CleanTrailingReportTerms(match.Groups(1).Value)
            ' Strips a leading relative or containment word that the fallback capture may include.
            value = Regex.Replace(value, "^(التي|التى|تحتوي|تحتوى|اسمها)(\s+|$)", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
            ' If what remains starts with a balance word, no name was given, only a balance
            ' condition.
            If Regex.IsMatch(value, "^(رصيد|وصيد|و\s+رصيد)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then value = ""
            ' Values longer than 80 characters are dropped and treated as no name.
            If value <> "" AndAlso value.Length <= 80 Then Return value
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Outputs are reset first, so on False both are empty strings. The value stays a numeric
    ''' string and is never parsed here.
    ''' </summary>
    Private Shared Function TryExtractBalanceFilter(ByVal normalizedText As String, ByRef operatorValue As String, ByRef value As String) As Boolean
        operatorValue = ""
        value = ""
        Dim text As String = If(normalizedText, "")
        ' A quick substring check skips the regex for text with no balance or quantity word.
        If Not ContainsAny(text, {"رصيد", "صيد", "المتوفر", "الكمية"}) Then Return False

        ' The quantity word must be followed directly by a comparison phrase or symbol and then a
        ' number. For example "رصيد اقل من 10" gives "<" and "10".
        Dim match As Match = Regex.Match(text, "(?:رصيدها|رصيده|رصيد|صيدها|صيد|الكمية|كمية|المتوفر)\s*(اكبر من|أكبر من|اكثر من|أكثر من|اصغر من|أصغر من|اقل من|أقل من|يساوي|=|>|<)\s*(\d+(?:\.\d+)?)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If Not match.Success Then Return False

        ' Every "greater" form maps to ">" and every "less" form to "<". "يساوي" and "=" fall to
        ' the default "=".
        Select Case match.Groups(1).Value.Trim()
            Case "اكبر من", "أكبر من", "اكثر من", "أكثر من", ">"
                operatorValue = ">"
            Case "اصغر من", "أصغر من", "اقل من", "أقل من", "<"
                operatorValue = "<"
            Case Else
                operatorValue = "="
        End Select

        value = match.Groups(2).Value
        Return True
    End Function

    ''' <summary>
    ''' Uses the first ordinal, case-insensitive occurrence of the cue and returns the trimmed
    ''' remainder. It returns an empty string when the cue is absent or nothing follows it.
    ''' </summary>
    Private Shared Function ExtractTextAfterCue(ByVal text As String, ByVal cue As String) As String
        Dim clean As String = If(text, "")
        Dim index As Integer = clean.IndexOf(cue, StringComparison.OrdinalIgnoreCase)
        If index < 0 Then Return ""
        Return clean.Substring(index + cue.Length).Trim()
    End Function

    ''' <summary>
    ''' Trims a captured item phrase down to the name alone.
    ''' </summary>
    Private Shared Function CleanTrailingReportTerms(ByVal value As String) As String
        Dim clean As String = If(value, "").Trim()
        ' Removes everything from the first space-preceded month, date, range, store or balance
        ' term to the end of the string.
        clean = Regex.Replace(clean, "\s+(شهر|من تاريخ|من|الى|إلى|في المخزن|بالمخزن|رصيد|وصيد|و رصيد).*$", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        ' Drops a leading relative or containment phrase that a capture may still start with.
        clean = Regex.Replace(clean, "^(التي|التى|تحتوي على|تحتوى على|يحتوي على)\s+", "", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant).Trim()
        ' Finally trims stray spaces and the punctuation marks . , : ; from both ends.
        Return clean.Trim(" "c, "."c, ","c, ":"c, ";"c)
    End Function

    ''' <summary>
    ''' The list starts with the trimmed value itself, and only "laptop" gains its three spelling
    ''' variants. Empty input gives an empty list.
    ''' </summary>
    Private Shared Function ExpandSimpleItemTerms(ByVal value As String) As List(Of String)
        Dim terms As New List(Of String)()
        Dim clean As String = If(value, "").Trim()
        If clean <> "" Then terms.Add(clean)
        If String.Equals(clean, "laptop", StringComparison.OrdinalIgnoreCase) Then
            terms.Add("لابتوب")
            terms.Add("لاب توب")
            terms.Add("notebook")
        End If
        Return terms
    End Function

    ''' <summary>
    ''' Ordinal, case-insensitive substring test. Blank terms are skipped and a null term list
    ''' yields False, so callers can pass inline arrays without guarding them.
    ''' </summary>
    Private Shared Function ContainsAny(ByVal text As String, ByVal terms As IEnumerable(Of String)) As Boolean
        Dim source As String = If(text, "")
        If terms Is Nothing Then Return False
        For Each term As String In terms
            If Not String.IsNullOrWhiteSpace(term) AndAlso source.IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        Next
        Return False
    End Function

    Private Shared Function BuildGenericClarificationQuestion() As String
        Return "لم أفهم نوع الطلب بدقة. هل تريد تقريراً، حركة حساب/صنف، إنشاء فاتورة/إيصال/قيد، أم تحليل محاسبي؟"
    End Function

    Private Shared Sub LogFrame(ByVal logContext As SilaAiLogContext, ByVal result As SilaIntentFrameBuildResult, ByVal source As String)
        If result Is Nothing OrElse result.Frame Is Nothing OrElse result.UsedDeterministic Then Exit Sub
        If Not result.UsedAi Then Exit Sub
    End Sub
End Class
