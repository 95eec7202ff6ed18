' Builds the entity-pick prompt shown when a query plan has an ambiguous entity. The first
' ambiguity's options are re-scored and ranked, then stored in a new pending session together with
' the serialized plan. They are also turned into an inline picker and a prompt text. RankOptions
' combines each option's score, text similarity, match-mode rank and the chat's pick score.
' BuildRouteType and BuildSemanticSignature derive the session's route and signature strings from
' the plan.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Public NotInheritable Class SilaSuggestionEngine

    Private Sub New()
    End Sub

    Public Shared Function Build(plan As SilaQueryPlan, resolution As VelratoResolutionResult, chatId As Long, Optional logContext As SilaAiLogContext = Nothing) As VelratoSuggestionBuildResult
        SilaAiRuntimeLogger.MarkStage(logContext, "suggestion")

        Try
            Dim builtResult As New VelratoSuggestionBuildResult()

            ' Without ambiguities there is nothing to pick, so only a fixed message is returned
            ' and no session or picker is created.
            If resolution Is Nothing OrElse resolution.Ambiguities Is Nothing OrElse resolution.Ambiguities.Count = 0 Then
                builtResult.MessageText = "تعذر تجهيز اقتراحات الاختيار."
                Return builtResult
            End If

            ' Only the first ambiguity is handled per call.
            Dim ambiguity As VelratoPlanAmbiguity = resolution.Ambiguities(0)
            Dim sourceOptionCount As Integer = If(ambiguity.Options Is Nothing, 0, ambiguity.Options.Count)
            Dim rankedOptions As List(Of VelratoSuggestionOption) = RankOptions(ambiguity, chatId, logContext)
            ' Any drop in count sets this, whether from the cap of 20 or from Nothing entries
            ' skipped in RankOptions.
            Dim limitApplied As Boolean = sourceOptionCount > rankedOptions.Count
            ' The session ID is the first 12 hex characters of a GUID's 32-digit N form. The
            ' session expires 15 minutes after creation, and the full plan is kept as JSON.
            Dim session As New SilaPendingPlanSession() With {
                .SessionId = Guid.NewGuid().ToString("N").Substring(0, 12),
                .ChatId = chatId,
                .UserText = If(If(plan Is Nothing, "", plan.UserText), ""),
                .OriginalUserText = If(If(plan Is Nothing, "", plan.UserText), ""),
                .RouteType = BuildRouteType(plan),
                .ExpectedEntityType = (ambiguity.EntityType & "").Trim().ToLowerInvariant(),
                .LastPromptType = "entity_pick",
                .SemanticSignature = BuildSemanticSignature(plan, ambiguity),
                .PendingPlanJson = JsonConvert.SerializeObject(plan),
                .PendingEntityType = (ambiguity.EntityType & "").Trim().ToLowerInvariant(),
                .CreatedAt = DateTime.Now,
                .ExpiresAt = DateTime.Now.AddMinutes(15),
                .Options = rankedOptions
            }

            builtResult.PendingSession = session
            ' The picker receives the same session ID and ranked list stored in the session.
            builtResult.ReplyMarkup = VelratoTelegramInlinePicker.BuildPicker(session.SessionId, session.PendingEntityType, rankedOptions, logContext)
            builtResult.MessageText = BuildMessageText(plan, ambiguity, rankedOptions.Count, limitApplied)
            Return builtResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Function RankOptions(ambiguity As VelratoPlanAmbiguity, chatId As Long, logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        If ambiguity Is Nothing OrElse ambiguity.Options Is Nothing Then Return result

        For Each optionItem In ambiguity.Options
            If optionItem Is Nothing Then Continue For
            ' Similarity is measured between the ambiguous source text and each option label.
            Dim similarityScore As Decimal = VelratoCanonicalTerms.SimilarityScore(ambiguity.SourceText, optionItem.Label)

            Dim candidate As New VelratoSuggestionOption() With {
                .EntityType = optionItem.EntityType,
                .EntityId = optionItem.EntityId,
                .Label = optionItem.Label,
                .SecondaryLabel = optionItem.SecondaryLabel,
                .Payload = optionItem.Payload,
                .MatchMode = optionItem.MatchMode,
                .Score = optionItem.Score.GetValueOrDefault()
            }

            ' The combined score is, for example, incoming 0.8 + similarity 0.6 + "contains" rank
            ' 3 + pick score 0 = 4.4; a missing incoming score counts as 0.
            candidate.Score = candidate.Score.GetValueOrDefault() + similarityScore + MatchModeRank(candidate.MatchMode) + SilaAiSessionStore.GetPickScore(chatId, candidate.EntityType, candidate.EntityId)
            result.Add(candidate)
        Next

        ' Match mode dominates, so any "exact" option outranks any "contains" one whatever their
        ' scores. Ties fall to combined score, then SortCode, then label ignoring case, and at
        ' most 20 are kept.
        Return result _
            .OrderByDescending(Function(x) MatchModeRank(x.MatchMode)) _
            .ThenByDescending(Function(x) x.Score.GetValueOrDefault()) _
            .ThenBy(Function(x) SortCode(x)) _
            .ThenBy(Function(x) If(x.Label, ""), StringComparer.OrdinalIgnoreCase) _
            .ToList() _
            .Take(Math.Max(1, 20)) _
            .ToList()
    End Function

    Private Shared Function BuildMessageText(plan As SilaQueryPlan, ambiguity As VelratoPlanAmbiguity, optionCount As Integer, limitApplied As Boolean) As String
        Dim entityLabel As String = "الكيان"
        ' Each known entity type gets its own Arabic label; unknown types keep the generic one.
        Select Case (If(ambiguity Is Nothing, "", ambiguity.EntityType) & "").Trim().ToLowerInvariant()
            Case "item" : entityLabel = "الصنف"
            Case "customer" : entityLabel = "العميل"
            Case "account", "tree" : entityLabel = "الحساب"
            Case "store" : entityLabel = "المخزن"
            Case "cost_center", "tree_cost" : entityLabel = "مركز التكلفة"
            Case "document_type", "sheet" : entityLabel = "نوع الدفتر"
        End Select

        ' With no ranked options, a no-suggestions message is returned before any other wording.
        If optionCount <= 0 Then Return "لم أجد اقتراحات مناسبة للاختيار."

        ' Invoice plans asking for a document_type or sheet get a dedicated prompt instead of the
        ' general one.
        If SilaBusinessRules.IsInvoicesPlan(plan) AndAlso (String.Equals((If(ambiguity Is Nothing, "", ambiguity.EntityType) & ""), "document_type", StringComparison.OrdinalIgnoreCase) OrElse String.Equals((If(ambiguity Is Nothing, "", ambiguity.EntityType) & ""), "sheet", StringComparison.OrdinalIgnoreCase)) Then
            Dim invoiceMessage As String = "اختر دفتر الفاتورة:"
            If limitApplied Then
                invoiceMessage &= Environment.NewLine & "تم عرض أفضل " & 20.ToString() & " نتيجة. اكتب جزءاً أدق من اسم الدفتر لنتائج أكثر دقة."
            End If
            Return invoiceMessage
        End If

        ' The source text is quoted after CompactDisplayText, so tabs and line breaks in it stay
        ' on one line.
        Dim text As String = If(ambiguity IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ambiguity.SourceText),
            "وجدت أكثر من " & entityLabel & " مطابق لعبارة """ & CompactDisplayText(ambiguity.SourceText) & """. اختر الخيار الصحيح من الأزرار التالية.",
            "اختر " & entityLabel & " الصحيح من الأزرار التالية.")
        If limitApplied Then
            text &= Environment.NewLine & "تم عرض أفضل " & 20.ToString() & " نتيجة. اكتب جزءاً أدق من الاسم لنتائج أكثر دقة."
        End If
        Return text
    End Function

    Private Shared Function MatchModeRank(matchMode As String) As Decimal
        ' Unknown or empty modes rank 0, below "approximate".
        Select Case (If(matchMode, "") & "").Trim().ToLowerInvariant()
            Case "exact", "picked"
                Return 5D
            Case "canonical_document_type", "canonical_receipt_type", "deterministic"
                Return 4.5D
            Case "prefix"
                Return 4D
            Case "contains"
                Return 3D
            Case "token", "loose"
                Return 2D
            Case "approximate", "approximate_receipt"
                Return 1D
            Case Else
                Return 0D
        End Select
    End Function

    Private Shared Function BuildRouteType(plan As SilaQueryPlan) As String
        If plan Is Nothing Then Return ""

        Dim domain As String = (plan.Domain & "").Trim().ToLowerInvariant()
        Dim measure As String = (plan.Measure & "").Trim().ToLowerInvariant()
        ' Gives "domain:measure", or whichever part is present, so "sales" and "total" give
        ' "sales:total".
        If domain = "" Then Return measure
        If measure = "" Then Return domain
        Return domain & ":" & measure
    End Function

    Private Shared Function BuildSemanticSignature(plan As SilaQueryPlan, ambiguity As VelratoPlanAmbiguity) As String
        Dim routeType As String = BuildRouteType(plan)
        Dim entityType As String = (If(ambiguity Is Nothing, "", ambiguity.EntityType) & "").Trim().ToLowerInvariant()
        Dim sourceText As String = (If(ambiguity Is Nothing, "", ambiguity.SourceText) & "").Trim()
        ' For example "sales:total:store:Main". With route and entity both empty only the source
        ' text remains, but when just one of them is empty its colon still stays.
        If routeType = "" AndAlso entityType = "" Then Return sourceText
        Return routeType & ":" & entityType & ":" & sourceText
    End Function

    Private Shared Function CompactDisplayText(value As String) As String
        ' Tabs, CR and LF become spaces, whitespace runs collapse to one space, and the ends are
        ' trimmed.
        Return Regex.Replace((If(value, "")).Replace(ChrW(9), " ").Replace(Chr(13), " ").Replace(Chr(10), " "), "\s+", " ").Trim()
    End Function

    Private Shared Function SortCode(optionItem As VelratoSuggestionOption) As String
        If optionItem Is Nothing Then Return ""
        Dim sortCodeValue As String = (If(optionItem.SecondaryLabel, "")).Trim()
        If sortCodeValue = "" AndAlso optionItem.EntityId > 0 Then sortCodeValue = optionItem.EntityId.ToString()
        ' Left-padding to 20 zeros makes numeric codes sort by value, so "7" sorts before "12";
        ' longer strings are not truncated.
        Return sortCodeValue.PadLeft(20, "0"c)
    End Function

End Class
