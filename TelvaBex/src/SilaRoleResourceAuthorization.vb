' Decides whether a user may perform a catalog permission on a resource, either as a single
' decision (Decide) or as a per-role row filter for queries (QueryPredicate). Both walk the user's
' roles primary-first and then by group number, asking RoleActionAllowed whether each role grants
' the action and, for non-container actions other than Access, the resource's access and possibly
' view actions too. RoleActionCore chooses where a role's answer comes from (granted keys, legacy
' capacity, or both) based on review status, replacement keys, prior-policy flags and whether
' enforcement is on. Decide also checks an optional record context, widens data scope across
' qualifying roles, and applies a per-user override last.
Option Strict On
Option Explicit On

''' <summary>
''' Canonical role/resource authorization algorithm.
''' </summary>
Public NotInheritable Class SilaRoleResourceAuthorization

    ''' <summary>
    ''' Private constructor; the class exposes only shared members and cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a decision whose Reason starts as RoleDeny and is overwritten by whichever step
    ''' settles it. A null definition or userNo 0 returns before roles are read, a null roles
    ''' sequence behaves as empty, and roles with GroupNo &lt;= 0 are ignored.
    ''' </summary>
    Public Shared Function Decide(userNo As Long, roles As IEnumerable(Of SilaRoleResourceInput),
                                  definition As VelratoPermissionDefinition, enforcementEnabled As Boolean,
                                  context As VelratoPermissionContext, userOverride As SilaPermissionEffect?,
                                  Optional legacyDefaultAllowed As Boolean = False) _
                                  As SilaRoleResourceDecision
        ' PermissionKey is filled even for a null definition, as an empty string, so callers can
        ' always read it.
        Dim result = New SilaRoleResourceDecision() With {
            .PermissionKey = If(definition Is Nothing, String.Empty, definition.PermissionKey),
            .Reason = "RoleDeny"}

        If definition Is Nothing Then
            result.Reason = "UnknownPermission"
            Return result
        End If

        ' userNo 0 gets full allow with All scope and returns before the user override is applied,
        ' so a Deny override cannot restrict it.
        If userNo = 0 Then
            result.Allowed = True
            result.ExecuteAllowed = True
            result.DataScope = SilaPermissionDataScope.All
            result.Reason = "Administrator"
            Return result
        End If

        Dim resource As String = definition.ResourceKey
        Dim hasContext As Boolean = False
        ' A non-null context means one specific record is being checked; each rejection below
        ' still fills CheckedGroupNos through RecordCheckedRoles.
        If context IsNot Nothing Then
            hasContext = True
            If String.IsNullOrWhiteSpace(context.ResourceKey) Then
                result.Reason = "ContextMissing"
                RecordCheckedRoles(result, roles)
                Return result
            End If
            ' The context key is trimmed and compared case-insensitively, so " Orders " matches
            ' "orders"; the definition's key is used untrimmed.
            If Not String.Equals(context.ResourceKey.Trim(), resource, StringComparison.OrdinalIgnoreCase) Then
                result.Reason = "ContextMismatch"
                RecordCheckedRoles(result, roles)
                Return result
            End If
            ' Only negative owners are rejected; OwnerUserNo 0 passes this check.
            If context.OwnerUserNo < 0 Then
                result.Reason = "ContextInvalidOwner"
                RecordCheckedRoles(result, roles)
                Return result
            End If
        End If

        Dim bookBacked As Boolean = SilaPermissionCatalog.IsBookBackedResource(resource)
        ' The order decides which role becomes QualifyingGroupNo and sets Reason; for roles G5, G9
        ' (primary) and G2, the loop visits 9, then 2, then 5.
        Dim orderedRoles As List(Of SilaRoleResourceInput) =
            If(roles, Enumerable.Empty(Of SilaRoleResourceInput)()).Where(Function(role) role IsNot Nothing).
            OrderBy(Function(role) If(role.IsPrimary, 0, 1)).
            ThenBy(Function(role) role.GroupNo).ToList()
        Dim anyQualified As Boolean = False
        ' Own is only a starting value; the first qualifying role replaces it because anyQualified
        ' is still False.
        Dim scope As SilaPermissionDataScope = SilaPermissionDataScope.Own

        For Each role In orderedRoles
            If role Is Nothing OrElse role.GroupNo <= 0 Then Continue For
            ' Each positive group is recorded before any check, so groups that later fail still
            ' appear.
            result.CheckedGroupNos.Add(role.GroupNo)
            If Not RoleActionAllowed(role, definition, enforcementEnabled, legacyDefaultAllowed) Then
                Continue For
            End If
            ' For non-container actions other than Access, the role must also hold the resource's
            ' access permission when the catalog defines one with a different key. It must hold
            ' the view permission when the contract demands it, and a missing view definition then
            ' rejects the role, whereas a missing access definition does not.
            If Not definition.IsContainer AndAlso
                Not String.Equals(definition.ActionName, "Access", StringComparison.OrdinalIgnoreCase) Then
                Dim accessDef = SilaPermissionCatalog.Find(resource & ".access")
                If accessDef IsNot Nothing AndAlso
                    Not String.Equals(accessDef.PermissionKey, definition.PermissionKey, StringComparison.OrdinalIgnoreCase) AndAlso
                    Not RoleActionAllowed(role, accessDef, enforcementEnabled, legacyDefaultAllowed) Then Continue For
                If VelratoPermissionActionContract.RequiresViewForAuthorization(role, definition) Then
                    Dim viewDef = SilaPermissionCatalog.Find(resource & ".view")
                    If viewDef Is Nothing OrElse Not RoleActionAllowed(role, viewDef, enforcementEnabled, legacyDefaultAllowed) Then Continue For
                End If
            End If

            If hasContext Then
                ' Book-backed resources need a positive SheetID that appears in the role's
                ' AssignedBooks, so SheetID 0 rejects every role.
                If bookBacked AndAlso (context.SheetID <= 0 OrElse Not role.AssignedBooks.Contains(context.SheetID)) Then
                    Continue For
                End If
                Dim roleScope = RoleScopeOf(role, resource)
                ' An Own-scope role qualifies only on records owned by this user.
                If roleScope = SilaPermissionDataScope.Own AndAlso context.OwnerUserNo <> userNo Then
                    Continue For
                End If
                ' Scopes combine through Math.Max on their underlying integer values, so the final
                ' scope is the largest among qualifying roles regardless of role order.
                If anyQualified Then
                    scope = CType(Math.Max(CInt(scope), CInt(roleScope)), SilaPermissionDataScope)
                Else
                    scope = roleScope
                End If
            ElseIf anyQualified Then
                scope = CType(Math.Max(CInt(scope), CInt(RoleScopeOf(role, resource))), SilaPermissionDataScope)
            Else
                scope = RoleScopeOf(role, resource)
            End If

            ' Only the first qualifying role sets QualifyingGroupNo and Reason; later roles can
            ' only widen scope.
            If Not anyQualified Then
                result.QualifyingGroupNo = role.GroupNo
                result.Reason = RoleActionReason(role, definition, enforcementEnabled)
            End If
            anyQualified = True
        Next

        If anyQualified Then
            result.Allowed = True
            result.ExecuteAllowed = True
            result.DataScope = scope
        ElseIf hasContext AndAlso result.Reason = "RoleDeny" Then
            result.Reason = "RecordDenied"
        End If

        ' A Deny override revokes any role grant but leaves DataScope and QualifyingGroupNo as
        ' they were. An Allow override only rescues a denial when enforcement is on and no context
        ' was given, and then grants Own scope.
        If userOverride.HasValue Then
            If userOverride.Value = SilaPermissionEffect.Deny Then
                result.Allowed = False
                result.ExecuteAllowed = False
                result.Reason = "UserDeny"
            ElseIf enforcementEnabled AndAlso userOverride.Value = SilaPermissionEffect.Allow AndAlso
                context Is Nothing AndAlso Not result.Allowed Then
                result.Allowed = True
                result.ExecuteAllowed = True
                result.Reason = "UserAllow"
                result.DataScope = SilaPermissionDataScope.Own
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Adds distinct positive group numbers in the caller's original order, unlike the main loop,
    ''' which records them sorted.
    ''' </summary>
    Private Shared Sub RecordCheckedRoles(result As SilaRoleResourceDecision, roles As IEnumerable(Of SilaRoleResourceInput))
        If roles Is Nothing Then Return
        For Each role In roles
            If role IsNot Nothing AndAlso role.GroupNo > 0 AndAlso Not result.CheckedGroupNos.Contains(role.GroupNo) Then
                result.CheckedGroupNos.Add(role.GroupNo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Answers from pre-profile settings, trying in turn a native capacity callback (a Nothing
    ''' answer counts as False), the frozen compatibility table for the resource, and then the
    ''' definition's legacy fields. legacyDefaultAllowed covers missing data.
    ''' </summary>
    Private Shared Function RoleLegacyCapacity(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition,
        legacyDefaultAllowed As Boolean) As Boolean
        If role Is Nothing OrElse definition Is Nothing Then Return False

        Dim capacity = role.NativeLegacyCapacity
        If capacity IsNot Nothing Then
            Dim nativeValue = capacity(definition, legacyDefaultAllowed)
            Return nativeValue.HasValue AndAlso nativeValue.Value
        End If

        Dim frozenValue As Boolean
        Dim compat As Dictionary(Of String, Boolean) = Nothing
        ' A definition seeded from another key is looked up in the frozen table under the source
        ' definition's action name; if the catalog lacks that key, its own action is used.
        Dim schemaAction = definition.ActionName
        If Not String.IsNullOrEmpty(definition.SeedFromKey) Then
            Dim sourceSchema = SilaPermissionCatalog.Find(definition.SeedFromKey)
            If sourceSchema IsNot Nothing Then
                schemaAction = sourceSchema.ActionName
            End If
        End If
        ' A frozen entry settles the answer even when it is False, before any legacy field is
        ' read.
        If role.FrozenCompat.TryGetValue(definition.ResourceKey, compat) AndAlso
            compat IsNot Nothing AndAlso compat.ContainsKey(schemaAction) Then
            frozenValue = compat(schemaAction)
            Return frozenValue
        End If
        If definition.LegacyFields Is Nothing OrElse definition.LegacyFields.Length = 0 Then
            Return legacyDefaultAllowed
        End If

        If role.LegacyAllowed Is Nothing Then
            Return legacyDefaultAllowed
        End If

        Dim anyAllowed As Boolean = False
        Dim anyExplicit As Boolean = False
        ' Only explicitly set fields count. Without LegacyAllRequired the first True returns True;
        ' with it, any explicit False returns False. For fields A unset and B False, the result is
        ' False either way; for A True and B unset with LegacyAllRequired, the result is True,
        ' since unset fields never block.
        For Each fieldName In definition.LegacyFields
            Dim value = role.LegacyAllowed(fieldName)
            If value.HasValue Then
                anyExplicit = True
                If value.Value Then
                    anyAllowed = True
                    If Not definition.LegacyAllRequired Then Exit For
                ElseIf definition.LegacyAllRequired Then
                    Return False
                End If
            End If
        Next

        ' When every field is unset, the caller's default decides.
        If Not anyExplicit Then Return legacyDefaultAllowed
        Return anyAllowed
    End Function

    ''' <summary>
    ''' The contract resolves the effective definition first, so the role may be judged against a
    ''' different definition than the one passed. A prior snapshot switches on the prior-policy
    ''' branch with its two flags.
    ''' </summary>
    Friend Shared Function RoleActionAllowed(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition,
        enforcementEnabled As Boolean,
        legacyDefaultAllowed As Boolean,
        Optional prior As VelratoPriorPolicySnapshot = Nothing) As Boolean
        Dim effective = VelratoPermissionActionContract.ResolveForAuthorization(role, definition)
        Return RoleActionCore(role, effective, enforcementEnabled, legacyDefaultAllowed,
            prior IsNot Nothing, prior IsNot Nothing AndAlso prior.HistoricalC, prior IsNot Nothing AndAlso prior.HistoricalS)
    End Function

    ''' <summary>
    ''' Uses the definition as given, without contract resolution, and always takes the prior-policy
    ''' branch with a False legacy default; the C flag holds only when both oldSchemaReady and
    ''' priorAnyRow are true.
    ''' </summary>
    Friend Shared Function RoleActionForEditor(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition,
        enforcementEnabled As Boolean,
        oldSchemaReady As Boolean,
        priorAnyRow As Boolean,
        historicalAudit As Boolean) As Boolean
        Return RoleActionCore(role, definition, enforcementEnabled, False, True,
            oldSchemaReady AndAlso priorAnyRow, historicalAudit)
    End Function

    ''' <summary>
    ''' The first matching rule wins, in this order: contract veto, reviewed resource, replacement
    ''' key, prior policy, enforced grant authority, then legacy capacity.
    ''' </summary>
    Private Shared Function RoleActionCore(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition,
        enforcementEnabled As Boolean,
        legacyDefaultAllowed As Boolean,
        usePriorPolicy As Boolean,
        priorHistoricalC As Boolean,
        priorHistoricalS As Boolean) As Boolean
        If role Is Nothing OrElse definition Is Nothing Then Return False
        If Not VelratoPermissionActionContract.CanSupply(role, definition) Then Return False
        ' Under enforcement a reviewed resource relies on granted keys alone; otherwise the grant
        ' and legacy capacity must both agree, so shadow mode never grants more than legacy would.
        If role.ReviewedResources.Contains(definition.ResourceKey) Then
            Return If(enforcementEnabled,
                role.GrantedKeys.Contains(definition.PermissionKey),
                role.GrantedKeys.Contains(definition.PermissionKey) AndAlso
                    RoleLegacyCapacity(role, definition, legacyDefaultAllowed))
        End If
        ' A replacement key always needs the grant and also needs legacy capacity when enforcement
        ' is off.
        If role.ReplacementKeys.Contains(definition.PermissionKey) Then
            Return role.GrantedKeys.Contains(definition.PermissionKey) AndAlso
                (enforcementEnabled OrElse RoleLegacyCapacity(role, definition, legacyDefaultAllowed))
        End If
        ' Under prior policy, the C flag with enforcement means grants only; C and S on a
        ' shadow-refinable definition need grant and legacy together; anything else falls back to
        ' legacy alone.
        If usePriorPolicy Then
            If enforcementEnabled AndAlso priorHistoricalC Then
                Return role.GrantedKeys.Contains(definition.PermissionKey)
            End If
            If priorHistoricalC AndAlso priorHistoricalS AndAlso
                definition.ShadowRefinable Then
                Return role.GrantedKeys.Contains(definition.PermissionKey) AndAlso
                    RoleLegacyCapacity(role, definition, legacyDefaultAllowed)
            End If
            Return RoleLegacyCapacity(role, definition, legacyDefaultAllowed)
        End If

        ' Roles without enforced grant authority, or with enforcement off, are judged by legacy
        ' capacity.
        If role.EnforcedGrantAuthority AndAlso enforcementEnabled Then
            Return role.GrantedKeys.Contains(definition.PermissionKey)
        End If

        Return RoleLegacyCapacity(role, definition, legacyDefaultAllowed)
    End Function

    ''' <summary>
    ''' Labels which rule applied, following the branch order of RoleActionCore; it does not recheck
    ''' grants, so the label is meaningful only for a role that already passed.
    ''' </summary>
    Private Shared Function RoleActionReason(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition,
        enforcementEnabled As Boolean,
        Optional prior As VelratoPriorPolicySnapshot = Nothing) As String
        If role.ReviewedResources.Contains(definition.ResourceKey) Then
            Return If(enforcementEnabled, "RoleProfile", "ShadowRoleProfile")
        End If
        If role.ReplacementKeys.Contains(definition.PermissionKey) Then
            Return "NativeRoleReplacement"
        End If
        If prior IsNot Nothing Then
            If enforcementEnabled AndAlso prior.HistoricalC Then Return "PriorPolicyEnforcedGrant"
            If prior.HistoricalC AndAlso prior.HistoricalS AndAlso
                definition.ShadowRefinable Then Return "PriorPolicyShadowRefine"
            Return "PriorPolicyLegacy"
        End If
        Return If(role.EnforcedGrantAuthority AndAlso enforcementEnabled, "PriorEnforcedGrant", "RoleLegacy")
    End Function

    ''' <summary>
    ''' An explicit per-resource scope wins; otherwise the legacy show-all flag picks All, and Own
    ''' is used in every other case.
    ''' </summary>
    Friend Shared Function RoleScopeOf(role As SilaRoleResourceInput, resourceKey As String) As SilaPermissionDataScope
        Dim scope As SilaPermissionDataScope
        If role.ScopeByResource.TryGetValue(resourceKey, scope) Then Return scope
        Return If(role.LegacyShowAllDocuments, SilaPermissionDataScope.All, SilaPermissionDataScope.Own)
    End Function

    ' --- Query-time resource predicate --------------------------------
    Public Shared Function QueryPredicate(userNo As Long, roles As IEnumerable(Of SilaRoleResourceInput),
                                          resourceKey As String, actionName As String,
                                          enforcementEnabled As Boolean,
                                          Optional legacyDefaultAllowed As Boolean = False) _
                                          As SilaResourceScopePredicate
        ' Builds a row filter rather than a verdict: each qualifying role becomes a branch
        ' carrying its group, primary flag, Own-only flag and assigned books, leaving owner and
        ' book filtering to whoever applies the predicate to rows.
        Dim result = New SilaResourceScopePredicate()
        result.SetBoundUser(userNo)

        ' Inputs are trimmed and the action is lowercased, defaulting to access, so ("Orders ",
        ' "") looks up "Orders.access" with the resource's case kept.
        Dim resource As String = If(resourceKey, String.Empty).Trim()
        Dim action As String = If(actionName, String.Empty).Trim().ToLowerInvariant()
        Dim definition As VelratoPermissionDefinition = Nothing

        If resource = String.Empty Then
            result.Failed = True
            result.FailureReason = "ResourceMissing"
            Return result
        End If

        If action = String.Empty Then action = "access"
        definition = SilaPermissionCatalog.Find(resource & "." & action)
        If definition Is Nothing Then
            result.Failed = True
            result.FailureReason = "UnknownAction"
            Return result
        End If

        ' The administrator check comes after definition validation, so a missing resource or
        ' unknown action fails even for userNo 0.
        If userNo = 0 Then
            result.Unrestricted = True
            Return result
        End If

        Dim orderedRoles As List(Of SilaRoleResourceInput) =
            If(roles, Enumerable.Empty(Of SilaRoleResourceInput)()).Where(Function(role) role IsNot Nothing).
            OrderBy(Function(role) If(role.IsPrimary, 0, 1)).
            ThenBy(Function(role) role.GroupNo).ToList()

        For Each role In orderedRoles
            If role Is Nothing OrElse role.GroupNo <= 0 Then Continue For
            If Not RoleActionAllowed(role, definition, enforcementEnabled, legacyDefaultAllowed) Then
                Continue For
            End If
            ' These are the same action gates as in Decide, so a role qualifies here exactly when
            ' it would pass Decide's checks without a context.
            If Not definition.IsContainer AndAlso
                Not String.Equals(definition.ActionName, "Access", StringComparison.OrdinalIgnoreCase) Then
                Dim accessDef = SilaPermissionCatalog.Find(resource & ".access")
                If accessDef IsNot Nothing AndAlso
                    Not String.Equals(accessDef.PermissionKey, definition.PermissionKey, StringComparison.OrdinalIgnoreCase) AndAlso
                    Not RoleActionAllowed(role, accessDef, enforcementEnabled, legacyDefaultAllowed) Then Continue For
                If VelratoPermissionActionContract.RequiresViewForAuthorization(role, definition) Then
                    Dim viewDef = SilaPermissionCatalog.Find(resource & ".view")
                    If viewDef Is Nothing OrElse Not RoleActionAllowed(role, viewDef, enforcementEnabled, legacyDefaultAllowed) Then Continue For
                End If
            End If

            ' With no record available, Own scope is not rejected here but flagged in the branch
            ' for the query to enforce.
            Dim scope = RoleScopeOf(role, resource)
            result.AddBranch(New SilaResourceScopeBranch(
                role.GroupNo, role.IsPrimary, scope = SilaPermissionDataScope.Own, role.AssignedBooks))
        Next

        ' If no role qualifies, the result has no branches, and this method does not mark it
        ' Failed.
        Return result
    End Function

End Class
