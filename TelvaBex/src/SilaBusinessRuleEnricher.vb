''' <summary>
''' Enrich applies business rules to a query plan and returns the result of ClonePlan, which the
''' private helpers change in place. It adds default filters by domain and forces the action and
''' detail level for two sales measures. It then rebuilds NeedsResolution. Entries are first pruned
''' for item list queries, for account queries that do not need one account, and for entities
''' already resolved with an id. Entries are then added back for required entity types and for
''' unresolved values the user typed, so additions made later win over earlier removals.
''' </summary>
Public NotInheritable Class SilaBusinessRuleEnricher
    Private Sub New()
    End Sub

    Public Shared Function Enrich(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaQueryPlan
        ' A Nothing plan is enriched as an empty plan rather than raising an error.
        If plan Is Nothing Then plan = New SilaQueryPlan()
        plan = plan.ClonePlan()
        ' EnsureFilter does nothing when a filter on the same field already exists, whatever its
        ' operator or value, so a filter supplied with the plan is kept as given.
        EnsureFilter(plan, "exclude_deleted", "=", "true")
        If plan.Domain = "accounts" Then
            EnsureFilter(plan, "exclude_waiting", "=", "true")
        End If
        Dim docType As System.Nullable(Of Integer) = SilaBusinessRules.GetDocumentTypeForDomain(plan.Domain)
        ' Only domains for which GetDocumentTypeForDomain returns a value get this filter, stored
        ' as text; for example, 3 becomes "3".
        If docType.HasValue Then EnsureFilter(plan, "document_type", "=", docType.Value.ToString())
        ' A grouped total sales value becomes a summary aggregate. With no GroupBy entries, the
        ' plan's own action and detail level are kept.
        If plan.Domain = "sales" AndAlso
           plan.Measure = "total_sales_value" AndAlso
           plan.GroupBy.Count > 0 Then
            plan.Action = "aggregate"
            plan.DetailLevel = "summary"
        End If
        ' The two sales rules test different measures, so at most one of them applies to a plan.
        If plan.Domain = "sales" AndAlso
           plan.Measure = "sales_lines" Then
            plan.Action = "detail"
            plan.DetailLevel = "detail"
        End If
        ' A list of items needs no single item, so pending item and barcode requests are dropped
        ' and unresolved user text is blanked; resolved refs stay.
        If SilaBusinessRules.IsItemListQuery(plan) Then
            RemoveNeedResolution(plan, "item")
            RemoveNeedResolution(plan, "barcode")
            If plan.Entities IsNot Nothing Then
                ClearEntityIfUnresolved(plan.Entities.Item)
                ClearEntityIfUnresolved(plan.Entities.Barcode)
            End If
        End If
        ' The domain is compared ignoring case here. Account and customer requests are dropped
        ' only when the plan does not need a single account.
        If String.Equals(If(plan.Domain, ""), "accounts", StringComparison.OrdinalIgnoreCase) _
           AndAlso Not SilaBusinessRules.RequiresSingleAccount(plan) Then
            RemoveNeedResolution(plan, "account")
            RemoveNeedResolution(plan, "customer")
            If plan.Entities IsNot Nothing Then
                ClearEntityIfUnresolved(plan.Entities.Account)
                ClearEntityIfUnresolved(plan.Entities.Customer)
            End If
        End If
        ' A ref that is Resolved and has an Id above zero removes its type from the pending list.
        If plan.Entities IsNot Nothing Then
            EnsureResolvedEntityNotPending(plan, "item", plan.Entities.Item)
            EnsureResolvedEntityNotPending(plan, "barcode", plan.Entities.Barcode)
            EnsureResolvedEntityNotPending(plan, "customer", plan.Entities.Customer)
            EnsureResolvedEntityNotPending(plan, "account", plan.Entities.Account)
            EnsureResolvedEntityNotPending(plan, "store", plan.Entities.Store)
        End If
        Dim requiredTypes As List(Of String) = SilaBusinessRules.GetRequiredEntityTypes(plan)
        For Each entityType As String In requiredTypes
            Dim entityRef As VelratoEntityRef = Nothing
            If plan.Entities IsNot Nothing Then entityRef = plan.Entities.GetRef(entityType)
            ' A ref is accepted only if it is Resolved and has an Id above zero; for example,
            ' Resolved with Id 0, or Id 12 but not Resolved, both still ask.
            Dim shouldAsk As Boolean = entityRef Is Nothing OrElse Not entityRef.Id.HasValue OrElse entityRef.Id.Value <= 0 OrElse Not entityRef.Resolved
            If shouldAsk AndAlso Not plan.NeedsResolution.Contains(entityType) Then plan.NeedsResolution.Add(entityType)
        Next
        If plan.Entities IsNot Nothing Then
            ' Customer and account values the user typed but that are unresolved are queued even
            ' when not required; item is queued only when RequiresSingleItem holds.
            If plan.Entities.Customer IsNot Nothing AndAlso plan.Entities.Customer.HasUserValue() AndAlso Not plan.Entities.Customer.Resolved AndAlso Not plan.NeedsResolution.Contains("customer") Then
                plan.NeedsResolution.Add("customer")
            End If
            If plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.HasUserValue() AndAlso Not plan.Entities.Account.Resolved AndAlso Not plan.NeedsResolution.Contains("account") Then
                plan.NeedsResolution.Add("account")
            End If
            If SilaBusinessRules.RequiresSingleItem(plan) AndAlso plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.HasUserValue() AndAlso Not plan.Entities.Item.Resolved AndAlso Not plan.NeedsResolution.Contains("item") Then
                plan.NeedsResolution.Add("item")
            End If
        End If
        Return plan
    End Function

    Private Shared Sub EnsureFilter(plan As SilaQueryPlan, fieldName As String, operatorValue As String, value As String)
        If plan Is Nothing Then Return
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()
        ' The field is matched ignoring case, and Nothing entries in the list are skipped.
        For Each item As VelratoPlanFilter In plan.Filters
            If item IsNot Nothing AndAlso String.Equals(item.Field, fieldName, StringComparison.OrdinalIgnoreCase) Then Return
        Next
        plan.Filters.Add(New VelratoPlanFilter() With {
                         .Field = fieldName,
                         .Operator = operatorValue,
                         .Value = value
                         })
    End Sub

    Private Shared Sub RemoveNeedResolution(plan As SilaQueryPlan, entityType As String)
        If plan Is Nothing OrElse plan.NeedsResolution Is Nothing Then Return
        ' Walking backwards lets RemoveAt run without skipping the entry that shifts into the
        ' removed slot, so every case-insensitive match is removed.
        For i As Integer = plan.NeedsResolution.Count - 1 To 0 Step -1
            If String.Equals(plan.NeedsResolution(i), entityType, StringComparison.OrdinalIgnoreCase) Then plan.NeedsResolution.RemoveAt(i)
        Next
    End Sub

    Private Shared Sub ClearEntityIfUnresolved(entityRef As VelratoEntityRef)
        ' Resolved refs are left intact; only unresolved ones are blanked.
        If entityRef Is Nothing OrElse entityRef.Resolved Then Return
        entityRef.Text = ""
        entityRef.Name = ""
        entityRef.Code = ""
        entityRef.Id = Nothing
        entityRef.MatchMode = ""
    End Sub
    Private Shared Sub EnsureResolvedEntityNotPending(plan As SilaQueryPlan, entityType As String, entityRef As VelratoEntityRef)
        If plan Is Nothing OrElse entityRef Is Nothing Then Return
        If Not entityRef.Resolved Then
            Return
        End If
        ' A resolved ref with a missing or non-positive Id leaves its pending entry in place.
        If entityRef.Id.HasValue AndAlso entityRef.Id.Value > 0 Then
            RemoveNeedResolution(plan, entityType)
        End If
    End Sub
End Class
