' Decides which control accounts the sub-ledger picker may offer, and attaches a one-line notice
' for the operator. ResolveFor and its cached and async forms call ReadResolveInputs to load
' company settings and registered controls, plus referenced accounts that are not registered when
' the role is not Auto. They pass these to DecideFor, which falls back to Decide for the Auto role
' or when no such accounts qualify. Both deciders derive a mode from the group mode, and for party
' lookups also the company mode, then filter candidates through AddPermitted and the CanPickType
' gate. Resolved scopes are memoized in a shared, lock-guarded dictionary keyed on the user's
' permission context, and each entry expires after a fixed time-to-live.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Single decision point for the sub-ledger account picker. It decides which control
''' accounts the popup may offer, from the company settings, the current user's group mode,
''' the "may the current user pick type X" gate and the caller's conditional.
''' </summary>
Public NotInheritable Class VelratoSubLedgerPickPolicy
    ''' <summary>
    ''' The private constructor stops instantiation, so every member is used through the class
    ''' itself.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Account references in a caller conditional: TreeParentID = <id> or TreeID_n = <id>.
    Private Shared ReadOnly ReferencePattern As Regex =
        New Regex("(?:TreeParentID|TreeID_\d{1,2})\s*=\s*(\d+)",
                  RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>Numeric-literal account references from a caller conditional, deduped and
    ''' order-preserving (e.g. {5,9}).</summary>
    Public Shared Function ReferencedAccountIds(ByVal conditional As String) As List(Of Long)
        ' Null, empty or whitespace input gives an empty list rather than Nothing, so callers can
        ' read Count directly.
        Dim result As New List(Of Long)()
        If String.IsNullOrWhiteSpace(conditional) Then
            Return result
        End If
        ' The pattern accepts TreeID_ followed by one or two digits. For example, "TreeParentID =
        ' 5 OR TreeID_2 = 9 OR TreeID_1=5" yields {5, 9}.
        For Each m As Match In ReferencePattern.Matches(conditional)
            Dim id As Long
            ' NumberStyles.None admits plain digits only. A literal too large for Long fails
            ' TryParse and is skipped, and zero and repeated ids are dropped as well.
            If Long.TryParse(m.Groups(1).Value, NumberStyles.None, CultureInfo.InvariantCulture, id) _
               AndAlso id > 0 AndAlso Not result.Contains(id) Then
                result.Add(id)
            End If
        Next
        Return result
    End Function

    ''' <summary>Decides the picker scope. canPick maps a permission to "the current user may
    ''' pick that type". Disabled / empty catalogue → an empty scope. A denied type contributes
    ''' no controls and is listed in DeniedTypes.</summary>
    Public Shared Function Decide(ByVal enabled As Boolean, ByVal companyMode As Integer,
                                  ByVal groupMode As Integer,
                                  ByVal controls As IList(Of SilaSubLedgerControl),
                                  ByVal callerConditional As String,
                                  ByVal canPick As Func(Of String, Boolean)) As VelratoSubLedgerPickScope
        ' Enabled is set even on the early return, so Explain can tell a disabled picker apart
        ' from an empty one.
        Dim scope As New VelratoSubLedgerPickScope() With {.Enabled = enabled}
        If Not enabled OrElse controls Is Nothing OrElse controls.Count = 0 Then
            Return scope
        End If

        Dim referencedIds = ReferencedAccountIds(callerConditional)
        ' This counts as a party lookup only when every referenced id is a registered control.
        ' With controls {5, 9} and references {5, 12}, the flag is False and all controls become
        ' candidates.
        scope.IsPartyLookup = referencedIds.Count > 0 AndAlso referencedIds.All(Function(id) controls.Any(Function(c) c.TreeID = id))
        Dim effectiveGroupMode = SilaSubLedgerSettings.NormalizeMode(groupMode)
        ' A party lookup takes the larger of the normalized company and group modes. With company
        ' 2 and group 1, the mode is 2 for a party lookup and 1 otherwise.
        scope.Mode = If(scope.IsPartyLookup,
                        Math.Max(SilaSubLedgerSettings.NormalizeMode(companyMode), effectiveGroupMode),
                        effectiveGroupMode)
        ' Mode 0 returns a scope with no controls and no denied types, so the picker offers
        ' nothing.
        If scope.Mode = 0 Then
            Return scope
        End If

        ' A party lookup considers only the referenced controls; otherwise every control.
        Dim relevantControls = If(scope.IsPartyLookup,
                                  controls.Where(Function(c) referencedIds.Contains(c.TreeID)),
                                  controls.AsEnumerable())
        ' Decide keeps the catalogue's own order, while DecideFor sorts its candidates before
        ' filtering.
        AddPermitted(scope, relevantControls, canPick)
        Return scope
    End Function

    ''' <summary>Decides a per-field scope from the scope role and the caller's typeHint.
    ''' Referenced accounts that are not registered controls are admitted as implicit controls
    ''' when they were loaded; without any, the decision falls back to Decide. For a party field
    ''' the default control is the single one left for a referenced account, or else the first
    ''' control of the hinted party type.</summary>
    Public Shared Function DecideFor(ByVal role As VelratoSubLedgerPickRole, ByVal typeHint As String,
                                     ByVal enabled As Boolean, ByVal companyMode As Integer,
                                     ByVal groupMode As Integer,
                                     ByVal controls As IList(Of SilaSubLedgerControl),
                                     ByVal callerConditional As String,
                                     ByVal canPick As Func(Of String, Boolean),
                                     Optional ByVal implicitControls As IList(Of SilaSubLedgerControl) = Nothing) As VelratoSubLedgerPickScope
        ' The Auto role delegates entirely to Decide, so Role keeps its default value.
        If role = VelratoSubLedgerPickRole.Auto Then
            Return Decide(enabled, companyMode, groupMode, controls, callerConditional, canPick)
        End If

        Dim referencedIds = ReferencedAccountIds(callerConditional)
        Dim eligibleImplicitControls As New List(Of SilaSubLedgerControl)()
        ' Implicit accounts are considered only when at least one referenced id is not a
        ' registered control. The filter keeps loaded accounts that are referenced and
        ' unregistered, which also holds for callers that did not go through ReadResolveInputs.
        If enabled AndAlso Not controls Is Nothing AndAlso referencedIds.Count > 0 _
           AndAlso Not referencedIds.All(Function(id) controls.Any(Function(c) c.TreeID = id)) Then
            If implicitControls IsNot Nothing Then
                eligibleImplicitControls = implicitControls.Where(
                    Function(c) referencedIds.Contains(c.TreeID) AndAlso Not controls.Any(Function(r) r.TreeID = c.TreeID)).ToList()
            End If
            ' When references point at unregistered accounts but none of them were loaded, the
            ' hinted role is dropped and the result matches the Auto path.
            If eligibleImplicitControls.Count = 0 Then
                ' Decide never sets Role on the scope it returns, and Explain reads
                ' Enabled.
                Return Decide(enabled, companyMode, groupMode, controls, callerConditional, canPick)
            End If
        End If

        Dim scope = New VelratoSubLedgerPickScope() With {.Role = role, .Enabled = enabled}
        ' An empty registered list still continues when implicit accounts exist, so a referenced
        ' unregistered account can fill the picker on its own.
        If Not enabled OrElse controls Is Nothing OrElse (controls.Count = 0 AndAlso eligibleImplicitControls.Count = 0) Then
            Return scope
        End If

        Dim effectiveGroupMode = SilaSubLedgerSettings.NormalizeMode(groupMode)

        Dim relevantControls As IEnumerable(Of SilaSubLedgerControl) = controls
        ' The Party role is always a party lookup, whether or not the references match registered
        ' controls. With references, only the referenced registered controls are candidates;
        ' without references, all of them are.
        If role = VelratoSubLedgerPickRole.Party Then
            scope.IsPartyLookup = True
            scope.Mode = Math.Max(SilaSubLedgerSettings.NormalizeMode(companyMode), effectiveGroupMode)
            If referencedIds.Count > 0 Then
                relevantControls = controls.Where(Function(c) referencedIds.Contains(c.TreeID))
            End If
        Else
            scope.Mode = effectiveGroupMode
        End If

        ' Candidates are ordered by party-type order, then SortOrder, then TreeNum. The
        ' default-control search below therefore finds the lowest-sorted control of a type first.
        AddPermitted(scope, relevantControls.OrderBy(Function(c) SilaSubLedgerControlService.PartyTypeOrder(c.PartyType)).ThenBy(Function(c) c.SortOrder).ThenBy(Function(c) c.TreeNum), canPick)
        ' Implicit accounts are appended after the permitted controls without passing through
        ' AddPermitted. Their ids are recorded so Explain can name them.
        For Each implicitControl In eligibleImplicitControls
            scope.Controls.Add(implicitControl)
            scope.ImplicitControlIds.Add(implicitControl.TreeID)
        Next

        If role = VelratoSubLedgerPickRole.Party Then
            Dim partyType = SilaSubLedgerControlService.NormalizePartyType(typeHint)
            If referencedIds.Count > 0 Then
                ' With references, a default is chosen only when exactly one control remains,
                ' counting implicit ones. If two or more remain, DefaultControlID stays unset.
                If scope.Controls.Count = 1 Then
                    scope.DefaultControlID = scope.Controls(0).TreeID
                End If
            Else
                ' Without references, the default is the first control whose party type equals the
                ' normalized hint. An empty normalized hint matches no control.
                Dim defaultControl = scope.Controls.FirstOrDefault(Function(c) partyType <> "" AndAlso c.PartyType = partyType)
                If defaultControl IsNot Nothing Then
                    scope.DefaultControlID = defaultControl.TreeID
                End If
            End If
        End If
        Return scope
    End Function

    ''' <summary>
    ''' Appends the permitted candidates to scope.Controls in the order given, and records the
    ''' caption of each denied type once, in first-seen order.
    ''' </summary>
    Private Shared Sub AddPermitted(ByVal scope As VelratoSubLedgerPickScope,
                                    ByVal candidates As IEnumerable(Of SilaSubLedgerControl),
                                    ByVal canPick As Func(Of String, Boolean))
        For Each ctrl As SilaSubLedgerControl In candidates
            ' A type that is not available is skipped entirely: it is neither offered nor reported
            ' as denied.
            If Not SilaSubLedgerControlService.IsPartyTypeAvailable(ctrl.PartyType) Then Continue For
            ' A Nothing canPick admits every available type.
            If canPick Is Nothing OrElse canPick(SilaSubLedgerControlService.PartyTypePermission(ctrl.PartyType)) Then
                scope.Controls.Add(ctrl)
            Else
                Dim caption = SilaSubLedgerControlService.PartyTypeCaption(ctrl.PartyType)
                If Not scope.DeniedTypes.Contains(caption) Then
                    scope.DeniedTypes.Add(caption)
                End If
            End If
        Next
    End Sub

    ''' <summary>Runtime permission gate shared by live and cached callers.</summary>
    Public Shared Function CanPickType(ByVal permission As String) As Boolean
        ' The checks run in order: hospital visibility, then the license, then user number 0, then
        ' legacy field permission. User 0 is therefore still bound by the first two checks.
        If SilaSubLedgerControlService.IsHospitalPermission(permission) _
           AndAlso Not SilaSubLedgerControlService.HospitalTypesVisible Then
            Return False
        End If
        If Not VelratoModuleAccessService.PermissionLicenseAllowed(permission, False) Then Return False
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber = 0 Then Return True
        Return SilaPermissionEvaluator.CanExecuteLegacyField(permission, False)
    End Function

    Public Shared Function CurrentGroupMode() As Integer
        ' Returns 0 for user number 0, for a missing user row, and when the row lacks the
        ' SubLedgerPickMode column.
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber = 0 Then Return 0
        If TelvaBexModule.UserDr Is Nothing OrElse Not TelvaBexModule.UserDr.Table.Columns.Contains("SubLedgerPickMode") Then Return 0
        Return SilaSubLedgerSettings.NormalizeMode(TelvaBexModule.UserDr("SubLedgerPickMode"))
    End Function

    Public Shared Function Resolve(ByVal connectionString As String, ByVal callerConditional As String) As VelratoSubLedgerPickScope
        ' This is the Auto resolution with an empty type hint.
        Return ResolveFor(connectionString, VelratoSubLedgerPickRole.Auto, "", callerConditional)
    End Function

    Public Shared Function ResolveFor(ByVal connectionString As String, ByVal role As VelratoSubLedgerPickRole,
                                      ByVal typeHint As String, ByVal callerConditional As String) As VelratoSubLedgerPickScope
        Dim inputs = ReadResolveInputs(connectionString, role, typeHint, callerConditional)
        ' When the schema is not ready or the feature is off, a fresh scope is returned with
        ' Enabled at its default and no notice.
        If Not inputs.Settings.SchemaReady OrElse Not inputs.Settings.Enabled Then Return New VelratoSubLedgerPickScope()
        ' Enabled is passed as True because the settings check above has already passed.
        Dim scope = DecideFor(role, typeHint, True, inputs.Settings.PickMode, CurrentGroupMode(), inputs.Controls, callerConditional, AddressOf CanPickType, inputs.Implicit)
        ' Explain receives the registered count rather than the scope's count, so it can detect an
        ' empty catalogue even when implicit accounts fill the scope.
        scope.Notice = Explain(scope, inputs.Controls.Count)
        Return scope
    End Function

    ''' <summary>
    ''' Controls and Implicit stay Nothing when ReadResolveInputs stops at the settings check.
    ''' Implicit is also Nothing for the Auto role or when there are no unregistered references, and
    ''' DecideFor treats Nothing as having no implicit accounts.
    ''' </summary>
    Private NotInheritable Class ResolveInputs
        Public Settings As SilaSubLedgerCompanySettings
        Public Controls As List(Of SilaSubLedgerControl)
        Public Implicit As List(Of SilaSubLedgerControl)
    End Class

    Private Shared ReadOnly ResolvedLock As New Object()
    ''' <summary>
    ''' Each value pairs a UTC expiry time with the stored scope.
    ''' </summary>
    Private Shared ReadOnly ResolvedMemo As New Dictionary(Of String, KeyValuePair(Of DateTime, VelratoSubLedgerPickScope))(StringComparer.Ordinal)
    Private Const ResolvedTtlSeconds As Integer = 300

    Private Shared Function ResolvedCacheKey(ByVal connectionString As String,
                                             ByVal role As VelratoSubLedgerPickRole,
                                             ByVal typeHint As String,
                                             ByVal callerConditional As String) As String
        ' The key joins its fields with the U+001F character. Because it includes user number,
        ' permission identity, invalidation stamp and group mode, a change in any of them produces
        ' a new key instead of reusing an older scope.
        Return String.Join(ChrW(&H1F), New String() {
            If(connectionString, ""),
            VelratoWorkspaceAuthorizationService.CurrentUserNumber().ToString(CultureInfo.InvariantCulture),
            VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(),
            SilaPermissionEvaluator.InvalidationStamp.ToString(CultureInfo.InvariantCulture),
            CurrentGroupMode().ToString(CultureInfo.InvariantCulture),
            CInt(role).ToString(CultureInfo.InvariantCulture),
            If(typeHint, ""),
            If(callerConditional, "")})
    End Function

    Private Shared Function TryGetResolved(ByVal key As String, ByRef scope As VelratoSubLedgerPickScope) As Boolean
        SyncLock ResolvedLock
            Dim item As KeyValuePair(Of DateTime, VelratoSubLedgerPickScope) = Nothing
            ' An expired entry counts as a miss but is not removed here. It is overwritten on the
            ' next store or dropped when the memo is cleared.
            If ResolvedMemo.TryGetValue(key, item) AndAlso DateTime.UtcNow < item.Key Then
                ' The caller gets a copy, so changes it makes do not reach the stored scope.
                scope = item.Value.Copy()
                Return True
            End If
        End SyncLock
        Return False
    End Function

    Private Shared Sub RememberResolved(ByVal key As String, ByVal scope As VelratoSubLedgerPickScope)
        If scope Is Nothing Then Return
        SyncLock ResolvedLock
            ' Once 64 entries are stored, the whole memo is cleared rather than evicting single
            ' entries, which keeps its size bounded.
            If ResolvedMemo.Count >= 64 Then ResolvedMemo.Clear()
            ResolvedMemo(key) = New KeyValuePair(Of DateTime, VelratoSubLedgerPickScope)(
                DateTime.UtcNow.AddSeconds(ResolvedTtlSeconds), scope.Copy())
        End SyncLock
    End Sub

    Public Shared Sub ForgetResolved()
        SyncLock ResolvedLock
            ResolvedMemo.Clear()
        End SyncLock
    End Sub

    ''' <summary>Memoized ResolveFor for the same permission-bound context. Scopes are copied
    ''' when stored and when handed out.</summary>
    Public Shared Function ResolveForCached(ByVal connectionString As String,
                                             ByVal role As VelratoSubLedgerPickRole,
                                             ByVal typeHint As String,
                                             ByVal callerConditional As String) As VelratoSubLedgerPickScope
        ' With the switch off, every call resolves afresh and the memo is neither read nor
        ' written.
        If Not VelratoStartupPerformanceSwitches.AccountSearchScopeMemo Then
            Return ResolveFor(connectionString, role, typeHint, callerConditional)
        End If

        Dim key = ResolvedCacheKey(connectionString, role, typeHint, callerConditional)
        Dim scope As VelratoSubLedgerPickScope = Nothing
        ' Two callers that miss at the same time both resolve, and whichever stores last wins.
        If TryGetResolved(key, scope) Then Return scope

        Dim resolved = ResolveFor(connectionString, role, typeHint, callerConditional)
        RememberResolved(key, resolved)
        Return resolved
    End Function

    Public Shared Async Function ResolveForCachedAsync(ByVal connectionString As String,
                                                  ByVal role As VelratoSubLedgerPickRole,
                                                  ByVal typeHint As String,
                                                  ByVal callerConditional As String) As Task(Of VelratoSubLedgerPickScope)
        ' As in ResolveForCached, with AccountSearchScopeMemo off nothing is read from or
        ' stored in the memo.
        Dim useMemo = VelratoStartupPerformanceSwitches.AccountSearchScopeMemo
        ' The key is built before the await, so it reflects the permission context at the time of
        ' the call.
        Dim key = ResolvedCacheKey(connectionString, role, typeHint, callerConditional)
        Dim cached As VelratoSubLedgerPickScope = Nothing
        If useMemo AndAlso TryGetResolved(key, cached) Then Return cached

        ' Only the loading step runs on the thread pool. The decision, the group mode and the
        ' permission checks run on the continuation after the await.
        Dim inputs = Await Task.Run(Function() ReadResolveInputs(connectionString, role, typeHint, callerConditional))
        Dim scope As VelratoSubLedgerPickScope
        If Not inputs.Settings.SchemaReady OrElse Not inputs.Settings.Enabled Then
            scope = New VelratoSubLedgerPickScope()
        Else
            scope = DecideFor(role, typeHint, True, inputs.Settings.PickMode, CurrentGroupMode(), inputs.Controls, callerConditional, AddressOf CanPickType, inputs.Implicit)
            scope.Notice = Explain(scope, inputs.Controls.Count)
        End If
        ' Remember only while the permission context is still the one the key was built for.
        If useMemo AndAlso String.Equals(key, ResolvedCacheKey(connectionString, role, typeHint, callerConditional), StringComparison.Ordinal) Then
            RememberResolved(key, scope)
        End If
        Return scope
    End Function

    Private Shared Function ReadResolveInputs(ByVal connectionString As String,
                                              ByVal role As VelratoSubLedgerPickRole,
                                              ByVal typeHint As String,
                                              ByVal callerConditional As String) As ResolveInputs
        Dim inputs As New ResolveInputs()
        inputs.Settings = SilaSubLedgerSettings.Load(connectionString)
        ' Returns before loading controls, so Controls stays Nothing for callers that check the
        ' settings first.
        If Not inputs.Settings.SchemaReady OrElse Not inputs.Settings.Enabled Then Return inputs
        inputs.Controls = SilaSubLedgerControlService.LoadControls(connectionString)
        If role <> VelratoSubLedgerPickRole.Auto Then
            ' Only referenced ids that are not registered controls are loaded, and only for roles
            ' other than Auto, since Decide never uses implicit accounts.
            Dim referencedIds = ReferencedAccountIds(callerConditional).
                Where(Function(id) Not inputs.Controls.Any(Function(c) c.TreeID = id)).ToList()
            If referencedIds.Count > 0 Then
                inputs.Implicit = SilaSubLedgerControlService.LoadAccounts(connectionString, referencedIds, typeHint)
            End If
        End If
        Return inputs
    End Function

    ''' <summary>One-line operator notice for the picker. Empty means no notice.</summary>
    Public Shared Function Explain(ByVal scope As VelratoSubLedgerPickScope, ByVal registeredCount As Integer) As String
        ' A Nothing or disabled scope gets no notice.
        If scope Is Nothing OrElse Not scope.Enabled Then Return ""
        ' This notice appears only when nothing is registered and no implicit account was
        ' admitted. It points the operator to the registration setup.
        If registeredCount = 0 AndAlso scope.ImplicitControlIds.Count = 0 Then Return "لا حسابات إجمالية مسجلة بعد. سجّلها من «إعداد الأستاذ المساعد» بزر «اقتراح الحسابات»."
        ' The implicit-account notice takes precedence over the denied-type notice. It names each
        ' implicit account as its number and name taken from scope.Controls.
        If scope.ImplicitControlIds.Count > 0 Then
            Dim implicitLabels = scope.Controls.Where(Function(c) scope.ImplicitControlIds.Contains(c.TreeID)).Select(Function(c) "«" & c.TreeNum & " - " & c.TreeName & "»")
            Return "حساب الدفتر " & String.Join("، ", implicitLabels) & " غير مسجل حسابًا إجماليًا. سجّله من «إعداد الأستاذ المساعد»."
        End If
        ' The denied-type notice appears only when nothing at all is offered. A scope with some
        ' permitted types gets no notice even if other types were denied.
        If scope.Controls.Count = 0 AndAlso scope.DeniedTypes.Count > 0 Then
            Return "ليس لديك صلاحية اختيار الحسابات التحليلية من نوع: " & String.Join("، ", scope.DeniedTypes)
        End If
        Return ""
    End Function
End Class
