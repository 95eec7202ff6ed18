' Validates and normalizes a semantic decision before it is executed, without changing the
' caller's object. Validate deep-copies the decision through a JSON round trip and fills missing
' lists and values with defaults. It then lower-cases and trims the domain, query shape, output
' preference, lists, sort, filters and entities, and clamps confidence. It rejects unknown domains
' and shapes. For item, inventory and account domains, each field name is mapped to a canonical
' name that the schema catalog must define. The result records the normalized decision, a failure
' reason and whether deterministic execution supports the decision.
Imports Newtonsoft.Json

Public NotInheritable Class SilaDecisionValidator

    ''' <summary>
    ''' Domain whitelist compared case-insensitively. "unknown" is listed so the catalog's fallback
    ''' value is recognized, but Validate still rejects it explicitly.
    ''' </summary>
    Private Shared ReadOnly AllowedDomains As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "items",
        "sales",
        "accounts",
        "inventory",
        "purchases",
        "receipts",
        "invoices",
        "unknown"
    }

    ''' <summary>
    ''' Query shapes Validate accepts. NormalizeQueryShape repeats this same list as literals, so
    ''' adding a shape means editing both.
    ''' </summary>
    Private Shared ReadOnly AllowedQueryShapes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "single_lookup",
        "list_report",
        "aggregate",
        "statement",
        "movement_report",
        "ranking"
    }

    ''' <summary>
    ''' Output preferences kept as given. Any other value becomes "auto".
    ''' </summary>
    Private Shared ReadOnly AllowedOutputPreferences As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "text",
        "pdf",
        "auto"
    }

    ''' <summary>
    ''' Canonical filter operators. NormalizeFilterOperator maps every alias onto one of these.
    ''' </summary>
    Private Shared ReadOnly AllowedFilterOperators As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "=",
        "<>",
        ">",
        ">=",
        "<",
        "<=",
        "between"
    }

    ''' <summary>
    ''' Private constructor, because every member is Shared and the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a result instead of throwing. IsValid is set only once every check passes, and a
    ''' valid decision can still have IsSupportedForExecution False with a failure reason.
    ''' </summary>
    Public Shared Function Validate(decision As SilaSemanticDecision,
                                    context As SilaAiRequestContext,
                                    Optional logContext As SilaAiLogContext = Nothing) As SilaDecisionValidationResult
        Dim result As New SilaDecisionValidationResult()
        ' The schema reference is loaded before any field resolution, because the canonical-field
        ' checks further down query SilaSchemaCatalog.
        SilaSchemaCatalog.EnsureSchemaReferenceLoaded(logContext)

        If decision Is Nothing Then
            result.FailureReason = "decision_missing"
            Return result
        End If

        ' All later steps work on the copy, so the caller's decision stays as it was even when
        ' validation fails.
        Dim normalized = CloneDecision(decision)
        If normalized Is Nothing Then
            result.FailureReason = "decision_clone_failed"
            Return result
        End If

        ' Defaults run first so the normalizers below can assume non-null lists, entities and
        ' output preference.
        ApplySafeDefaults(normalized, context)
        ' Captured after defaults but before blank entries are stripped. A list such as ["", " "]
        ' therefore counts as having requested fields, becomes empty, and later fails with the
        ' all-rejected reason.
        Dim originalHadRequestedFields As Boolean = normalized.RequestedFields IsNot Nothing AndAlso normalized.RequestedFields.Count > 0

        normalized.Domain = NormalizeDomain(normalized.Domain, normalized.UserText)
        normalized.QueryShape = NormalizeQueryShape(normalized.QueryShape)
        normalized.OutputPreference = NormalizeOutputPreference(normalized.OutputPreference)

        NormalizeStringList(normalized.RequestedFields)
        NormalizeStringList(normalized.GroupBy)
        NormalizeSort(normalized.Sort)
        NormalizeFilters(normalized.Filters, logContext)
        NormalizeDecisionEntities(normalized.Entities)

        ' Out-of-range confidence is clamped rather than rejected: 1.3 becomes 1 and -0.2 becomes
        ' 0. A missing confidence stays missing.
        If normalized.Confidence.HasValue Then
            If normalized.Confidence.Value < 0D Then
                normalized.Confidence = 0D
            End If

            If normalized.Confidence.Value > 1D Then
                normalized.Confidence = 1D
            End If
        End If

        ' From here on, failing results carry the normalized decision so the caller can inspect
        ' what was interpreted.
        If Not AllowedDomains.Contains(normalized.Domain) OrElse normalized.Domain = "unknown" Then
            result.FailureReason = "unknown_or_unsupported_domain"
            result.Decision = normalized
            Return result
        End If

        ' NormalizeQueryShape returns an empty string for anything outside its list, so both
        ' checks here catch an unrecognized shape.
        If normalized.QueryShape = "" OrElse Not AllowedQueryShapes.Contains(normalized.QueryShape) Then
            result.FailureReason = "query_shape_missing_or_invalid"
            result.Decision = normalized
            Return result
        End If

        ' Only these domains get schema-level field checks. Sales, purchases, receipts and
        ' invoices keep their requested fields and filters after only string normalization.
        Select Case normalized.Domain
            Case "items", "inventory"
                normalized.RequestedFields = NormalizeItemRequestedFields(normalized.RequestedFields, logContext)
                NormalizeItemFilters(normalized.Filters, logContext)

                ' A missing flag is filled from the shape first, and the branch below then
                ' overrides it for the listed shapes. For items, "statement" is not overridden, so
                ' it defaults to False when unset but keeps any explicit value.
                If Not normalized.RequiresSingleEntity.HasValue Then
                    normalized.RequiresSingleEntity = RequiresSingleEntityByShape(normalized.QueryShape, normalized.Domain)
                End If

                ' List-style shapes never target one entity, whatever the decision said. Lookup
                ' and movement shapes always do.
                If normalized.QueryShape = "list_report" OrElse normalized.QueryShape = "aggregate" OrElse normalized.QueryShape = "ranking" Then
                    normalized.RequiresSingleEntity = False
                ElseIf normalized.QueryShape = "single_lookup" OrElse normalized.QueryShape = "movement_report" Then
                    normalized.RequiresSingleEntity = True
                End If

            Case "accounts"
                normalized.RequestedFields = NormalizeAccountRequestedFields(normalized.RequestedFields, logContext)
                NormalizeAccountFilters(normalized.Filters, logContext)

                ' For accounts, movement_report is not forced here, so an explicit value survives.
                ' An unset value defaults to True through RequiresSingleEntityByShape.
                If Not normalized.RequiresSingleEntity.HasValue Then
                    normalized.RequiresSingleEntity = RequiresSingleEntityByShape(normalized.QueryShape, normalized.Domain)
                End If

                If normalized.QueryShape = "list_report" OrElse normalized.QueryShape = "aggregate" OrElse normalized.QueryShape = "ranking" Then
                    normalized.RequiresSingleEntity = False
                ElseIf normalized.QueryShape = "single_lookup" OrElse normalized.QueryShape = "statement" Then
                    normalized.RequiresSingleEntity = True
                End If
        End Select

        ' Fails only when fields were asked for and none survived. A decision that requested no
        ' fields passes this check.
        If originalHadRequestedFields AndAlso normalized.RequestedFields.Count = 0 Then
            result.FailureReason = "all_requested_fields_rejected_by_schema_reference"
            result.Decision = normalized
            Return result
        End If

        result.Decision = normalized
        result.IsValid = True
        ' Execution support is a separate judgment from validity. For example, a sales decision
        ' with requested fields is valid but not executable.
        result.IsSupportedForExecution = IsSupportedForExecution(normalized)

        If Not result.IsSupportedForExecution Then
            result.FailureReason = "decision_not_supported_by_deterministic_execution"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Decides by the domain alone, plus whether requested fields are present for sales and
    ''' purchases. Any domain not listed returns False.
    ''' </summary>
    Private Shared Function IsSupportedForExecution(decision As SilaSemanticDecision) As Boolean
        If decision Is Nothing Then Return False

        ' The domain is re-normalized defensively, so the check works on decisions that did not
        ' pass through Validate.
        Dim domain As String = If(decision.Domain, "").Trim().ToLowerInvariant()

        Select Case domain
            Case "sales", "purchases"
                ' Sales and purchases run only without requested fields. Since their fields are
                ' never schema-checked, any remaining entry makes the decision unsupported.
                If decision.RequestedFields IsNot Nothing AndAlso decision.RequestedFields.Count > 0 Then
                    Return False
                End If
                Return True
            Case "items", "inventory", "accounts", "receipts", "invoices"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Only fills gaps and never overwrites values already present. For example, a blank version
    ''' becomes "2.0" and an existing one is kept.
    ''' </summary>
    Private Shared Sub ApplySafeDefaults(decision As SilaSemanticDecision, context As SilaAiRequestContext)
        If decision Is Nothing Then Exit Sub

        If String.IsNullOrWhiteSpace(decision.Version) Then
            decision.Version = "2.0"
        End If

        If String.IsNullOrWhiteSpace(decision.UserText) Then
            ' The nested If covers both a null context and a null context.UserText, so UserText
            ' ends up at least an empty string.
            decision.UserText = If(If(context Is Nothing, "", context.UserText), "")
        End If

        If decision.RequestedFields Is Nothing Then decision.RequestedFields = New List(Of String)()
        If decision.Filters Is Nothing Then decision.Filters = New List(Of SilaDecisionFilter)()
        If decision.Entities Is Nothing Then decision.Entities = New SilaDecisionEntities()
        ' Called even when Entities already existed, so its sub-references get whatever defaults
        ' EnsureDefaults supplies before NormalizeDecisionEntities runs.
        decision.Entities.EnsureDefaults()
        If decision.DateRange Is Nothing Then decision.DateRange = New VelratoPlanDateRange()
        If decision.GroupBy Is Nothing Then decision.GroupBy = New List(Of String)()
        If decision.Sort Is Nothing Then decision.Sort = New List(Of VelratoPlanSort)()
        If String.IsNullOrWhiteSpace(decision.OutputPreference) Then decision.OutputPreference = "auto"
    End Sub

    ''' <summary>
    ''' Delegates recognition to VelratoDomainCatalog, which may also use the user text. An empty
    ''' answer becomes "unknown" so the domain check has a value to reject.
    ''' </summary>
    Private Shared Function NormalizeDomain(value As String, userText As String) As String
        Dim normalized As String = VelratoDomainCatalog.NormalizeDomain(value, userText)
        If normalized = "" Then Return "unknown"
        Return normalized
    End Function

    Private Shared Function NormalizeQueryShape(value As String) As String
        Dim normalized As String = If(value, "").Trim().ToLowerInvariant()

        If normalized = "single_lookup" OrElse
       normalized = "list_report" OrElse
       normalized = "aggregate" OrElse
       normalized = "statement" OrElse
       normalized = "movement_report" OrElse
       normalized = "ranking" Then

            ' value cannot be Nothing here because its normalized form matched a non-empty
            ' literal. The result is identical to normalized.
            Return value.Trim().ToLowerInvariant()
        End If

        Return ""
    End Function
    ''' <summary>
    ''' Case and whitespace are ignored: " PDF " becomes "pdf", while "excel" or an empty value
    ''' becomes "auto".
    ''' </summary>
    Private Shared Function NormalizeOutputPreference(value As String) As String
        Dim normalized As String = If(value, "").Trim().ToLowerInvariant()
        If AllowedOutputPreferences.Contains(normalized) Then Return normalized
        Return "auto"
    End Function

    ''' <summary>
    ''' Edits the list in place so the caller's reference stays valid. For example, [" Name",
    ''' "name", "", null] becomes ["name"].
    ''' </summary>
    Private Shared Sub NormalizeStringList(values As List(Of String))
        If values Is Nothing Then Exit Sub

        ' Iterates backwards so RemoveAt does not shift indices that have not been visited yet.
        For index As Integer = values.Count - 1 To 0 Step -1
            Dim item As String = If(values(index), "").Trim()
            If item = "" Then
                values.RemoveAt(index)
            Else
                values(index) = item.ToLowerInvariant()
            End If
        Next

        ' Removes duplicates while keeping the first occurrence and the original order. The
        ' case-insensitive set is redundant after lower-casing but harmless.
        Dim unique As New List(Of String)()
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each item In values
            If Not seen.Contains(item) Then
                seen.Add(item)
                unique.Add(item)
            End If
        Next

        values.Clear()
        values.AddRange(unique)
    End Sub

    ''' <summary>
    ''' Null entries are skipped, not removed, and an empty field name stays in the list.
    ''' </summary>
    Private Shared Sub NormalizeSort(sortItems As List(Of VelratoPlanSort))
        If sortItems Is Nothing Then Exit Sub

        For Each item In sortItems
            If item Is Nothing Then Continue For

            item.Field = If(item.Field, "").Trim().ToLowerInvariant()
            Dim direction As String = If(item.Direction, "").Trim().ToLowerInvariant()
            ' Anything other than "asc", including an empty or unknown direction, becomes "desc".
            If direction <> "asc" Then direction = "desc"
            item.Direction = direction
        Next
    End Sub

    ''' <summary>
    ''' General pass for every domain: the field is lower-cased and the operator canonicalized,
    ''' while values are only trimmed so their case is kept. Null entries stay in the list here.
    ''' </summary>
    Private Shared Sub NormalizeFilters(filters As List(Of SilaDecisionFilter), Optional logContext As SilaAiLogContext = Nothing)
        If filters Is Nothing Then Exit Sub

        For Each item In filters
            If item Is Nothing Then Continue For

            item.Field = If(item.Field, "").Trim().ToLowerInvariant()
            item.Operator = NormalizeFilterOperator(item.Operator)
            item.Value = If(item.Value, "").Trim()
            item.ValueTo = If(item.ValueTo, "").Trim()
        Next
    End Sub

    ''' <summary>
    ''' A rejected field is set to an empty string inside the loop, and RemoveEmptyFilters drops it
    ''' at the end. Entries are not removed during For Each, because that would break the
    ''' enumeration.
    ''' </summary>
    Private Shared Sub NormalizeItemFilters(filters As List(Of SilaDecisionFilter), Optional logContext As SilaAiLogContext = Nothing)
        If filters Is Nothing Then Exit Sub

        For Each item In filters
            If item Is Nothing Then Continue For

            Dim originalField As String = item.Field
            Dim rejectionReason As String = ""

            ' Derived conditions such as "low_stock" become "reorder_needed" and skip schema
            ' resolution entirely, since they are computed flags rather than schema columns.
            Dim derivedFilterField As String = NormalizeDerivedItemFilterField(item.Field)
            If derivedFilterField <> "" Then
                item.Field = derivedFilterField
                Continue For
            End If

            item.Field = ResolveSupportedItemField(item.Field, logContext, rejectionReason)

            ' Logs only when resolution produced a reason. ResolveSupportedItemField sets one on
            ' every empty return, so each dropped filter is reported.
            If item.Field = "" AndAlso rejectionReason <> "" Then
                LogInvalidFieldRemoval(logContext, originalField, rejectionReason, "filter")
            End If
        Next

        RemoveEmptyFilters(filters)
    End Sub

    ''' <summary>
    ''' Same flow as the item version, but with no derived-field shortcut. Every filter field must
    ''' resolve through the account mapping and the schema.
    ''' </summary>
    Private Shared Sub NormalizeAccountFilters(filters As List(Of SilaDecisionFilter), Optional logContext As SilaAiLogContext = Nothing)
        If filters Is Nothing Then Exit Sub

        For Each item In filters
            If item Is Nothing Then Continue For

            Dim originalField As String = item.Field
            Dim rejectionReason As String = ""
            item.Field = ResolveSupportedAccountField(item.Field, logContext, rejectionReason)

            If item.Field = "" AndAlso rejectionReason <> "" Then
                LogInvalidFieldRemoval(logContext, originalField, rejectionReason, "filter")
            End If
        Next

        RemoveEmptyFilters(filters)
    End Sub

    ''' <summary>
    ''' Backward loop so removal is index-safe. Null filters and filters whose field was cleared are
    ''' both dropped.
    ''' </summary>
    Private Shared Sub RemoveEmptyFilters(filters As List(Of SilaDecisionFilter))
        If filters Is Nothing Then Exit Sub

        For index As Integer = filters.Count - 1 To 0 Step -1
            Dim item As SilaDecisionFilter = filters(index)
            If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Field) Then
                filters.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Input is trimmed and lower-cased first, so "EQ" or " Gte " match. English and Arabic
    ''' spellings collapse to one symbol each; for example, "not_equal" and "!=" both become
    ''' "&lt;&gt;".
    ''' </summary>
    Private Shared Function NormalizeFilterOperator(value As String) As String
        Dim normalized As String = If(value, "").Trim().ToLowerInvariant()

        Select Case normalized
            Case "=", "eq", "equal", "equals", "يساوي"
                Return "="
            Case "<>", "!=", "not_equal", "not equals", "لا يساوي"
                Return "<>"
            Case ">", "gt", "greater_than", "أكبر من", "اكبر من", "أكثر من", "اكثر من"
                Return ">"
            Case ">=", "gte", "greater_than_or_equal", "أكبر من أو يساوي", "اكبر من أو يساوي"
                Return ">="
            Case "<", "lt", "less_than", "أقل من", "اقل من"
                Return "<"
            Case "<=", "lte", "less_than_or_equal", "أقل من أو يساوي", "اقل من أو يساوي"
                Return "<="
            Case "between", "بين"
                Return "between"
            ' Anything unrecognized, such as "like", silently becomes "=" instead of being
            ' rejected.
            Case Else
                If AllowedFilterOperators.Contains(normalized) Then Return normalized
                Return "="
        End Select
    End Function

    ''' <summary>
    ''' Builds a new list instead of editing in place. If two raw names resolve to the same
    ''' canonical name, only the first is kept, and the duplicate is dropped without a rejection
    ''' log.
    ''' </summary>
    Private Shared Function NormalizeItemRequestedFields(values As List(Of String), Optional logContext As SilaAiLogContext = Nothing) As List(Of String)
        Dim result As New List(Of String)()
        If values Is Nothing Then Return result

        For Each rawField In values
            Dim rejectionReason As String = ""
            Dim normalized As String = ResolveSupportedItemField(rawField, logContext, rejectionReason)
            If normalized = "" OrElse result.Contains(normalized) Then
                If normalized = "" Then
                    ' Falls back to a generic reason if the resolver left none.
                    LogRequestedFieldRejected(logContext, rawField, If(rejectionReason = "", "unsupported_item_requested_field", rejectionReason))
                End If
                Continue For
            End If

            LogRequestedFieldAccepted(logContext, rawField, normalized)
            result.Add(normalized)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Mirrors the item version using the account mapping. Duplicates after canonicalization are
    ''' dropped without logging.
    ''' </summary>
    Private Shared Function NormalizeAccountRequestedFields(values As List(Of String), Optional logContext As SilaAiLogContext = Nothing) As List(Of String)
        Dim result As New List(Of String)()
        If values Is Nothing Then Return result

        For Each rawField In values
            Dim rejectionReason As String = ""
            Dim normalized As String = ResolveSupportedAccountField(rawField, logContext, rejectionReason)
            If normalized = "" OrElse result.Contains(normalized) Then
                If normalized = "" Then
                    LogRequestedFieldRejected(logContext, rawField, If(rejectionReason = "", "unsupported_account_requested_field", rejectionReason))
                End If
                Continue For
            End If

            LogRequestedFieldAccepted(logContext, rawField, normalized)
            result.Add(normalized)
        Next

        Return result
    End Function

    Private Shared Sub LogRequestedFieldAccepted(logContext As SilaAiLogContext, fieldName As String, canonical As String)
    End Sub

    Private Shared Sub LogRequestedFieldRejected(logContext As SilaAiLogContext, fieldName As String, reason As String)
    End Sub

    Private Shared Sub LogInvalidFieldRemoval(logContext As SilaAiLogContext, requestedField As String, reason As String, fieldKind As String)
    End Sub

    ''' <summary>
    ''' Resolves in three stages: an empty input is rejected, the alias mapping must yield a
    ''' supported canonical name, and the schema must hold a definition for it. rejectionReason is
    ''' reset on entry so a stale value from the caller never leaks.
    ''' </summary>
    Private Shared Function ResolveSupportedItemField(value As String,
                                                      logContext As SilaAiLogContext,
                                                      ByRef rejectionReason As String) As String
        rejectionReason = ""
        Dim raw As String = If(value, "").Trim()
        If raw = "" Then
            rejectionReason = "empty_item_field"
            Return ""
        End If

        Dim canonical As String = NormalizeItemField(raw)
        LogCanonicalAudit(logContext, raw, canonical)

        If canonical = "" Then
            rejectionReason = "unsupported_item_requested_field"
            LogCanonicalRejection(logContext, raw, canonical, rejectionReason)
            Return ""
        End If

        ' The returned name comes from the schema definition, which may differ in form from the
        ' intermediate canonical string.
        Return ResolveCanonicalFromSchema(raw, canonical, logContext, rejectionReason)
    End Function

    Private Shared Function ResolveSupportedAccountField(value As String,
                                                         logContext As SilaAiLogContext,
                                                         ByRef rejectionReason As String) As String
        rejectionReason = ""
        Dim raw As String = If(value, "").Trim()
        If raw = "" Then
            rejectionReason = "empty_account_field"
            Return ""
        End If

        Dim canonical As String = NormalizeAccountField(raw)
        LogCanonicalAudit(logContext, raw, canonical)

        If canonical = "" Then
            rejectionReason = "unsupported_account_requested_field"
            LogCanonicalRejection(logContext, raw, canonical, rejectionReason)
            Return ""
        End If

        Return ResolveCanonicalFromSchema(raw, canonical, logContext, rejectionReason)
    End Function

    ''' <summary>
    ''' Final gate shared by items and accounts. On success the reason is cleared and the
    ''' definition's CanonicalName is returned; on failure both rejection logs receive the same
    ''' reason.
    ''' </summary>
    Private Shared Function ResolveCanonicalFromSchema(rawValue As String,
                                                       canonical As String,
                                                       logContext As SilaAiLogContext,
                                                       ByRef rejectionReason As String) As String
        Dim definition As SilaCanonicalFieldDefinition = Nothing
        ' OrElse also rejects a successful lookup that yielded no definition, so a definition is
        ' always present past this point.
        If Not SilaSchemaCatalog.TryGetCanonicalFieldDefinition(canonical, definition) OrElse definition Is Nothing Then
            rejectionReason = "unsupported_canonical_field_by_schema_reference"
            LogCanonicalRejection(logContext, rawValue, canonical, rejectionReason)
            LogInvalidFieldRemoval(logContext, rawValue, rejectionReason, "requested_field")
            Return ""
        End If

        rejectionReason = ""
        Return definition.CanonicalName
    End Function

    Private Shared Sub LogCanonicalAudit(logContext As SilaAiLogContext, rawValue As String, canonical As String)
    End Sub

    Private Shared Sub LogCanonicalRejection(logContext As SilaAiLogContext, rawValue As String, canonical As String, rejectionReason As String)
    End Sub

    ''' <summary>
    ''' The business-rules mapper is tried first and accepted only if the catalog supports its
    ''' answer. Otherwise the local alias table is used; for example, "stock" becomes
    ''' "item_balance".
    ''' </summary>
    Private Shared Function NormalizeItemField(value As String) As String
        Dim canonical As String = SilaBusinessRules.NormalizeItemFieldName(value)
        If canonical <> "" AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(canonical) Then Return canonical

        Select Case If(value, "").Trim().ToLowerInvariant()
            Case "category", "category_name"
                canonical = "item_category"
            Case "group", "group_name"
                canonical = "item_group"
            Case "classification", "classification_name"
                canonical = "item_classification"
            Case "balance", "stock", "stock_balance", "item_melsavel"
                canonical = "item_balance"
            Case "reorder_level", "minimum_balance", "itemrasedlow"
                canonical = "item_reorder_level"
            Case "price", "selling_price", "itemsar"
                canonical = "item_price"
            Case "cost"
                canonical = "item_cost"
            Case "id", "itemid"
                canonical = "item_id"
            Case "name"
                canonical = "item_name"
            ' If no alias matches, canonical keeps the mapper's rejected value, and the check
            ' below rejects it again, returning an empty string.
            Case Else
        End Select

        If canonical <> "" AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(canonical) Then Return canonical
        Return ""
    End Function

    ''' <summary>
    ''' Same two-step lookup as the item version. Several aliases can map to one name; for example,
    ''' "treenum" and "code" both become "account_code".
    ''' </summary>
    Private Shared Function NormalizeAccountField(value As String) As String
        Dim canonical As String = SilaBusinessRules.NormalizeAccountFieldName(value)
        If canonical <> "" AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(canonical) Then Return canonical

        Select Case If(value, "").Trim().ToLowerInvariant()
            Case "id", "accountid", "treeid"
                canonical = "account_id"
            Case "name", "account", "account_name", "tree_name"
                canonical = "account_name"
            Case "code", "accountcode", "tree_num", "treenum"
                canonical = "account_code"
            Case "balance", "net_balance"
                canonical = "account_balance"
            Case "debit"
                canonical = "debit"
            Case "credit"
                canonical = "credit"
            Case "running_balance"
                canonical = "running_balance"
            Case "date", "document_date"
                canonical = "document_date"
            Case "document_type", "sheet_name"
                canonical = "document_type"
            Case "reference", "document_no", "document_number"
                canonical = "reference"
            Case "currency_id", "currid", "curr_id"
                canonical = "currency_id"
            Case "currency", "currency_name", "currname", "curr_name"
                canonical = "currency_name"
            Case "customer", "customer_name"
                canonical = "customer_name"
            Case Else
        End Select

        If canonical <> "" AndAlso SilaSchemaCatalog.IsSupportedCanonicalField(canonical) Then Return canonical
        Return ""
    End Function

    ''' <summary>
    ''' "statement" needs a single entity only for accounts. For example, ("statement", "items")
    ''' returns False, while ("statement", "Accounts ") returns True.
    ''' </summary>
    Private Shared Function RequiresSingleEntityByShape(queryShape As String, Optional domain As String = "") As Boolean
        Select Case If(queryShape, "").Trim().ToLowerInvariant()
            Case "single_lookup", "movement_report"
                Return True

            Case "statement"
                Return String.Equals(If(domain, "").Trim(), "accounts", StringComparison.OrdinalIgnoreCase)

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Text passes through the Arabic normalizer before comparing, so variant spellings that
    ''' normalize to one of these tokens also match.
    ''' </summary>
    Private Shared Function NormalizeDerivedItemFilterField(value As String) As String
        Select Case VelratoCanonicalTerms.NormalizeArabic(If(value, "")).Trim().ToLowerInvariant()
            Case "reorder_needed", "low_stock", "under_reorder_level"
                Return "reorder_needed"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' EnsureDefaults runs before the slots are read. Each slot is still null-checked individually
    ''' in NormalizeDecisionEntity.
    ''' </summary>
    Private Shared Sub NormalizeDecisionEntities(entities As SilaDecisionEntities)
        If entities Is Nothing Then Exit Sub

        entities.EnsureDefaults()
        NormalizeDecisionEntity(entities.Customer, "customer")
        NormalizeDecisionEntity(entities.Item, "item")
        NormalizeDecisionEntity(entities.Invoice, "invoice")
        NormalizeDecisionEntity(entities.Account, "account")
        NormalizeDecisionEntity(entities.Store, "store")
        NormalizeDecisionEntity(entities.Barcode, "barcode")
    End Sub

    Private Shared Sub NormalizeDecisionEntity(entityRef As SilaDecisionEntityRef, entityType As String)
        If entityRef Is Nothing Then Exit Sub

        ' The type is taken from the slot, not from the incoming data, so a mislabelled reference
        ' is relabelled to match where it sits.
        entityRef.EntityType = If(entityType, "").Trim().ToLowerInvariant()
        entityRef.Text = If(entityRef.Text, "").Trim()
        entityRef.Name = If(entityRef.Name, "").Trim()
        entityRef.Code = If(entityRef.Code, "").Trim()
    End Sub

    ''' <summary>
    ''' Deep copy by JSON round trip, so the copy carries only what Json.NET serializes and reads
    ''' back. Any serialization error is swallowed and returns Nothing, which Validate reports as a
    ''' clone failure.
    ''' </summary>
    Private Shared Function CloneDecision(decision As SilaSemanticDecision) As SilaSemanticDecision
        If decision Is Nothing Then Return Nothing

        Try
            Return JsonConvert.DeserializeObject(Of SilaSemanticDecision)(JsonConvert.SerializeObject(decision))
        Catch
            Return Nothing
        End Try
    End Function

End Class
