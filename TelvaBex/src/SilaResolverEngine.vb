' Resolves the entity references in a query plan against stored data, then reports either a plan
' ready to run, a pick-one ambiguity, or a missing required entity. Resolve runs the stages in a
' fixed order: cost center, barcode then item, customer, account, store, document type. Resolve
' stops at the first stage that records an ambiguity, and also stops when the cost center is
' missing. Each stage shares the plan and the result, writing filters, clearing NeedsResolution
' entries, replacing entity refs, or setting ambiguity and missing-entity fields. ApplySelection
' later writes a user's pick, given by id, back into a plan. For account-balance reports, the
' account stage can fall back to third-level account group names read from ViewTree.
Option Explicit On
Option Strict Off

Imports System.Globalization

''' <summary>
''' Holds only shared members and cannot be inherited, so all state lives in the plan and result
''' objects passed between the methods.
''' </summary>
Public NotInheritable Class SilaResolverEngine

    ''' <summary>
    ''' The private constructor stops instances from being created, since every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Works on the plan returned by ClonePlan, not on the argument itself. The stage order
    ''' matters: later stages read filters and NeedsResolution entries that earlier stages wrote,
    ''' and each early return leaves the later stages unrun. The Catch block only rethrows, so
    ''' exceptions reach the caller unchanged.
    ''' </summary>
    Public Shared Function Resolve(plan As SilaQueryPlan, chatId As Long, Optional logContext As SilaAiLogContext = Nothing) As VelratoResolutionResult
        SilaAiRuntimeLogger.MarkStage(logContext, "resolution")
        Try
            Dim result As New VelratoResolutionResult()

            ' A null plan yields a result holding an empty plan, with no ambiguity and no missing
            ' entity.
            If plan Is Nothing Then
                result.Plan = New SilaQueryPlan()
                Return result
            End If

            Dim resolvedPlan As SilaQueryPlan = plan.ClonePlan()
            ' The date resolver receives DateRange as input, so it must not be null.
            If resolvedPlan.DateRange Is Nothing Then
                resolvedPlan.DateRange = New VelratoPlanDateRange()
            End If

            resolvedPlan.DateRange = SilaDateRangeResolver.Resolve(resolvedPlan.UserText, resolvedPlan.DateRange, logContext)
            ' Old ambiguities are dropped so that only the ones found in this pass remain, because
            ' AddAmbiguity appends to the plan's list as well as the result's.
            resolvedPlan.Ambiguities.Clear()
            result.Plan = resolvedPlan

            ResolveCostCenter(resolvedPlan, result, logContext)
            If result.HasAmbiguity Then
                Return result
            End If
            ' Only a missing cost center ends resolution here. A missing store or account set by a
            ' later stage does not stop the stages after it, and it survives the required-entity
            ' loop below because that loop fills the type only when it is still empty.
            If String.Equals(result.MissingRequiredEntityType, "cost_center", StringComparison.OrdinalIgnoreCase) Then
                Return result
            End If

            ResolveBarcodeThenItem(resolvedPlan, result, logContext)
            If result.HasAmbiguity Then
                Return result
            End If

            ResolveCustomer(resolvedPlan, result, logContext)
            If result.HasAmbiguity Then
                Return result
            End If

            ResolveAccount(resolvedPlan, result, logContext)
            If result.HasAmbiguity Then
                Return result
            End If

            ResolveStore(resolvedPlan, result, logContext)
            If result.HasAmbiguity Then
                Return result
            End If

            ResolveDocumentType(resolvedPlan, result, logContext)
            If result.HasAmbiguity Then
                Return result
            End If

            ' Only the first unresolved required type is handled, because both paths below leave
            ' the loop. For example, if customer has Id 12 and item has no Id, the type becomes
            ' "item" and the message is built from the item ref. This check looks only for a
            ' positive Id, not the Resolved flag that HasResolvedEntity also requires.
            For Each requiredEntityType In SilaBusinessRules.GetRequiredEntityTypes(resolvedPlan)
                Dim entityRef = resolvedPlan.Entities.GetRef(requiredEntityType)
                If entityRef IsNot Nothing AndAlso entityRef.Id.HasValue AndAlso entityRef.Id.Value > 0 Then Continue For
                If String.IsNullOrWhiteSpace(result.MissingRequiredEntityType) Then
                    result.MissingRequiredEntityType = requiredEntityType
                End If
                ' A message already set by a stage wins, and the type that stage set is kept as
                ' well.
                If Not String.IsNullOrWhiteSpace(result.MissingRequiredEntityMessage) Then Exit For
                result.MissingRequiredEntityMessage = BuildMissingRequiredEntityMessage(requiredEntityType, entityRef)
                Exit For
            Next

            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Mutates and returns the plan it is given, with no clone. A null plan or null Entities is
    ''' replaced first. The aliases "tree", "tree_cost" and "sheet" map to account, cost center and
    ''' document type. If the lookup finds nothing, the plan is returned without selection changes.
    ''' </summary>
    Public Shared Function ApplySelection(plan As SilaQueryPlan, entityType As String, entityId As Integer, Optional logContext As SilaAiLogContext = Nothing) As SilaQueryPlan
        If plan Is Nothing Then plan = New SilaQueryPlan()
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()

        Dim normalizedEntityType = If(entityType, "").Trim().ToLowerInvariant()
        Dim selectedEntity As VelratoEntityRef = Nothing

        Select Case normalizedEntityType
            ' The barcode is cleared because ResolveBarcodeThenItem would otherwise resolve it
            ' again and replace the chosen item.
            Case "item"
                selectedEntity = SilaItemResolver.LookupById(entityId)
                If selectedEntity IsNot Nothing Then
                    plan.Entities.Item = selectedEntity
                    ClearEntity(plan.Entities.Barcode)
                    RemoveNeedResolution(plan, "barcode")
                End If
            Case "customer"
                selectedEntity = SilaTreeResolver.LookupById(entityId, "customer", logContext)
                If selectedEntity IsNot Nothing Then plan.Entities.Customer = selectedEntity
            Case "account", "tree"
                selectedEntity = SilaTreeResolver.LookupById(entityId, "account", logContext)
                If selectedEntity IsNot Nothing Then plan.Entities.Account = selectedEntity
            Case "store"
                selectedEntity = SilaStoreResolver.LookupById(entityId, Nothing)
                If selectedEntity IsNot Nothing Then plan.Entities.Store = selectedEntity
            ' The same filters as ResolveCostCenter are written, so a later Resolve finds a
            ' numeric tree_cost_id and skips the lookup.
            Case "cost_center", "tree_cost"
                selectedEntity = VelratoCostCenterResolver.LookupById(entityId, logContext)
                If selectedEntity IsNot Nothing Then
                    plan.Entities.CostCenter = selectedEntity
                    SetOrAddFilter(plan, "tree_cost_id", "=", entityId.ToString(CultureInfo.InvariantCulture))
                    SetOrAddFilter(plan, "tree_cost_name", "=", selectedEntity.Name)
                    RemoveNeedResolution(plan, "cost_center")
                    RemoveNeedResolution(plan, "tree_cost")
                End If
            ' A document type is kept only as filters, not as an entity. ResolveDocumentType then
            ' sees a numeric document_type filter and takes its early exit.
            Case "document_type", "sheet"
                selectedEntity = VelratoSheetResolver.LookupById(entityId, logContext)
                If selectedEntity IsNot Nothing Then
                    SetOrAddFilter(plan, "document_type", "=", entityId.ToString(CultureInfo.InvariantCulture))
                    SetOrAddFilter(plan, "document_type_name", "=", selectedEntity.Name)
                    RemoveNeedResolution(plan, "document_type")
                    RemoveNeedResolution(plan, "sheet")
                    LogInvoiceSheetScopeApplied(plan, entityId, selectedEntity.Name, "callback_selection", logContext)
                End If
        End Select

        ' Removing the normalized type also removes its alias through RemoveNeedResolution, so
        ' "tree" clears both "tree" and "account". FollowupMode "none" replaces the "pick_one"
        ' that AddAmbiguity set.
        If selectedEntity IsNot Nothing Then
            RemoveNeedResolution(plan, normalizedEntityType)
            plan.Ambiguities.Clear()
            plan.FollowupMode = "none"
        End If

        Return plan
    End Function

    ''' <summary>
    ''' The checks run in this order: an existing numeric tree_cost_id filter, then the presence of
    ''' a user value, then an already-resolved ref, then the resolver. Suggestions become an
    ''' ambiguity. With no match and no suggestions, the cost center is marked missing, and Resolve
    ''' stops.
    ''' </summary>
    Private Shared Sub ResolveCostCenter(plan As SilaQueryPlan, result As VelratoResolutionResult, logContext As SilaAiLogContext)
        If plan Is Nothing OrElse plan.Entities Is Nothing OrElse plan.Entities.CostCenter Is Nothing Then Exit Sub

        Dim existingFilterValue = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_id")
        Dim ignored As Decimal = 0
        ' Only whether the value parses matters; the parsed number is discarded. For example, "15"
        ' parses and ends the stage, while a name string does not and falls through.
        If existingFilterValue <> "" AndAlso Decimal.TryParse(existingFilterValue, NumberStyles.Any, CultureInfo.InvariantCulture, ignored) Then
            RemoveNeedResolution(plan, "cost_center")
            RemoveNeedResolution(plan, "tree_cost")
            Exit Sub
        End If

        ' With no user value, the NeedsResolution entries are left as they are.
        If Not plan.Entities.CostCenter.HasUserValue() Then Exit Sub

        If HasResolvedEntity(plan.Entities.CostCenter) Then
            ' An already-resolved ref still gets its filters written, so the query carries the id
            ' and name.
            SetOrAddFilter(plan, "tree_cost_id", "=", plan.Entities.CostCenter.Id.Value.ToString(CultureInfo.InvariantCulture))
            SetOrAddFilter(plan, "tree_cost_name", "=", plan.Entities.CostCenter.Name)
            RemoveNeedResolution(plan, "cost_center")
            RemoveNeedResolution(plan, "tree_cost")
            Exit Sub
        End If

        Dim costCenterResolution = VelratoCostCenterResolver.Resolve(plan.Entities.CostCenter, logContext)
        If costCenterResolution.IsResolved Then
            plan.Entities.CostCenter = costCenterResolution.ResolvedEntity
            SetOrAddFilter(plan, "tree_cost_id", "=", costCenterResolution.ResolvedEntity.Id.Value.ToString(CultureInfo.InvariantCulture))
            SetOrAddFilter(plan, "tree_cost_name", "=", costCenterResolution.ResolvedEntity.Name)
            RemoveNeedResolution(plan, "cost_center")
            RemoveNeedResolution(plan, "tree_cost")
            Exit Sub
        End If

        If costCenterResolution.Suggestions IsNot Nothing AndAlso costCenterResolution.Suggestions.Count > 0 Then
            AddAmbiguity(result, plan, "cost_center", costCenterResolution.SourceText, "cost_center_ambiguous", costCenterResolution.Suggestions)
            Exit Sub
        End If

        result.MissingRequiredEntityType = "cost_center"
        result.MissingRequiredEntityMessage = "لم أجد مركز تكلفة مطابقاً للاسم المذكور."
    End Sub

    ''' <summary>
    ''' Item-list queries need no single item, so both entries are dropped. Barcode text that does
    ''' not look like a barcode is moved into the item text, but only when the item has no user
    ''' value. The barcode is then cleared and the value goes through item resolution. A barcode
    ''' that neither resolves nor is ambiguous also falls through to item resolution.
    ''' </summary>
    Private Shared Sub ResolveBarcodeThenItem(plan As SilaQueryPlan, result As VelratoResolutionResult, logContext As SilaAiLogContext)
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()

        If SilaBusinessRules.IsItemListQuery(plan) Then
            RemoveNeedResolution(plan, "item")
            RemoveNeedResolution(plan, "barcode")
            Exit Sub
        End If

        If plan.Entities.Barcode IsNot Nothing AndAlso plan.Entities.Barcode.HasUserValue() Then
            Dim barcodeValue = FirstEntityValue(plan.Entities.Barcode)
            If barcodeValue <> "" AndAlso Not SilaBusinessRules.IsLikelyBarcodeValue(barcodeValue) Then
                If plan.Entities.Item Is Nothing Then
                    plan.Entities.Item = New VelratoEntityRef("item")
                End If
                If Not plan.Entities.Item.HasUserValue() Then
                    plan.Entities.Item.Text = barcodeValue
                End If
                ClearEntity(plan.Entities.Barcode)
                RemoveNeedResolution(plan, "barcode")
            Else
                Dim barcodeResolution = SilaBarcodeResolver.Resolve(barcodeValue)
                ' A matched barcode supplies the item ref and ends the stage, so the item text is
                ' never looked up.
                If barcodeResolution.IsResolved Then
                    plan.Entities.Barcode.Resolved = True
                    plan.Entities.Item = barcodeResolution.ResolvedEntity
                    RemoveNeedResolution(plan, "barcode")
                    RemoveNeedResolution(plan, "item")
                    Exit Sub
                ElseIf barcodeResolution.IsAmbiguous Then
                    ' The ambiguity is recorded under "item", not "barcode", so an ApplySelection
                    ' with "item" answers it.
                    AddAmbiguity(result, plan, "item", barcodeResolution.SourceText, "barcode_matches_multiple_items", barcodeResolution.Suggestions)
                    Exit Sub
                End If
            End If
        End If

        If plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.HasUserValue() Then
            If HasResolvedEntity(plan.Entities.Item) Then
                RemoveNeedResolution(plan, "item")
                Exit Sub
            End If

            Dim itemResolution = SilaItemResolver.Resolve(plan.Entities.Item, logContext)
            If itemResolution.IsResolved Then
                plan.Entities.Item = itemResolution.ResolvedEntity
                RemoveNeedResolution(plan, "item")
                Exit Sub
            ElseIf itemResolution.Suggestions IsNot Nothing AndAlso itemResolution.Suggestions.Count > 0 Then
                AddAmbiguity(result, plan, "item", itemResolution.SourceText, "item_name_ambiguous", itemResolution.Suggestions)
            End If
        End If
    End Sub

    ''' <summary>
    ''' In the accounts domain, the customer need is dropped without a lookup, and ResolveAccount
    ''' may later reuse the customer as the account. An unmatched customer with no ambiguity records
    ''' nothing, unlike ResolveStore.
    ''' </summary>
    Private Shared Sub ResolveCustomer(plan As SilaQueryPlan, result As VelratoResolutionResult, Optional logContext As SilaAiLogContext = Nothing)
        If plan.Entities Is Nothing OrElse plan.Entities.Customer Is Nothing Then Exit Sub

        If String.Equals(If(plan.Domain, ""), "accounts", StringComparison.OrdinalIgnoreCase) Then
            RemoveNeedResolution(plan, "customer")
            Exit Sub
        End If

        If Not plan.Entities.Customer.HasUserValue() Then Exit Sub
        If HasResolvedEntity(plan.Entities.Customer) Then
            RemoveNeedResolution(plan, "customer")
            Exit Sub
        End If

        Dim resolution = SilaTreeResolver.Resolve(plan.Entities.Customer, "customer", logContext)
        If resolution.IsResolved Then
            plan.Entities.Customer = resolution.ResolvedEntity
            RemoveNeedResolution(plan, "customer")
        ElseIf resolution.IsAmbiguous Then
            AddAmbiguity(result, plan, "customer", resolution.SourceText, "customer_name_ambiguous", resolution.Suggestions)
        End If
    End Sub

    ''' <summary>
    ''' There are three paths. The first handles an accounts-domain plan that does not need a single
    ''' account, and it probes for an account group. The second resolves an account that has user
    ''' text. The third promotes a resolved customer to the account.
    ''' </summary>
    Private Shared Sub ResolveAccount(plan As SilaQueryPlan, result As VelratoResolutionResult, Optional logContext As SilaAiLogContext = Nothing)
        If plan.Entities Is Nothing Then Exit Sub

        ' A group filter already in the plan settles the account. Otherwise, probe text from the
        ' account entity, or text after the keywords in the user text, is tried against the group
        ' names. Empty probe text just drops the need.
        If String.Equals(If(plan.Domain, ""), "accounts", StringComparison.OrdinalIgnoreCase) AndAlso Not SilaBusinessRules.RequiresSingleAccount(plan) Then
            If HasAccountGroupScopeFilter(plan) Then
                RemoveNeedResolution(plan, "account")
            Else
                Dim accountGroupProbeText = GetAccountGroupFallbackProbeText(plan)
                If accountGroupProbeText <> "" Then
                    ' A False return means the fallback did not apply or found nothing, so the
                    ' account is marked missing. A True return means the fallback has already set
                    ' or cleared the missing fields itself.
                    If Not TryApplyAccountGroupScopeFallback(plan, result, accountGroupProbeText, logContext) Then
                        result.MissingRequiredEntityType = "account"
                        result.MissingRequiredEntityMessage = "لم أجد حسابًا أو عميلًا مطابقًا للاسم المذكور."
                    End If
                Else
                    RemoveNeedResolution(plan, "account")
                End If
            End If
            Exit Sub
        End If

        If plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.HasUserValue() Then
            If HasResolvedEntity(plan.Entities.Account) Then
                RemoveNeedResolution(plan, "account")
                Exit Sub
            End If

            ' The text is read before Resolve, because a resolved entity replaces this ref.
            Dim accountText = FirstEntityValue(plan.Entities.Account)
            Dim resolution = SilaTreeResolver.Resolve(plan.Entities.Account, "account", logContext)
            If resolution.IsResolved Then
                plan.Entities.Account = resolution.ResolvedEntity
                RemoveNeedResolution(plan, "account")
            ElseIf resolution.IsAmbiguous Then
                AddAmbiguity(result, plan, "account", resolution.SourceText, "account_name_ambiguous", resolution.Suggestions)
            ElseIf accountText <> "" AndAlso Not TryApplyAccountGroupScopeFallback(plan, result, accountText, logContext) Then
                result.MissingRequiredEntityType = "account"
                If SilaBusinessRules.IsReceiptsPlan(plan) Then
                    result.MissingRequiredEntityMessage = "لم أجد حسابًا مطابقًا للاسم المذكور في تقرير الإيصالات."
                ElseIf SilaBusinessRules.IsInvoicesPlan(plan) Then
                    result.MissingRequiredEntityMessage = "لم أجد حسابًا مطابقًا للاسم المذكور في تقرير الفواتير."
                Else
                    result.MissingRequiredEntityMessage = "لم أجد حسابًا أو عميلًا مطابقًا للاسم المذكور."
                End If
            End If
            Exit Sub
        End If

        ' This comparison is exact and case-sensitive. An accounts-domain plan reaches it only
        ' when RequiresSingleAccount is true, because otherwise the branch above has already
        ' exited.
        If plan.Domain = "accounts" AndAlso plan.Entities.Customer IsNot Nothing Then
            If plan.Entities.Customer.Id.HasValue Then
                If plan.Entities.Account Is Nothing OrElse Not plan.Entities.Account.Id.HasValue Then
                    ' Account and Customer now hold the same reference, so a later change through
                    ' either one is seen through both.
                    plan.Entities.Account = plan.Entities.Customer
                    RemoveNeedResolution(plan, "account")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the item stage, a store with neither a match nor suggestions is marked missing.
    ''' Resolve still continues to the document-type stage, and the final loop keeps this store type
    ''' and message.
    ''' </summary>
    Private Shared Sub ResolveStore(plan As SilaQueryPlan, result As VelratoResolutionResult, logContext As SilaAiLogContext)
        If plan.Entities Is Nothing OrElse plan.Entities.Store Is Nothing OrElse Not plan.Entities.Store.HasUserValue() Then Exit Sub
        If HasResolvedEntity(plan.Entities.Store) Then
            RemoveNeedResolution(plan, "store")
            Exit Sub
        End If

        Dim resolution = SilaStoreResolver.Resolve(plan.Entities.Store, logContext)
        If resolution.IsResolved Then
            plan.Entities.Store = resolution.ResolvedEntity
            RemoveNeedResolution(plan, "store")
        ElseIf resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            AddAmbiguity(result, plan, "store", resolution.SourceText, "store_name_ambiguous", resolution.Suggestions)
        Else
            result.MissingRequiredEntityType = "store"
            result.MissingRequiredEntityMessage = "لم أجد مخزنًا مطابقًا للاسم المذكور."
        End If
    End Sub

    ''' <summary>
    ''' Runs only for invoice or receipts plans whose NeedsResolution lists "document_type" or
    ''' "sheet". Any other plan passes through untouched.
    ''' </summary>
    Private Shared Sub ResolveDocumentType(plan As SilaQueryPlan, result As VelratoResolutionResult, logContext As SilaAiLogContext)
        If plan Is Nothing OrElse Not (SilaBusinessRules.IsInvoicesPlan(plan) OrElse SilaBusinessRules.IsReceiptsPlan(plan)) Then Exit Sub
        If plan.NeedsResolution Is Nothing OrElse Not plan.NeedsResolution.Exists(Function(item) String.Equals(If(item, ""), "document_type", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(If(item, ""), "sheet", StringComparison.OrdinalIgnoreCase)) Then Exit Sub
        Dim existingFilterValue = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")
        Dim ignored As Decimal = 0
        ' A numeric filter already present settles the type. Its id is truncated for logging, so
        ' "7.9" gives 7.
        If existingFilterValue <> "" AndAlso Decimal.TryParse(existingFilterValue, NumberStyles.Any, CultureInfo.InvariantCulture, ignored) Then
            RemoveNeedResolution(plan, "document_type")
            RemoveNeedResolution(plan, "sheet")
            SilaBusinessRules.IsReceiptsPlan(plan)
            Dim existingSheetId = Convert.ToInt32(Decimal.Truncate(ignored))
            LogInvoiceSheetScopeApplied(plan, existingSheetId, SilaSqlFilterBuilder.GetFilterValue(plan, "document_type_name"), "existing_document_type_filter", logContext)
            Exit Sub
        End If

        ' The hint comes from receipt_book_type for receipts and from invoice_document_kind for
        ' invoices, and the same variable carries either one.
        Dim receiptBookTypeValue = ""
        If SilaBusinessRules.IsReceiptsPlan(plan) Then
            receiptBookTypeValue = SilaSqlFilterBuilder.GetFilterValue(plan, "receipt_book_type")
        Else
            receiptBookTypeValue = SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_document_kind")
        End If
        ' The resolver that runs depends on the plan kind, and each one gets the hint plus the raw
        ' user text.
        Dim resolution = If(SilaBusinessRules.IsReceiptsPlan(plan), VelratoSheetResolver.ResolveReceiptBookType(receiptBookTypeValue, If(plan.UserText, ""), logContext), VelratoSheetResolver.ResolveInvoiceDocumentKind(receiptBookTypeValue, If(plan.UserText, ""), logContext))
        If resolution IsNot Nothing AndAlso resolution.IsResolved Then
            SetOrAddFilter(plan, "document_type", "=", resolution.ResolvedEntity.Id.Value.ToString(CultureInfo.InvariantCulture))
            SetOrAddFilter(plan, "document_type_name", "=", resolution.ResolvedEntity.Name)
            RemoveNeedResolution(plan, "document_type")
            RemoveNeedResolution(plan, "sheet")
            SilaBusinessRules.IsReceiptsPlan(plan)
            LogInvoiceSheetScopeApplied(plan, resolution.ResolvedEntity.Id.Value, resolution.ResolvedEntity.Name, "resolver", logContext)
        ElseIf resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            ' The ambiguity's source text is the hint filter value, not the user text.
            AddAmbiguity(result, plan, "document_type", receiptBookTypeValue, "document_type_ambiguous", resolution.Suggestions)
        Else
            result.MissingRequiredEntityType = "document_type"
            result.MissingRequiredEntityMessage = "لم أتمكن من تحديد نوع الدفتر المطلوب. اختر نوع الدفتر أو اكتب اسمه بشكل أوضح."
        End If
    End Sub

    ''' <summary>
    ''' Builds sheet metadata only for invoice plans that are not detail plans, not print actions,
    ''' and not the invoice_movement_report measure. Receipts plans exit at the first check.
    ''' </summary>
    Private Shared Sub LogInvoiceSheetScopeApplied(plan As SilaQueryPlan, sheetId As Integer, sheetName As String, source As String, logContext As SilaAiLogContext)
        If plan Is Nothing OrElse Not SilaBusinessRules.IsInvoicesPlan(plan) Then Exit Sub
        Dim currentMeasure = (If(plan.Measure, "")).Trim().ToLowerInvariant()
        If SilaBusinessRules.IsInvoiceDetailPlan(plan) Then Exit Sub
        If String.Equals(If(plan.Action, ""), "print", StringComparison.OrdinalIgnoreCase) Then Exit Sub
        If String.Equals(currentMeasure, "invoice_movement_report", StringComparison.OrdinalIgnoreCase) Then Exit Sub
        Dim metadata As New Dictionary(Of String, Object) From {
            {"sheet_id", sheetId},
            {"sheet_name", If(sheetName, "")},
            {"measure", If(plan.Measure, "")},
            {"query_shape", If(plan.QueryShape, "")},
            {"source", If(source, "")}
        }
    End Sub

    ''' <summary>
    ''' Returns False when the fallback does not apply: a non-accounts domain, a statement-style
    ''' request, or no candidate groups. True covers two outcomes, either an exact match applied
    ''' with the missing fields cleared, or the missing type set to "account_group" with a
    ''' suggestion list. True therefore does not mean the account was resolved.
    ''' </summary>
    Private Shared Function TryApplyAccountGroupScopeFallback(plan As SilaQueryPlan, result As VelratoResolutionResult, accountText As String, logContext As SilaAiLogContext) As Boolean
        If plan Is Nothing OrElse result Is Nothing Then Return False
        If Not String.Equals(If(plan.Domain, ""), "accounts", StringComparison.OrdinalIgnoreCase) Then Return False
        If Not IsAccountBalanceReportLikeRequest(plan) Then Return False

        Dim suggestions = FindSimilarAccountGroupScopes(accountText, logContext)
        If suggestions.Count = 0 Then Return False

        ' Candidates arrive sorted by score, highest first, and exact matches score 1, so only the
        ' top candidate is checked for exactness.
        Dim firstMatch = suggestions(0)
        If firstMatch.IsExact Then
            ApplyAccountGroupScopeToPlan(plan, firstMatch.GroupName, logContext)
            result.MissingRequiredEntityType = ""
            result.MissingRequiredEntityMessage = ""
            Return True
        End If

        result.MissingRequiredEntityType = "account_group"
        result.MissingRequiredEntityMessage = BuildAccountGroupSuggestionMessage(accountText, suggestions)
        Return True
    End Function

    ''' <summary>
    ''' Statement measures and the statement query shape are never treated as balance reports.
    ''' Otherwise the result depends only on whether the raw user text contains one of the report or
    ''' balance keywords.
    ''' </summary>
    Private Shared Function IsAccountBalanceReportLikeRequest(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False

        Dim userText = If(plan.UserText, "")
        If String.Equals(If(plan.Measure, ""), "account_statement", StringComparison.OrdinalIgnoreCase) Then Return False
        If String.Equals(If(plan.Measure, ""), "account_statement_with_items", StringComparison.OrdinalIgnoreCase) Then Return False
        If String.Equals(If(plan.QueryShape, ""), "statement", StringComparison.OrdinalIgnoreCase) Then Return False

        Return VelratoCanonicalTerms.ContainsAny(userText, {"تقرير", "حسابات", "أرصدة", "ارصدة", "كشف أرصدة", "كشف ارصدة"})
    End Function

    ''' <summary>
    ''' The account entity's own text is preferred. Otherwise, for balance-report-like requests
    ''' only, the text after the first matching keyword is taken, with the longer phrases listed
    ''' before the bare word.
    ''' </summary>
    Private Shared Function GetAccountGroupFallbackProbeText(plan As SilaQueryPlan) As String
        If plan Is Nothing Then Return ""

        If plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.HasUserValue() Then
            Dim accountText = FirstEntityValue(plan.Entities.Account)
            If accountText <> "" Then Return accountText
        End If

        Dim userText = If(plan.UserText, "")
        If Not IsAccountBalanceReportLikeRequest(plan) Then Return ""

        Return VelratoCanonicalTerms.ExtractTextAfterKeywords(userText, {"أرصدة حساب", "ارصدة حساب", "تقرير حساب", "الحساب", "حساب"})
    End Function

    ''' <summary>
    ''' A non-blank value on any of the three group-level field names counts as an existing group
    ''' scope.
    ''' </summary>
    Private Shared Function HasAccountGroupScopeFilter(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Dim fieldName = (If(filterItem.Field, "")).Trim().ToLowerInvariant()
            If fieldName = "account_group" OrElse fieldName = "tree_name_3" OrElse fieldName = "account_tree_level_3" Then
                If Not String.IsNullOrWhiteSpace(filterItem.Value) Then Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Turns the plan into a PDF list report of account names and balances for one group. It
    ''' overwrites the measure, shape, action and detail level, replaces the requested fields, and
    ''' scopes the plan with a tree_name_3 filter.
    ''' </summary>
    Private Shared Sub ApplyAccountGroupScopeToPlan(plan As SilaQueryPlan, groupName As String, logContext As SilaAiLogContext)
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        If plan.RequestedFields Is Nothing Then plan.RequestedFields = New List(Of String)()
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()

        plan.Measure = "account_group_balance_report"
        plan.QueryShape = "list_report"
        plan.RequiresSingleEntity = False
        plan.Action = "list"
        plan.DetailLevel = "list"
        plan.OutputPreference = "pdf"

        plan.RequestedFields.Clear()
        plan.RequestedFields.Add("account_name")
        plan.RequestedFields.Add("account_balance")

        SetOrAddFilter(plan, "tree_name_3", "=", groupName)
        RemoveNeedResolution(plan, "account")
        RemoveNeedResolution(plan, "customer")

    End Sub

    ''' <summary>
    ''' Updates the first filter whose field matches, ignoring case, in place. Otherwise it appends
    ''' one, so a call adds at most one filter, and later duplicates of the field are left
    ''' untouched.
    ''' </summary>
    Private Shared Sub SetOrAddFilter(plan As SilaQueryPlan, fieldName As String, operatorName As String, value As String)
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            If String.Equals(If(filterItem.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) Then
                filterItem.Operator = operatorName
                filterItem.Value = value
                Return
            End If
        Next

        plan.Filters.Add(New VelratoPlanFilter() With {
            .Field = fieldName,
            .Operator = operatorName,
            .Value = value
        })
    End Sub

    ''' <summary>
    ''' Score is the similarity to the search text, set to 1 when the normalized texts are equal.
    ''' </summary>
    Private Class AccountGroupScopeCandidate
        Public Property GroupName As String
        Public Property Score As Decimal
        Public Property IsExact As Boolean
    End Class

    ''' <summary>
    ''' Loads every distinct, trimmed third-level tree name and normalizes each the same way as the
    ''' search text. A name is kept if it matches exactly, scores at least 0.25, or either text
    ''' contains the other. The list is sorted by score, highest first, then by name, and the top 20
    ''' are returned.
    ''' </summary>
    Private Shared Function FindSimilarAccountGroupScopes(accountText As String, logContext As SilaAiLogContext) As List(Of AccountGroupScopeCandidate)
        Dim candidates As New List(Of AccountGroupScopeCandidate)()
        Dim normalizedNeedle = NormalizeAccountGroupSearchText(accountText)
        ' Text made only of removable words normalizes to empty, and an empty list is returned
        ' without running the query.
        If normalizedNeedle = "" Then Return candidates

        ' The query takes no parameters, and the filtering happens in memory below.
        Dim sql = "SELECT DISTINCT
  LTRIM(RTRIM(TreeName_3)) AS TreeName_3
FROM ViewTree
WHERE TreeName_3 IS NOT NULL
  AND LTRIM(RTRIM(TreeName_3)) <> N''
ORDER BY LTRIM(RTRIM(TreeName_3))"

        Dim dt = SilaSqlExecutor.ExecuteLookup(sql, Nothing, logContext)
        For Each row As DataRow In dt.Rows
            Dim originalName = Convert.ToString(row("TreeName_3")).Trim()
            If originalName = "" Then Continue For

            Dim normalizedName = NormalizeAccountGroupSearchText(originalName)
            If normalizedName = "" Then Continue For

            Dim score = VelratoCanonicalTerms.SimilarityScore(normalizedNeedle, normalizedName)
            Dim isExact = String.Equals(normalizedNeedle, normalizedName, StringComparison.OrdinalIgnoreCase)
            If isExact Then score = 1D

            ' The containment tests keep a short search text found inside a longer group name,
            ' even when its similarity score is low.
            If isExact OrElse score >= 0.25D OrElse normalizedName.Contains(normalizedNeedle) OrElse normalizedNeedle.Contains(normalizedName) Then
                candidates.Add(New AccountGroupScopeCandidate() With {
                    .GroupName = originalName,
                    .Score = score,
                    .IsExact = isExact
                })
            End If
        Next

        ' Sorts by score, highest first, and breaks ties by name, ignoring case, so the order is
        ' stable for equal scores.
        candidates.Sort(Function(left, right)
                            Dim scoreCompare = right.Score.CompareTo(left.Score)
                            If scoreCompare <> 0 Then Return scoreCompare
                            Return String.Compare(left.GroupName, right.GroupName, StringComparison.OrdinalIgnoreCase)
                        End Function)

        ' This evaluates to 20.
        Dim limit = Math.Max(1, 20)
        Return candidates.Take(limit).ToList()
    End Function

    ''' <summary>
    ''' Applies Arabic normalization and lowercasing, removes the report words listed below when
    ''' they stand as whole words, and then compacts whitespace. The group names and the search text
    ''' must pass through this same function to be compared.
    ''' </summary>
    Private Shared Function NormalizeAccountGroupSearchText(value As String) As String
        Dim normalized = (VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant())
        If normalized = "" Then Return ""

        Dim removableWords As String() = {"تقرير", "حساب", "حسابات", "رصيد", "ارصده", "ارصدة", "كشف", "قائمه", "قائمة"}
        For Each word In removableWords
            ' Padding with spaces on each pass lets a word at the start or end match as a whole
            ' word, without touching longer words that contain it.
            normalized = " " & normalized & " "
            normalized = normalized.Replace(" " & VelratoCanonicalTerms.NormalizeArabic(word).ToLowerInvariant() & " ", " ")
            normalized = normalized.Trim()
        Next

        Return VelratoCanonicalTerms.CompactSingleLine(normalized).ToLowerInvariant()
    End Function

    ''' <summary>
    ''' Starts with a header that quotes the compacted search text, then adds one dash-prefixed line
    ''' per group, up to 20. Null or blank names are skipped and do not count toward the limit.
    ''' </summary>
    Private Shared Function BuildAccountGroupSuggestionMessage(accountText As String, suggestions As List(Of AccountGroupScopeCandidate)) As String
        Dim cleanText = VelratoCanonicalTerms.CompactSingleLine(accountText)
        Dim lines As New List(Of String)
        lines.Add("لم أجد حسابًا مطابقًا لـ «" & cleanText & "». هل تقصد أحد هذه التصنيفات؟")

        Dim count As Integer = 0
        For Each suggestion In suggestions
            If suggestion Is Nothing OrElse String.IsNullOrWhiteSpace(suggestion.GroupName) Then Continue For
            count += 1
            ' The count is raised before this check, so the loop stops at the 21st valid
            ' suggestion.
            If count > Math.Max(1, 20) Then Exit For
            lines.Add("- " & suggestion.GroupName)
        Next

        Return String.Join(Environment.NewLine, lines.ToArray())
    End Function

    ''' <summary>
    ''' The ambiguity is added to both the result and the plan, and a null options list becomes an
    ''' empty one. HasAmbiguity is the flag that Resolve checks after each stage.
    ''' </summary>
    Private Shared Sub AddAmbiguity(result As VelratoResolutionResult, plan As SilaQueryPlan, entityType As String, sourceText As String, reason As String, options As List(Of VelratoSuggestionOption))
        Dim ambiguity As New VelratoPlanAmbiguity() With {
            .EntityType = entityType,
            .SourceText = sourceText,
            .Reason = reason,
            .Options = If(options, New List(Of VelratoSuggestionOption)())
        }

        result.HasAmbiguity = True
        result.Ambiguities.Add(ambiguity)
        plan.Ambiguities.Add(ambiguity)
        plan.FollowupMode = "pick_one"
    End Sub

    ''' <summary>
    ''' An item ref with user text gets a specific message. A positive integer such as "42" gives
    ''' the by-number message, while "0" or "abc" gives the by-name message with the normalized
    ''' text. Every other case uses the generic message from the business rules.
    ''' </summary>
    Private Shared Function BuildMissingRequiredEntityMessage(entityType As String, entityRef As VelratoEntityRef) As String
        If If(entityType, "").Trim().ToLowerInvariant() = "item" AndAlso entityRef IsNot Nothing AndAlso entityRef.HasUserValue() Then
            Dim rawItemRef = FirstEntityValue(entityRef)
            If rawItemRef <> "" Then
                Dim numericItemNo As Integer = 0
                If Integer.TryParse(rawItemRef, numericItemNo) AndAlso numericItemNo > 0 Then
                    Return "لم أجد صنفاً برقم " & numericItemNo.ToString(CultureInfo.InvariantCulture) & "."
                End If
                Return "لم أجد صنفًا مطابقًا لـ «" & SilaResultFormatter.NormalizeOutgoingText(rawItemRef, Nothing) & "». اكتب اسمًا أدق أو أرسل جزءًا آخر من اسم الصنف."
            End If
        End If
        Return SilaBusinessRules.BuildMissingEntityMessage(entityType)
    End Function

    ''' <summary>
    ''' Walks backwards so that RemoveAt does not shift entries that are still unchecked, and
    ''' removes every match. The account/tree and cost_center/tree_cost pairs alias in both
    ''' directions. For example, removing "account" from {"Tree","store","account"} leaves
    ''' {"store"}. Document_type and sheet have no alias here, so callers remove both.
    ''' </summary>
    Private Shared Sub RemoveNeedResolution(plan As SilaQueryPlan, entityType As String)
        If plan Is Nothing OrElse plan.NeedsResolution Is Nothing Then Exit Sub

        Dim targetType = If(entityType, "").Trim().ToLowerInvariant()
        For index = plan.NeedsResolution.Count - 1 To 0 Step -1
            If String.Equals(plan.NeedsResolution(index), targetType, StringComparison.OrdinalIgnoreCase) OrElse
               (targetType = "account" AndAlso String.Equals(plan.NeedsResolution(index), "tree", StringComparison.OrdinalIgnoreCase)) OrElse
               (targetType = "tree" AndAlso String.Equals(plan.NeedsResolution(index), "account", StringComparison.OrdinalIgnoreCase)) OrElse
               (targetType = "cost_center" AndAlso String.Equals(plan.NeedsResolution(index), "tree_cost", StringComparison.OrdinalIgnoreCase)) OrElse
               (targetType = "tree_cost" AndAlso String.Equals(plan.NeedsResolution(index), "cost_center", StringComparison.OrdinalIgnoreCase)) Then
                plan.NeedsResolution.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both the Resolved flag and a positive Id are required, so an Id of 0 or a ref not flagged
    ''' Resolved counts as unresolved.
    ''' </summary>
    Private Shared Function HasResolvedEntity(entityRef As VelratoEntityRef) As Boolean
        Return entityRef IsNot Nothing AndAlso entityRef.Resolved AndAlso entityRef.Id.HasValue AndAlso entityRef.Id.Value > 0
    End Function

    ''' <summary>
    ''' Returns the trimmed Text, else Name, else Code, skipping blank ones, and returns an empty
    ''' string when all are blank.
    ''' </summary>
    Private Shared Function FirstEntityValue(entityRef As VelratoEntityRef) As String
        If entityRef Is Nothing Then Return ""

        If Not String.IsNullOrWhiteSpace(entityRef.Text) Then Return entityRef.Text.Trim()
        If Not String.IsNullOrWhiteSpace(entityRef.Name) Then Return entityRef.Name.Trim()
        If Not String.IsNullOrWhiteSpace(entityRef.Code) Then Return entityRef.Code.Trim()
        Return ""
    End Function

    ''' <summary>
    ''' Resets the ref in place instead of replacing it, so anything holding the same reference sees
    ''' the cleared values.
    ''' </summary>
    Private Shared Sub ClearEntity(entityRef As VelratoEntityRef)
        If entityRef Is Nothing Then Exit Sub
        entityRef.Text = ""
        entityRef.Name = ""
        entityRef.Code = ""
        entityRef.Id = Nothing
        entityRef.MatchMode = ""
        entityRef.Resolved = False
    End Sub

End Class
