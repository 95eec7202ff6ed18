''' <summary>
''' Decides permission authorization for a subject from gathered evidence. It
''' honours per-resource own-records-only scope, role action contracts, user
''' overrides, prior-policy evidence, and the fail-closed rules of the live
''' detailed evaluator.
'''
''' The evaluator reads no data and has no side effects; all evidence is gathered
''' by the evidence-gathering step and passed in. Decisions are returned in memory
''' only.
''' </summary>
Public NotInheritable Class SilaPermissionAuthorization

    ''' <summary>
    ''' All members are shared, and the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Decides whether the subject may perform a record action on a context-bound
    ''' permission through the live detailed hierarchy. Evidence blocking is checked
    ''' first, and denied or locked evidence yields no scope (fail-closed). The
    ''' record context is validated next, the administrator is unrestricted, and
    ''' prior-policy evidence is resolved before any role grant is consulted.
    ''' </summary>
    Public Shared Function DecideRecord(evidence As SilaPermissionSubjectEvidence,
                                        definition As VelratoPermissionDefinition,
                                        context As VelratoPermissionContext) As SilaRoleResourceDecision
        ' Starts denied with reason RoleDeny. Each return below either replaces only the reason or
        ' grants explicitly.
        Dim result As New SilaRoleResourceDecision() With {
            .PermissionKey = If(definition Is Nothing, String.Empty, definition.PermissionKey),
            .Reason = "RoleDeny"}

        If definition Is Nothing Then
            result.Reason = "UnknownPermission"
            Return result
        End If

        ' 1. Evidence blocking: denied or locked evidence fails closed.
        Dim blocker As String = EvidenceGate(evidence, definition)
        If blocker IsNot String.Empty Then
            result.Reason = blocker
            Return result
        End If

        ' 2. Record context validation, narrowed to this definition.
        Dim contextReason As String = ValidateRecordContext(definition, context,
                                                            SilaPermissionCatalog.IsBookBackedResource(definition.ResourceKey))
        ' A context failure still lists every positive, distinct membership group as checked, the
        ' same set RecordChecked produces.
        If contextReason IsNot String.Empty Then
            result.Reason = contextReason

            ' Record every membership of the subject as checked.
            If evidence IsNot Nothing AndAlso evidence.Roles IsNot Nothing Then
                For Each membership In evidence.Roles
                    If membership IsNot Nothing AndAlso membership.GroupNo > 0 AndAlso
                       Not result.CheckedGroupNos.Contains(membership.GroupNo) Then
                        result.CheckedGroupNos.Add(membership.GroupNo)
                    End If
                Next
            End If

            Return result
        End If

        ' 3. Administrator short-circuit (user No 0). The live administrator keeps
        '    unrestricted record access.
        If evidence.UserNo = 0 Then
            ' Reached only for user 0. The gate has already turned missing evidence into
            ' StoreUnavailable, so evidence is non-null from step 3 on.
            result.Allowed = True
            result.ExecuteAllowed = True
            result.DataScope = SilaPermissionDataScope.All
            result.Reason = "Administrator"
            Return result
        End If

        ' 4-5. Prior-permission policy: resolve inside the decision owner and apply
        '      before any ordinary role grant or context step.
        Dim prior As VelratoPriorPolicySnapshot = Nothing
        Dim priorError As String = String.Empty
        prior = ResolvePriorPolicy(evidence, priorError)
        If priorError IsNot String.Empty Then
            result.Reason = priorError
            Return result
        End If

        ' Record requests pass True, which rules out the legacy fallback and requires a branch
        ' that covers the context.
        Return DecideOnRoles(evidence, definition, context, True, prior)
    End Function

    ''' <summary>
    ''' Decides whether the subject holds a permission definition for catalog
    ''' listing and menu resolution through the live detailed hierarchy, without a
    ''' record context. Evidence blocking is checked first, the administrator is
    ''' unrestricted, and prior-policy evidence is resolved before any role grant.
    ''' </summary>
    Public Shared Function DecideAvailability(evidence As SilaPermissionSubjectEvidence,
                                              definition As VelratoPermissionDefinition) As SilaRoleResourceDecision
        Dim result As New SilaRoleResourceDecision() With {
            .PermissionKey = If(definition Is Nothing, String.Empty, definition.PermissionKey),
            .Reason = "RoleDeny"}

        If definition Is Nothing Then
            result.Reason = "UnknownPermission"
            Return result
        End If

        Dim blocker As String = EvidenceGate(evidence, definition)
        If blocker IsNot String.Empty Then
            result.Reason = blocker
            Return result
        End If

        If evidence.UserNo = 0 Then
            result.Allowed = True
            result.ExecuteAllowed = True
            result.DataScope = SilaPermissionDataScope.All
            result.Reason = "Administrator"
            Return result
        End If

        ' Resolve prior policy inside the decision owner from versioned evidence.
        Dim prior As VelratoPriorPolicySnapshot = Nothing
        Dim priorError As String = String.Empty
        prior = ResolvePriorPolicy(evidence, priorError)
        If priorError IsNot String.Empty Then
            result.Reason = priorError
            Return result
        End If

        ' Availability passes no context and False, so books and owner are not checked and the
        ' legacy fallback may apply.
        Return DecideOnRoles(evidence, definition, Nothing, False, prior)
    End Function

    ''' <summary>
    ''' Builds a data-query predicate from the live detailed hierarchy. The predicate is the
    ''' union of the qualifying branches for the subject.
    '''
    ''' Missing evidence, evidence blocks, a missing resource, an unknown action, or invalid
    ''' prior-policy evidence fail the predicate closed with a failure reason. The
    ''' administrator gets an unrestricted predicate, and a user-override denial on the
    ''' permission or its prerequisites leaves the predicate without branches.
    ''' </summary>
    Public Shared Function QueryPredicate(evidence As SilaPermissionSubjectEvidence,
                                          resourceKey As String,
                                          actionName As String) As SilaResourceScopePredicate
        Dim result As New SilaResourceScopePredicate()
        ' Checked before SetBoundUser, because the bound user comes from the evidence.
        If evidence Is Nothing Then
            result.Failed = True
            result.FailureReason = "StoreUnavailable"
            Return result
        End If
        ' Every query predicate is bound to the authorized subject user.
        result.SetBoundUser(evidence.UserNo)

        ' The resource is only trimmed and keeps its case, while the action is also lowercased and
        ' defaults to "access". Example: " Orders " with "VIEW" looks up "Orders.view"; with an
        ' empty action it looks up "Orders.access".
        Dim normalizedResource As String = (If(resourceKey, String.Empty)).Trim()
        Dim normalizedAction As String = (If(actionName, String.Empty)).Trim().ToLowerInvariant()

        If normalizedResource = String.Empty Then
            result.Failed = True
            result.FailureReason = "ResourceMissing"
            Return result
        End If
        If normalizedAction = String.Empty Then
            normalizedAction = "access"
        End If

        Dim definition As VelratoPermissionDefinition = SilaPermissionCatalog.Find(normalizedResource & "." & normalizedAction)
        If definition Is Nothing Then
            result.Failed = True
            result.FailureReason = "UnknownAction"
            Return result
        End If

        Dim blocker As String = EvidenceGate(evidence, definition)
        If blocker IsNot String.Empty Then
            result.Failed = True
            result.FailureReason = blocker
            Return result
        End If

        ' Evidence is non-null here, because the gate maps missing evidence to StoreUnavailable.
        If evidence.UserNo = 0 Then
            result.Unrestricted = True
            Return result
        End If

        ' Resolve prior policy inside the query owner from versioned evidence.
        Dim prior As VelratoPriorPolicySnapshot = Nothing
        Dim priorError As String = String.Empty
        prior = ResolvePriorPolicy(evidence, priorError)
        If priorError IsNot String.Empty Then
            result.Failed = True
            result.FailureReason = priorError
            Return result
        End If

        ' A deny override yields a predicate that is not failed but has no branches, so it matches
        ' no rows rather than reporting a failure. The query path never consults the legacy
        ' fallback.
        If AnyDenyWins(evidence, definition, PrerequisiteDefinitions(definition)) Then
            Return result
        End If

        ' Branches use the trimmed request resource key, not the definition's key. When no role
        ' qualifies, the predicate is likewise empty and not failed.
        For Each branch In QualifyingBranches(evidence, definition, normalizedResource, prior)
            result.AddBranch(branch)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Blocks the EditApproved action as posted-document read-only. Missing or
    ''' unavailable saved permission evidence, incomplete evidence, invalid company,
    ''' denied live availability, or denied live licence also fail the permission closed.
    ''' </summary>
    Private Shared Function EvidenceGate(evidence As SilaPermissionSubjectEvidence,
                                         definition As VelratoPermissionDefinition) As String
        ' Checked before the evidence tests, so EditApproved is refused even when evidence is
        ' missing, and even for the administrator, whose short-circuit runs only after this gate
        ' returns empty.
        If definition IsNot Nothing AndAlso
           String.Equals(definition.ActionName, "EditApproved", StringComparison.OrdinalIgnoreCase) Then
            Return "PostedDocumentReadOnly"
        End If
        If evidence Is Nothing OrElse evidence.StoreUnavailable Then
            Return "StoreUnavailable"
        End If
        If evidence.LoadFailed Then
            Return "LoadFailed"
        End If
        If Not evidence.CompanyValid Then
            Return "CompanyMismatch"
        End If
        If Not evidence.AvailabilityAllowed Then
            Return "ScopeUnavailable"
        End If
        If Not evidence.LicenceAllowed Then
            Return "LicenseDenied"
        End If
        Return String.Empty
    End Function

    Private Shared Function ResolvePriorPolicy(evidence As SilaPermissionSubjectEvidence,
                                                ByRef priorError As String) As VelratoPriorPolicySnapshot
        priorError = String.Empty
        ' Absent prior evidence is not an error. The caller gets Nothing with an empty error and
        ' continues, which keeps the legacy fallback and unrestricted exact allow overrides
        ' available.
        If evidence.PriorPolicyEvidence Is Nothing Then
            Return Nothing
        End If

        Dim versioned = evidence.PriorPolicyEvidence

        ' Version absent or unsupported fails closed.
        If Not versioned.PolicyVersion.HasValue OrElse versioned.PolicyVersion.Value <> 1 Then
            priorError = "PriorPolicyUnsupportedVersion"
            Return Nothing
        End If
        ' Bound subject must match the decision subject user.
        If versioned.BoundSubjectUserNo <= 0 OrElse versioned.BoundSubjectUserNo <> evidence.UserNo Then
            priorError = "PriorPolicySubjectMismatch"
            Return Nothing
        End If

        ' Old-schema readiness/migration marker is required.
        If Not versioned.OldSchemaReadyAndMigrated.HasValue Then
            priorError = "PriorPolicyIncomplete"
            Return Nothing
        End If

        ' Subject-role membership rows: invalid or duplicate memberships
        ' are wrong evidence and fail closed with a stable reason.
        Dim currentGroups As New HashSet(Of Long)
        ' Null Roles counts as no memberships. With no role facts either, the snapshot is valid
        ' with no groups.
        For Each membership In If(evidence.Roles, New List(Of SilaRoleResourceInput)())
            If membership Is Nothing Then
                priorError = "PriorPolicyInvalidMembership"
                Return Nothing
            End If
            If membership.GroupNo <= 0 Then
                priorError = "PriorPolicyInvalidMembership"
                Return Nothing
            End If
            If currentGroups.Contains(membership.GroupNo) Then
                priorError = "PriorPolicyDuplicateMembership"
                Return Nothing
            End If
            currentGroups.Add(membership.GroupNo)
        Next

        ' Per-group prior grant and historical-screen-audit facts; validate group
        ' numbers, reject duplicates and incomplete rows, and map facts by GroupNo.
        Dim factByGroup As New Dictionary(Of Long, SilaPriorPolicyRoleFacts)
        For Each facts In If(versioned.RoleFacts, New List(Of SilaPriorPolicyRoleFacts)())
            If facts Is Nothing OrElse facts.GroupNo <= 0 Then
                priorError = "PriorPolicyInvalidRoleFact"
                Return Nothing
            End If
            If factByGroup.ContainsKey(facts.GroupNo) Then
                priorError = "PriorPolicyDuplicateRoleFact"
                Return Nothing
            End If
            ' Both prior grant and historical-screen-audit must be present
            ' for every group fact: absence means evidence is incomplete.
            If Not facts.PriorHasAnyGrantOrScopeRow.HasValue OrElse
               Not facts.HistoricalScreenAudit.HasValue Then
                priorError = "PriorPolicyIncomplete"
                Return Nothing
            End If
            factByGroup(facts.GroupNo) = facts
        Next

        ' Every subject role group must carry prior evidence.
        For Each groupNo In currentGroups
            If Not factByGroup.ContainsKey(groupNo) Then
                priorError = "PriorPolicyIncomplete"
                Return Nothing
            End If
        Next
        ' Fact groups must be related to a subject role group; reject unrelated facts.
        For Each groupNo In factByGroup.Keys
            If Not currentGroups.Contains(groupNo) Then
                priorError = "PriorPolicyUnrelatedRoleFact"
                Return Nothing
            End If
        Next

        ' A grant counts only when the old-schema marker is True. With a False marker, hadGrant is
        ' False even if every group reports a prior grant row. hadScreenAudit is not gated by the
        ' marker.
        Dim hadGrant = versioned.OldSchemaReadyAndMigrated.Value AndAlso currentGroups.Any(
            Function(groupNo) factByGroup(groupNo).PriorHasAnyGrantOrScopeRow.Value)
        Dim hadScreenAudit =
            currentGroups.Any(Function(groupNo) factByGroup(groupNo).HistoricalScreenAudit.Value)
        ' A null key set becomes an empty case-insensitive set. Under prior-policy evidence
        ' without eligible keys, no exact allow override can supply an action.
        Return New VelratoPriorPolicySnapshot(versioned.OldSchemaReadyAndMigrated.Value,
                                           hadGrant,
                                           hadScreenAudit,
                                           If(versioned.EligibleExactAllowKeys, New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)),
                                           currentGroups,
                                           versioned.PolicyVersion.Value,
                                           versioned.BoundSubjectUserNo)
    End Function

    Private Shared Function ValidateRecordContext(definition As VelratoPermissionDefinition,
                                                  context As VelratoPermissionContext,
                                                  bookBacked As Boolean) As String
        If context Is Nothing Then
            Return "ContextMissing"
        End If
        If String.IsNullOrWhiteSpace(context.ResourceKey) Then
            Return "ContextMissing"
        End If
        ' Only the context key is trimmed. The definition key is compared as stored, ignoring
        ' case.
        If Not String.Equals(context.ResourceKey.Trim(), definition.ResourceKey, StringComparison.OrdinalIgnoreCase) Then
            Return "ContextMismatch"
        End If
        ' Owner 0 passes; only negative owners are rejected.
        If context.OwnerUserNo < 0 Then
            Return "ContextInvalidOwner"
        End If
        If bookBacked AndAlso context.SheetID <= 0 Then
            Return "ContextMissing"
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Resolves the decision from the live detailed role rows and the context.
    ''' A user override denial is not negated by allowing rows or a legacy fallback.
    ''' </summary>
    Private Shared Function DecideOnRoles(evidence As SilaPermissionSubjectEvidence,
                                          definition As VelratoPermissionDefinition,
                                          context As VelratoPermissionContext,
                                          recordContext As Boolean,
                                          Optional prior As VelratoPriorPolicySnapshot = Nothing) As SilaRoleResourceDecision
        Dim result As New SilaRoleResourceDecision() With {
            .PermissionKey = definition.PermissionKey,
            .Reason = "RoleDeny"}

        ' 5. A user override denial on the permission or on its prerequisites
        '    (its .access or, for a print, its .view) blocks the allow.
        Dim prerequisites As List(Of VelratoPermissionDefinition) = PrerequisiteDefinitions(definition)
        ' A user deny on the permission or on any prerequisite wins over every role grant and
        ' every exact allow override.
        If AnyDenyWins(evidence, definition, prerequisites) Then
            result.Reason = "UserDeny"
            RecordChecked(result, evidence)
            Return result
        End If

        ' 6. Role grant: every qualifying role row of the resolved resource supplies
        '    an independent branch; a role or action that is not supplied contributes
        '    no branch.
        Dim branches As List(Of SilaResourceScopeBranch) =
            QualifyingBranches(evidence, definition, definition.ResourceKey, prior)

        If branches.Count = 0 Then
            ' The tracked legacy runtime fallback is a detailed-decision reason for
            ' availability requests only; record requests and queries never consult
            ' it. Prior-policy evidence suppresses the legacy fallback.
            Dim legacy As Func(Of VelratoPermissionDefinition, Boolean) = Nothing
            ' The legacy fallback runs only when all three hold: no prior-policy snapshot, an
            ' availability request, and enforcement not ready. A legacy allow is limited to own
            ' scope.
            If prior Is Nothing AndAlso
               Not recordContext AndAlso Not evidence.EnforcementReady Then
                legacy = evidence.LegacySubjectFallback
            End If
            If legacy IsNot Nothing AndAlso legacy(definition) Then
                RecordChecked(result, evidence)
                result.Allowed = True
                result.ExecuteAllowed = True
                result.Reason = "LegacyFallback"
                result.DataScope = SilaPermissionDataScope.Own
                Return result
            End If
            ' Record requests fail closed without a qualifying row.
            If recordContext Then
                ' Availability requests keep RoleDeny; only record requests report RecordDenied.
                result.Reason = "RecordDenied"
            End If
            RecordChecked(result, evidence)
            Return result
        End If

        If Not recordContext Then
            ' Branches arrive primary first, then by ascending GroupNo, so the reported group is
            ' the primary role's when it qualifies. Availability ignores owner and books, and its
            ' scope is the widest over all branches.
            Dim firstBranch As SilaResourceScopeBranch = branches(0)
            result.QualifyingGroupNo = firstBranch.GroupNo
            result.Allowed = True
            result.ExecuteAllowed = True
            result.DataScope = BranchWidestScope(branches)
            result.Reason = "RoleAllow"
            Return result
        End If
        Dim contextAllowed As Boolean = False
        Dim contextScope As SilaPermissionDataScope = SilaPermissionDataScope.Own
        ' The first covering branch in primary-then-GroupNo order sets QualifyingGroupNo, and
        ' later covering branches can only widen the scope. Example: covering groups 3 (own-only)
        ' and 7 (all) give group 3 with scope All.
        For Each branch In branches
            If Not RecordBranchCovers(evidence, definition, branch, context) Then Continue For
            If Not contextAllowed Then
                result.QualifyingGroupNo = branch.GroupNo
                contextScope = If(branch.OwnRowsOnly, SilaPermissionDataScope.Own, SilaPermissionDataScope.All)
                contextAllowed = True
                Continue For
            End If
            ' Another covering row merges into the result: the widest scope wins.
            If Not branch.OwnRowsOnly Then
                contextScope = SilaPermissionDataScope.All
            End If
        Next
        If contextAllowed Then
            result.Allowed = True
            result.ExecuteAllowed = True
            result.DataScope = contextScope
            result.Reason = "RoleAllow"
        Else
            result.Reason = "RecordDenied"
        End If
        RecordChecked(result, evidence)
        Return result
    End Function

    ''' <summary>
    ''' Says whether a branch covers the record context. For a book-backed resource
    ''' the branch must carry the context SheetID among its assigned books. An
    ''' own-rows branch covers only the subject's own rows, except for the legacy
    ''' work-order non-null tree edit exception.
    ''' </summary>
    Private Shared Function RecordBranchCovers(evidence As SilaPermissionSubjectEvidence,
                                         definition As VelratoPermissionDefinition,
                                         branch As SilaResourceScopeBranch,
                                         context As VelratoPermissionContext) As Boolean
        ' Rows whose assigned books do not hold the context SheetID are excluded.
        If SilaPermissionCatalog.IsBookBackedResource(definition.ResourceKey) AndAlso
           Not branch.AssignedBooks.Contains(context.SheetID) Then
            ' For book-backed resources, ValidateRecordContext has already required a positive
            ' SheetID.
            Return False
        End If

        ' An own-rows branch on another owner's record covers it only through the legacy
        ' work-order tree exception. An owner of 0 never matches here, because user 0 returns
        ' before role evaluation.
        If branch.OwnRowsOnly AndAlso context.OwnerUserNo <> evidence.UserNo Then
            ' The only exception for another owner's record: a legacy work-order
            ' non-null tree branch with matching context access, for Edit, a seeded
            ' edit action, or contract version 2 EditDraft/EditApproved.
            If branch.LegacyWorkOrderNonNullTree AndAlso
               context.LegacyWorkOrderNonNullTreeAccess AndAlso
               String.Equals(definition.ResourceKey, "workorders.order",
                             StringComparison.OrdinalIgnoreCase) AndAlso
               (String.Equals(definition.ActionName, "Edit", StringComparison.OrdinalIgnoreCase) OrElse
                SilaPermissionCatalog.IsSeededEditAction(definition) OrElse
                (definition.RequiredActionContractVersion = 2 AndAlso
                 (String.Equals(definition.ActionName, "EditDraft", StringComparison.OrdinalIgnoreCase) OrElse
                  String.Equals(definition.ActionName, "EditApproved", StringComparison.OrdinalIgnoreCase)))) Then
                Return True
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Records the membership groups of the subject as checked against the result.
    ''' </summary>
    Private Shared Sub RecordChecked(result As SilaRoleResourceDecision,
                                     evidence As SilaPermissionSubjectEvidence)
        If evidence.Roles Is Nothing Then
            Return
        End If
        For Each membership In evidence.Roles
            If membership IsNot Nothing AndAlso membership.GroupNo > 0 AndAlso
               Not result.CheckedGroupNos.Contains(membership.GroupNo) Then
                result.CheckedGroupNos.Add(membership.GroupNo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the prerequisite definitions of a demand: the resource's <c>.access</c>
    ''' entry (skipped for containers and Access itself) and, for a print, the
    ''' resource's <c>.view</c> entry.
    ''' </summary>
    Private Shared Function PrerequisiteDefinitions(definition As VelratoPermissionDefinition) _
        As List(Of VelratoPermissionDefinition)

        Dim result As New List(Of VelratoPermissionDefinition)

        ' Skip container and Access catalog entries.
        If definition.IsContainer OrElse
           String.Equals(definition.ActionName, "Access", StringComparison.OrdinalIgnoreCase) Then
            ' Containers and Access entries have no prerequisites, which also keeps Access from
            ' requiring itself.
            Return result
        End If

        Dim access As VelratoPermissionDefinition = SilaPermissionCatalog.Find(definition.ResourceKey & ".access")
        ' Keeps a definition from listing itself when its own key is the .access key.
        If access IsNot Nothing AndAlso
           Not String.Equals(access.PermissionKey, definition.PermissionKey, StringComparison.OrdinalIgnoreCase) Then
            result.Add(access)
        End If

        ' Example: a Print on resource "orders" yields orders.access and orders.view when the
        ' catalog holds both.
        If String.Equals(definition.ActionName, "Print", StringComparison.OrdinalIgnoreCase) Then
            Dim view As VelratoPermissionDefinition = SilaPermissionCatalog.Find(definition.ResourceKey & ".view")
            If view IsNot Nothing Then
                result.Add(view)
            End If
        End If
        Return result
    End Function

    Private Shared Function AnyDenyWins(evidence As SilaPermissionSubjectEvidence,
                                        definition As VelratoPermissionDefinition,
                                        prerequisites As List(Of VelratoPermissionDefinition)) As Boolean
        Dim userOverride As System.Nullable(Of SilaPermissionEffect) =
            SilaPermissionEvaluator.ResolveUserOverride(evidence.UserOverrides, definition)
        ' Only a Deny counts here; an Allow override grants nothing on this path.
        If userOverride.HasValue AndAlso userOverride.Value = SilaPermissionEffect.Deny Then
            Return True
        End If
        For Each row In prerequisites
            Dim prereq As System.Nullable(Of SilaPermissionEffect) =
                SilaPermissionEvaluator.ResolveUserOverride(evidence.UserOverrides, row)
            If prereq.HasValue AndAlso prereq.Value = SilaPermissionEffect.Deny Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Assembles every qualifying branch for the subject on the resource: roles are
    ''' taken primary first, then by GroupNo. A role contributes a branch only when it
    ''' supplies the action and every prerequisite (including a required <c>.view</c>)
    ''' is supplied and not user-denied. The branch is own-rows-only when the role's
    ''' scope is Own or the subject is limited to own records on the resource.
    ''' </summary>
    Private Shared Function QualifyingBranches(evidence As SilaPermissionSubjectEvidence,
                                         definition As VelratoPermissionDefinition,
                                         resourceKey As String,
                                         Optional prior As VelratoPriorPolicySnapshot = Nothing) As List(Of SilaResourceScopeBranch)
        Dim result As New List(Of SilaResourceScopeBranch)
        Dim prerequisites As List(Of VelratoPermissionDefinition) = PrerequisiteDefinitions(definition)

        ' The user's own-only limit on this resource forces every branch of the resource to own
        ' rows, whatever scope the role itself has.
        Dim ownRowsOnly As Boolean =
            evidence.UserOwnOnlyResources.Contains(resourceKey)
        Dim enforcement As Boolean = If(evidence.EnforcementReady,
                                        evidence.EnforcementEnabled,
                                        False)

        ' Null roles sort last and are skipped below. Primary roles come first, with ties broken
        ' by ascending GroupNo, which fixes which group a decision reports.
        Dim orderedRoles As List(Of SilaRoleResourceInput) =
            (If(evidence.Roles, New List(Of SilaRoleResourceInput))) _
            .OrderBy(Function(role) If(role Is Nothing, 1, If(role.IsPrimary, 0, 1))) _
            .ThenBy(Function(role) If(role Is Nothing, 0L, role.GroupNo)) _
            .ToList()

        For Each role In orderedRoles
            If role Is Nothing OrElse role.GroupNo <= 0 OrElse
               Not ActionSupplied(role, definition, evidence, enforcement, prior) Then
                Continue For
            End If

            ' Resolve the action the role row grants under its action contract.
            Dim resolvedRowAction As VelratoPermissionDefinition =
                VelratoPermissionActionContract.ResolveForAuthorization(role, definition)
            ' Every prerequisite, plus the resource .view when the row requires it,
            ' must itself be supplied and not user-denied; an incomplete or denied
            ' edge grants nothing.
            Dim branchPrerequisites As New List(Of VelratoPermissionDefinition)(prerequisites)
            ' The .view is added at most once, since a print already carries it. When the catalog
            ' has no .view for the resource, the role contributes no branch.
            If VelratoPermissionActionContract.RequiresViewForAuthorization(role, definition) AndAlso
               Not branchPrerequisites.Any(Function(item) String.Equals(item.ActionName, "View", StringComparison.OrdinalIgnoreCase)) Then
                Dim viewDefinition As VelratoPermissionDefinition = SilaPermissionCatalog.Find(resourceKey & ".view")
                If viewDefinition Is Nothing Then
                    Continue For
                End If
                branchPrerequisites.Add(viewDefinition)
            End If
            Dim branchAllowed As Boolean = True
            For Each prereq In branchPrerequisites
                Dim prereqOverride As System.Nullable(Of SilaPermissionEffect) =
                    SilaPermissionEvaluator.ResolveUserOverride(evidence.UserOverrides, prereq)
                ' A prerequisite must be supplied by this same role row; a .access or .view
                ' granted only through another role does not complete this branch.
                If (prereqOverride.HasValue AndAlso prereqOverride.Value = SilaPermissionEffect.Deny) OrElse
                   Not ActionSupplied(role, prereq, evidence, enforcement, prior) Then
                    branchAllowed = False
                    Exit For
                End If
            Next
            If Not branchAllowed Then
                Continue For
            End If

            ' A work-order edit row without a contract version, not reviewed and not
            ' own-records-only, carries the legacy non-null tree fallback.
            Dim branchScope As SilaPermissionDataScope =
                SilaRoleResourceAuthorization.RoleScopeOf(role, resourceKey)
            ' A null version map, or a resource missing from it, leaves version 0, the value the
            ' legacy tree check below requires.
            Dim branchVersion As Integer = 0
            If role.ActionContractVersions IsNot Nothing Then role.ActionContractVersions.TryGetValue(resourceKey, branchVersion)
            ' The legacy tree flag needs all of the following: the work-order resource, a resolved
            ' Edit or seeded edit action, the resource not reviewed for the role, no user own-only
            ' limit, and contract version 0.
            Dim treeNonNullBranch As Boolean =
                String.Equals(resourceKey, "workorders.order", StringComparison.OrdinalIgnoreCase) AndAlso
                resolvedRowAction IsNot Nothing AndAlso
                (String.Equals(resolvedRowAction.ActionName, "Edit", StringComparison.OrdinalIgnoreCase) OrElse
                 SilaPermissionCatalog.IsSeededEditAction(resolvedRowAction)) AndAlso
                Not role.ReviewedResources.Contains(resourceKey) AndAlso
                Not ownRowsOnly AndAlso
                branchVersion = 0

            ' The effective own-records-only scope decides row ownership for the branch.
            result.Add(New SilaResourceScopeBranch(
                role.GroupNo,
                role.IsPrimary,
                If(branchScope = SilaPermissionDataScope.Own, True, ownRowsOnly),
                role.AssignedBooks,
                treeNonNullBranch))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Says whether a role row supplies one action. The row supplies the action
    ''' through its authorization-resolved definition when the role allows it. Under
    ''' ready and enabled enforcement, an exact user override that allows the
    ''' resolved key also supplies it, but with prior-policy evidence only when the
    ''' key is an eligible exact-allow key.
    ''' </summary>
    Private Shared Function ActionSupplied(role As SilaRoleResourceInput,
                                           definition As VelratoPermissionDefinition,
                                           evidence As SilaPermissionSubjectEvidence,
                                           enforcement As Boolean,
                                           Optional prior As VelratoPriorPolicySnapshot = Nothing) As Boolean
        Dim supplied As VelratoPermissionDefinition =
            VelratoPermissionActionContract.ResolveForAuthorization(role, definition)
        ' A role whose contract resolves no definition for the action supplies nothing.
        If supplied Is Nothing Then
            Return False
        End If
        If SilaRoleResourceAuthorization.RoleActionAllowed(
               role, supplied, enforcement, False, prior) Then
            Return True
        End If
        ' The override path needs enforcement both ready and enabled. It looks up the exact
        ' resolved key, unlike the deny checks, which go through ResolveUserOverride.
        If evidence.EnforcementReady AndAlso evidence.EnforcementEnabled Then
            Dim userOverride As SilaPermissionEffect
            If evidence.UserOverrides IsNot Nothing AndAlso
                    evidence.UserOverrides.TryGetValue(supplied.PermissionKey, userOverride) AndAlso
                    userOverride = SilaPermissionEffect.Allow Then
                ' An exact allow override grants the action only through its exact
                ' key and, with prior-policy evidence, only when that key is eligible.
                If prior IsNot Nothing AndAlso Not prior.IsEligibleExactAllowKey(supplied.PermissionKey) Then
                    Return False
                End If
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The widest scope among the qualifying branches: any branch that is not
    ''' own-rows-only grants all scope; otherwise the scope is own.
    ''' </summary>
    Private Shared Function BranchWidestScope(branches As List(Of SilaResourceScopeBranch)) _
        As SilaPermissionDataScope

        ' DecideOnRoles returns before calling this on an empty list; an empty list would give
        ' Own.
        For Each branch In branches
            If Not branch.OwnRowsOnly Then
                Return SilaPermissionDataScope.All
            End If
        Next
        Return SilaPermissionDataScope.Own
    End Function

End Class
