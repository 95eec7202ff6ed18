''' <summary>
''' Tracks which company is selected and which licensing route it uses (no company, unknown, legacy
''' or grouped). It hands out SilaLicenseWork snapshots stamped with the epoch, the route and the
''' coordinator context, and each operation rejects snapshots that no longer match. Selection runs
''' BeginSelection and then ApplySelection, which picks the route from the identity flags, saved
''' grouped bindings and grouped candidates this session has seen. Server calls (Discover, Activate,
''' Refresh, AcquireResource, Reset) build their request while holding Gate, call the transport
''' without it, and then re-check the snapshot inside Commit. All mutable state is guarded by Gate,
''' and changes are reported through the publish delegate.
''' </summary>
Public NotInheritable Class SilaLicenseSession
    ''' <summary>
    ''' Guards every mutable field. It is public so callers can serialize with the session. SyncLock
    ''' is reentrant, so members that already hold it, such as ApplySelection calling Evaluate, can
    ''' lock it again.
    ''' </summary>
    Public ReadOnly Gate As New Object
    Private ReadOnly _factory As Func(Of SilaGroupedCoordinator)
    ''' <summary>
    ''' Reads the startup identity for a configuration and registry key. SelectCompany uses it for
    ''' online selection.
    ''' </summary>
    Private ReadOnly _read As Func(Of String, String, VelratoCompanyStartupIdentity)
    ''' <summary>
    ''' Captures a business identity on demand. ActivateCore uses it when no identity is loaded, and
    ''' CompanyBusinessId uses it for an unassigned legacy identity.
    ''' </summary>
    Private ReadOnly _capture As Func(Of String, String, VelratoCompanyBusinessIdentity)
    ''' <summary>
    ''' Called with configuration, key, current business id, target business id and association id.
    ''' It persists a grouped association and returns the resulting identity.
    ''' </summary>
    Private ReadOnly _associate As Func(Of String, String, Guid, Guid, Guid, VelratoCompanyBusinessIdentity)
    ''' <summary>
    ''' Same shape as _associate. It is used instead of it only when ActivateCore decides a locked
    ''' business must be rebound.
    ''' </summary>
    Private ReadOnly _rebind As Func(Of String, String, Guid, Guid, Guid, VelratoCompanyBusinessIdentity)
    ''' <summary>
    ''' Sends a request with a password and a timeout in seconds-like units; every call here passes
    ''' 8 or the caller's timeout. Fetch wraps it to turn exceptions into failure responses.
    ''' </summary>
    Private ReadOnly _transport As Func(Of VelratoGroupedRequest, String, Integer, VelratoGroupedResponse)
    ''' <summary>
    ''' Receives a fresh snapshot and a state result each time the session invalidates, evaluates,
    ''' commits or publishes device state.
    ''' </summary>
    Private ReadOnly _publish As Action(Of SilaLicenseWork, VelratoGroupedStateResult)
    Private ReadOnly _app As Func(Of String)
    ''' <summary>
    ''' Created on first use by the Coordinator property. Until then CaptureWork yields a Nothing
    ''' context.
    ''' </summary>
    Private _coordinator As SilaGroupedCoordinator
    ''' <summary>
    ''' Incremented by each Invalidate. Any snapshot that carries an older epoch fails IsCurrent and
    ''' IsSelectionCurrent.
    ''' </summary>
    Private _epoch As Long = 1
    Private _route As SilaLicenseRoute = SilaLicenseRoute.NoCompany
    Private _configuration As String
    Private _key As String
    Private _identity As VelratoCompanyBusinessIdentity
    ''' <summary>
    ''' True when the selected identity reported LegacyIdentityUnassigned. CompanyBusinessId then
    ''' tries to capture an identity lazily.
    ''' </summary>
    Private _identityUnassigned As Boolean
    Private _selectedStatus As SilaCompanyStartupIdentityStatus
    Private _hasSelectedIdentity As Boolean
    ''' <summary>
    ''' Set for selections made from a remembered identity. It blocks Discover, activation, release,
    ''' reset and network fetches.
    ''' </summary>
    Private _remembered As Boolean
    ''' <summary>
    ''' Hash of configuration, a NUL separator and the key. It serves as the key into _knownGrouped,
    ''' and remembered selections with an empty configuration take a saved digest instead.
    ''' </summary>
    Private _selectionDigest As String
    ''' <summary>Shared line shown when grouped activation is requested
    ''' while only a remembered identity is available.</summary>
    Public Const ConnectionRequiredLine As String =
        "التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال."
    ''' <summary>
    ''' Status reported by Evaluate whenever the route is not grouped or no grouped context exists.
    ''' Invalidate and ApplySelection overwrite it.
    ''' </summary>
    Private _blocked As String = "NO_COMPANY"
    ''' <summary>
    ''' Selection digests this session has seen on the grouped route. ApplySelection keeps such a
    ''' selection grouped even when the identity flags would send it to legacy.
    ''' </summary>
    Private ReadOnly _knownGrouped As New HashSet(Of String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Association ids seen as grouped. They have the same effect as _knownGrouped but match across
    ''' different digests.
    ''' </summary>
    Private ReadOnly _knownGroupedAssociations As New HashSet(Of Guid)

    Public ReadOnly Property UsingRememberedIdentity As Boolean
        Get
            SyncLock Gate
                Return _remembered
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the live selection only for an online selection whose key matches, ignoring case.
    ''' configuration is cleared first, so every early return leaves it Nothing.
    ''' </summary>
    Friend Function OnlineIdentity(registryKey As String, ByRef configuration As String) As VelratoCompanyStartupIdentity
        SyncLock Gate
            configuration = Nothing
            If _remembered OrElse Not _hasSelectedIdentity OrElse
               Not String.Equals(_key, registryKey, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            configuration = _configuration
            Return SelectedIdentity()
        End SyncLock
    End Function

    ''' <summary>
    ''' Reports CompanyIdentityAvailable whenever an identity is loaded, and otherwise the status
    ''' recorded at selection. Callers hold Gate.
    ''' </summary>
    Private Function SelectedIdentity() As VelratoCompanyStartupIdentity
        Return New VelratoCompanyStartupIdentity(_key,
                                              If(_identity Is Nothing,
                                                 _selectedStatus,
                                                 SilaCompanyStartupIdentityStatus.CompanyIdentityAvailable),
                                              _identity)
    End Function

    ''' <summary>
    ''' When rebind is omitted, ActivateCore never rebinds. A locked business that differs from the
    ''' chosen one then yields BUSINESS_MISMATCH.
    ''' </summary>
    Public Sub New(factory As Func(Of SilaGroupedCoordinator),
                   app As Func(Of String),
                   read As Func(Of String, String, VelratoCompanyStartupIdentity),
                   capture As Func(Of String, String, VelratoCompanyBusinessIdentity),
                   associate As Func(Of String, String, Guid, Guid, Guid, VelratoCompanyBusinessIdentity),
                   transport As Func(Of VelratoGroupedRequest, String, Integer, VelratoGroupedResponse),
                   publish As Action(Of SilaLicenseWork, VelratoGroupedStateResult),
                   Optional rebind As Func(Of String, String, Guid, Guid, Guid, VelratoCompanyBusinessIdentity) = Nothing)
        _factory = factory
        _app = app
        _read = read
        _capture = capture
        _associate = associate
        _transport = transport
        _publish = publish
        _rebind = rebind
    End Sub

    ''' <summary>
    ''' Performs no locking itself. Every use in this class happens with Gate held, so the lazy
    ''' creation runs at most once per session.
    ''' </summary>
    Private ReadOnly Property Coordinator As SilaGroupedCoordinator
        Get
            If _coordinator Is Nothing Then _coordinator = _factory()
            Return _coordinator
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the hash of NUL followed by NO_COMPANY when nothing is selected. That equals
    ''' the digest BeginSelection computes for an empty configuration with no key.
    ''' </summary>
    Friend ReadOnly Property ReplacementSelectionKey As String
        Get
            SyncLock Gate
                Return If(_selectionDigest, VelratoGroupedPaths.Hash(ChrW(0) & "NO_COMPANY"))
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property ReplacementPaths As VelratoGroupedPaths
        Get
            SyncLock Gate
                Return Coordinator.StoragePaths
            End SyncLock
        End Get
    End Property

    Friend Function ReplacementBindings() As IList(Of Tuple(Of Guid, String, Long, Long))
        SyncLock Gate
            Return Coordinator.SavedBindings()
        End SyncLock
    End Function

    ''' <summary>
    ''' The snapshot carries the coordinator's current context, or Nothing if no context exists or
    ''' the coordinator was never created.
    ''' </summary>
    Public Function CaptureWork() As SilaLicenseWork
        SyncLock Gate
            Return New SilaLicenseWork(_epoch, _route, _coordinator?.Current)
        End SyncLock
    End Function

    ''' <summary>
    ''' Stale if epoch or route moved, or if any of the five context fields differ. Example: a
    ''' snapshot taken before a device reset changes ObservedResetId fails here even with the same
    ''' epoch. A snapshot with no context is current only while the coordinator also has none.
    ''' </summary>
    Public Function IsCurrent(work As SilaLicenseWork) As Boolean
        SyncLock Gate
            If work Is Nothing OrElse work.Epoch <> _epoch OrElse work.Route <> _route Then Return False
            Dim c = _coordinator?.Current
            Return (work.Context Is Nothing AndAlso c Is Nothing) OrElse
                   (Not work.Context Is Nothing AndAlso Not c Is Nothing AndAlso
                    work.Context.Epoch = c.Epoch AndAlso
                    work.Context.DeviceGeneration = c.DeviceGeneration AndAlso
                    work.Context.ObservedResetId = c.ObservedResetId AndAlso
                    work.Context.AgreementId = c.AgreementId AndAlso
                    work.Context.DeviceSeatId = c.DeviceSeatId)
        End SyncLock
    End Function

    ''' <summary>
    ''' Checks only epoch and route and ignores the coordinator context. It suits legacy work, which
    ''' has no grouped context to compare.
    ''' </summary>
    Public Function IsSelectionCurrent(work As SilaLicenseWork) As Boolean
        SyncLock Gate
            Return Not work Is Nothing AndAlso work.Epoch = _epoch AndAlso work.Route = _route
        End SyncLock
    End Function

    ''' <summary>
    ''' Bumping the epoch first makes every outstanding snapshot stale before the coordinator
    ''' context is cleared. The published snapshot therefore already carries the new epoch and
    ''' route. Callers hold Gate.
    ''' </summary>
    Private Sub Invalidate(route As SilaLicenseRoute, status As String)
        _epoch += 1
        _route = route
        _blocked = status
        If Not _coordinator Is Nothing Then _coordinator.ClearContext()
        _publish(CaptureWork, New VelratoGroupedStateResult(status, False, Nothing, Nothing, Nothing, False))
    End Sub

    ''' <summary>
    ''' Clears every selection field, then invalidates to NoCompany so pending work started for the
    ''' old company is rejected.
    ''' </summary>
    Public Sub ClearCompany()
        SyncLock Gate
            _hasSelectedIdentity = False
            _remembered = False
            _selectionDigest = Nothing
            _configuration = Nothing
            _key = Nothing
            _identity = Nothing
            _identityUnassigned = False
            Invalidate(SilaLicenseRoute.NoCompany, "NO_COMPANY")
        End SyncLock
    End Sub

    ''' <summary>
    ''' BeginSelection invalidates before _read runs. If _read or ApplySelection throws, the session
    ''' is left on the Unknown route with REGISTRY_UNAVAILABLE as its blocked status.
    ''' </summary>
    Public Sub SelectCompany(configuration As String, registryKey As String)
        SyncLock Gate
            BeginSelection(configuration, registryKey)
            ApplySelection(configuration, registryKey, _read(configuration, registryKey))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Example digest: configuration "A" and key "K" hash "A", NUL, "K"; a Nothing key hashes "A",
    ''' NUL, "NO_COMPANY". Identity fields and flags are reset so no value from the previous company
    ''' survives into ApplySelection.
    ''' </summary>
    Private Sub BeginSelection(configuration As String, registryKey As String)
        _selectionDigest = VelratoGroupedPaths.Hash(configuration & ChrW(0) &
                                                 (If(registryKey, "NO_COMPANY")))
        _configuration = configuration
        _key = registryKey
        _identity = Nothing
        _identityUnassigned = False
        _remembered = False
        _hasSelectedIdentity = False
        Invalidate(SilaLicenseRoute.Unknown, "REGISTRY_UNAVAILABLE")
    End Sub


    Public Sub SelectCompanyRemembered(configuration As String, registryKey As String, identity As VelratoCompanyStartupIdentity, Optional savedSelectionDigest As String = Nothing)
        SelectVerifiedCompany(configuration, registryKey, identity, True, savedSelectionDigest)
    End Sub

    ''' <summary>
    ''' A read-only (remembered) selection with no configuration cannot derive its digest. The
    ''' caller must supply the saved one or the call throws, because _knownGrouped lookups depend on
    ''' it.
    ''' </summary>
    Friend Sub SelectVerifiedCompany(configuration As String, registryKey As String, selected As VelratoCompanyStartupIdentity, readOnlyIdentity As Boolean, Optional savedSelectionDigest As String = Nothing)
        SyncLock Gate
            BeginSelection(configuration, registryKey)
            _remembered = readOnlyIdentity
            If readOnlyIdentity AndAlso String.IsNullOrEmpty(configuration) Then
                If String.IsNullOrWhiteSpace(savedSelectionDigest) Then Throw New InvalidOperationException("REGISTRY_UNAVAILABLE")
                _selectionDigest = savedSelectionDigest
            End If
            ApplySelection(configuration, registryKey, selected)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Throws when the identity is missing, the key is blank or the identity's key differs,
    ''' ignoring case. By then BeginSelection has already invalidated, so the route stays Unknown.
    ''' </summary>
    Private Sub ApplySelection(configuration As String, registryKey As String,
                               selected As VelratoCompanyStartupIdentity)
        If selected Is Nothing OrElse String.IsNullOrWhiteSpace(registryKey) OrElse
           Not String.Equals(selected.RegistryKey, registryKey, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("REGISTRY_UNAVAILABLE")
        End If
        _selectedStatus = selected.Status
        _hasSelectedIdentity = True
        _identity = selected.Identity
        _identityUnassigned = selected.Status = SilaCompanyStartupIdentityStatus.LegacyIdentityUnassigned
        Dim groupedSelection As VelratoGroupedSavedBindingResult = Nothing
        ' An identity flagged as legacy may already have grouped state saved by the coordinator,
        ' so its saved binding is looked up before trusting the flag.
        If _identity IsNot Nothing AndAlso Not _identity.GroupedRequired Then
            groupedSelection = Coordinator.SelectSavedContext(
                registryKey, _identity.AssociationId, _identity.BusinessId)
            ' Unreadable grouped state forces the grouped route with a blocked status. Evaluate
            ' publishes it, and the remaining routing is skipped.
            If groupedSelection.Status = SilaGroupedSavedBindingStatus.StateUnavailable Then
                _route = SilaLicenseRoute.Grouped
                _blocked = "StateUnavailable"
                Evaluate(CaptureWork())
                Return
            End If
            ' A saved grouped binding marks this digest and association as grouped. The legacy
            ' check below therefore falls through to the grouped route.
            If groupedSelection.Status = SilaGroupedSavedBindingStatus.Selected Then
                _knownGrouped.Add(_selectionDigest)
                _knownGroupedAssociations.Add(_identity.AssociationId)
                VelratoActivationLog.Note(
                    "Grouped",
                    "SelectCompany",
                    "LEGACY_FLAG_BUT_GROUPED_STATE",
                    Nothing)
            End If
        End If
        ' The legacy route is chosen only when there is no identity, or the identity is neither
        ' grouped-required nor associated, and this session has not seen the digest or association
        ' as grouped. Example: GroupedRequired False, no AssociatedFromBusinessId and an unknown
        ' digest gives Legacy.
        If selected.Identity Is Nothing OrElse
           (Not selected.Identity.GroupedRequired AndAlso
            Not selected.Identity.AssociatedFromBusinessId.HasValue) Then
            If Not _knownGrouped.Contains(_selectionDigest) AndAlso
               (selected.Identity Is Nothing OrElse Not _knownGroupedAssociations.Contains(selected.Identity.AssociationId)) Then
                _route = SilaLicenseRoute.Legacy
                Return
            End If
        End If
        _route = SilaLicenseRoute.Grouped
        ' A known grouped selection with no identity cannot have a grouped context, so it stays
        ' blocked until activation captures one.
        If _identity Is Nothing Then
            _blocked = "GROUPED_ASSOCIATION_REQUIRED"
            Evaluate(CaptureWork())
            Return
        End If
        ' Reuses the saved-binding lookup made above when one exists, instead of querying the
        ' coordinator a second time. The blocked status becomes that lookup's status name.
        Dim selection = If(groupedSelection,
                           Coordinator.SelectSavedContext(registryKey,
                                                          _identity.AssociationId,
                                                          _identity.BusinessId))
        _blocked = selection.Status.ToString()
        Evaluate(CaptureWork())
    End Sub

    ''' <summary>
    ''' Stale work returns STALE_CONTEXT without publishing. Every other outcome is published with a
    ''' fresh snapshot.
    ''' </summary>
    Public Function Evaluate(work As SilaLicenseWork) As VelratoGroupedStateResult
        SyncLock Gate
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            Dim result As VelratoGroupedStateResult
            If _route <> SilaLicenseRoute.Grouped OrElse work.Context Is Nothing Then
                result = New VelratoGroupedStateResult(_blocked, False, Nothing, Nothing,
                                                    Nothing, False)
            Else
                result = Coordinator.Evaluate(work.Context, Nothing)
                ' A revision change is re-evaluated once against the coordinator's Current context
                ' rather than the snapshot's.
                If result.Status = "DEVICE_REVISION_CHANGED" Then
                    result = Coordinator.Evaluate(Coordinator.Current, Nothing)
                End If
            End If
            _publish(CaptureWork(), result)
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' Only the request is built under Gate. The transport call runs without the lock, so other
    ''' session calls are not blocked during the network round trip. Exceptions from _transport are
    ''' not caught here, unlike in Fetch. The password is kept in the discovery for the later
    ''' activation request.
    ''' </summary>
    Public Function Discover(work As SilaLicenseWork, code As String,
                             password As String) As SilaLicenseDiscovery
        Dim request As VelratoGroupedRequest
        SyncLock Gate
            If _remembered Then Throw New InvalidOperationException(ConnectionRequiredLine)
            If Not IsCurrent(work) Then Throw New InvalidOperationException("STALE_CONTEXT")
            request = New VelratoGroupedRequest(SilaGroupedOperation.Describe, _app(),
                                             code, Nothing, Guid.Empty, work.Epoch, 0, 0, Nothing,
                                             Nothing, 0, Nothing, Nothing)
        End SyncLock
        Return New SilaLicenseDiscovery(
            work, _transport(request, password, 8), password)
    End Function

    ''' <summary>
    ''' Returns Guid.Empty, the value of Nothing for Guid, unless a grouped identity is selected.
    ''' </summary>
    Public Function LockedBusinessId() As Guid
        SyncLock Gate
            If _identity Is Nothing OrElse _route <> SilaLicenseRoute.Grouped Then Return Nothing
            Return _identity.BusinessId
        End SyncLock
    End Function

    ''' <summary>
    ''' Legacy selections only. An online, unassigned identity is captured on first call and kept
    ''' only if it is not grouped-required. Otherwise the result is Guid.Empty.
    ''' </summary>
    Public Function CompanyBusinessId(work As SilaLicenseWork) As Guid
        SyncLock Gate
            If work Is Nothing OrElse Not IsSelectionCurrent(work) OrElse
               _route <> SilaLicenseRoute.Legacy Then Return Nothing
            If Not _remembered AndAlso _identity Is Nothing AndAlso
               _identityUnassigned AndAlso Not String.IsNullOrWhiteSpace(_key) Then
                Dim identity = _capture(_configuration, _key)
                If identity IsNot Nothing AndAlso Not identity.GroupedRequired Then
                    _identity = identity
                    _identityUnassigned = False
                End If
            End If
            If _identity Is Nothing OrElse _identity.GroupedRequired Then Return Nothing
            Return _identity.BusinessId
        End SyncLock
    End Function

    ''' <summary>
    ''' Every guard must pass. These include a current discovery that says Ungrouped and a locked id
    ''' that matches the loaded identity, or nothing is released. The grouped markers are removed
    ''' before SelectCompany so that ApplySelection can route to legacy. A snapshot is returned only
    ''' if that reselection actually lands on Legacy.
    ''' </summary>
    Public Function ReleaseGroupedCompany(discovery As SilaLicenseDiscovery,
        lockedBusinessId As Guid,
        release As Func(Of String, String, Guid, Guid, VelratoCompanyBusinessIdentity),
        Optional replacementSaved As Boolean = False) As SilaLicenseWork
        SyncLock Gate
            If _remembered Then Return Nothing
            If discovery Is Nothing OrElse release Is Nothing OrElse Not IsCurrent(discovery.Work) OrElse
               _route <> SilaLicenseRoute.Grouped OrElse
               Not discovery.Response.Outcome = SilaGroupedOutcome.Ungrouped OrElse
               _identity Is Nothing OrElse
               lockedBusinessId = Nothing OrElse _identity.BusinessId <> lockedBusinessId OrElse
               String.IsNullOrWhiteSpace(_key) Then Return Nothing
            Dim associationId = _identity.AssociationId
            release(_configuration, _key, lockedBusinessId, associationId)
            Coordinator.ForgetReleasedBusiness(lockedBusinessId, replacementSaved)
            _knownGrouped.Remove(_selectionDigest)
            _knownGroupedAssociations.Remove(associationId)
            SelectCompany(_configuration, _key)
            If _route <> SilaLicenseRoute.Legacy Then Return Nothing
            Return CaptureWork()
        End SyncLock
    End Function

    Friend Function WithReplacementTransaction(Of T)(
        operation As Func(Of T)) As T
        SyncLock Gate
            Return Coordinator.WithExplicitReplacement(operation)
        End SyncLock
    End Function

    ''' <summary>
    ''' Re-runs the same selection. The remembered path passes the current digest, which
    ''' BeginSelection always set, so an empty configuration does not throw there.
    ''' </summary>
    Friend Sub ReloadSelectedCompany()
        SyncLock Gate
            If String.IsNullOrWhiteSpace(_key) Then Return
            If _remembered Then
                SelectCompanyRemembered(_configuration, _key, SelectedIdentity(),
                                        _selectionDigest)
            Else
                SelectCompany(_configuration, _key)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Legacy activation is offered only online, for current discovery work, on a Legacy or
    ''' NoCompany route, when the server reported the code as ungrouped.
    ''' </summary>
    Public Function CanActivateLegacy(discovery As SilaLicenseDiscovery) As Boolean
        SyncLock Gate
            Return Not _remembered AndAlso Not discovery Is Nothing AndAlso IsCurrent(discovery.Work) AndAlso
                   (_route = SilaLicenseRoute.Legacy OrElse _route = SilaLicenseRoute.NoCompany) AndAlso
                   discovery.Response.Outcome = SilaGroupedOutcome.Ungrouped
        End SyncLock
    End Function

    Public Function Activate(discovery As SilaLicenseDiscovery, business As Guid,
                             Optional replacementRequestId As Guid = Nothing,
                             Optional previousCode As String = Nothing,
                             Optional serverAccepted As Action = Nothing) As VelratoGroupedStateResult
        ' This check runs before Gate is taken. The replacement path repeats it under the lock
        ' because the selection can change in between.
        If UsingRememberedIdentity Then Return New VelratoGroupedStateResult(
            "BRANCH_ONLINE_REQUIRED", False, Nothing, Nothing, Nothing, False)
        If replacementRequestId = Guid.Empty Then
            Return ActivateCore(discovery, business, Guid.Empty, Nothing, Nothing)
        End If
        ' Explicit replacement runs inside the coordinator's replacement
        ' transaction while the session gate is held, so the selection cannot
        ' change before server admission.
        SyncLock Gate
            If _remembered Then Return New VelratoGroupedStateResult(
                "BRANCH_ONLINE_REQUIRED", False, Nothing, Nothing, Nothing, False)
            ' A rejected replacement must restore the selection made before the
            ' transaction started, including grouped candidates remembered by the session.
            Dim savedConfiguration = _configuration
            Dim savedKey = _key
            ' Copies are taken because the live sets are mutated during ActivateCore and must be
            ' restorable if the server rejects.
            Dim knownGrouped = New List(Of String)(_knownGrouped)
            Dim knownGroupedAssociations = New List(Of Guid)(_knownGroupedAssociations)
            Dim accepted = False
            ' ActivateCore invokes this only when the server answers with a device lease. accepted
            ' then stays True, and the grouped markers are kept even if the final result is not
            ' allowed.
            Dim acceptedCallback As Action = Sub()
                                                 accepted = True
                                                 If Not serverAccepted Is Nothing Then
                                                     serverAccepted()
                                                 End If
                                             End Sub
            ' The company is reselected only if configuration and key are unchanged. Reselecting a
            ' company the user has since switched away from would override that newer selection.
            Dim restoreSelection As Action = Sub()
                                                 If Not accepted Then
                                                     _knownGrouped.Clear()
                                                     _knownGrouped.UnionWith(knownGrouped)
                                                     _knownGroupedAssociations.Clear()
                                                     _knownGroupedAssociations.UnionWith(knownGroupedAssociations)
                                                 End If
                                                 If _configuration = savedConfiguration AndAlso
                                                    _key = savedKey Then
                                                     SelectCompany(savedConfiguration, savedKey)
                                                 End If
                                             End Sub
            Dim result As VelratoGroupedStateResult
            Try
                result = Coordinator.WithExplicitReplacement(
                    Function() ActivateCore(discovery, business, replacementRequestId,
                                            previousCode, acceptedCallback))
            Catch
                restoreSelection()
                Throw
            End Try
            ' A thrown exception and a not-allowed result both restore, so a failed replacement
            ' never leaves the pre-activation route behind.
            If Not result.Allowed Then restoreSelection()
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' Guards run in order: remembered, stale discovery, no company, then business not offered. The
    ''' first failing guard's status is returned without touching state.
    ''' </summary>
    Private Function ActivateCore(discovery As SilaLicenseDiscovery, business As Guid,
                                  replacementRequestId As Guid, previousCode As String,
                                  serverAccepted As Action) As VelratoGroupedStateResult
        Dim work As SilaLicenseWork
        Dim publish As Action
        Dim request As VelratoGroupedRequest
        SyncLock Gate
            If _remembered Then Return New VelratoGroupedStateResult(
                "BRANCH_ONLINE_REQUIRED", False, Nothing, Nothing, Nothing, False)
            If discovery Is Nothing OrElse Not IsCurrent(discovery.Work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            If _route = SilaLicenseRoute.NoCompany OrElse _route = SilaLicenseRoute.Unknown OrElse
               String.IsNullOrWhiteSpace(_key) Then Return New VelratoGroupedStateResult(
                "SELECT_COMPANY_FIRST", False, Nothing, Nothing, Nothing, False)
            If discovery.Response.Outcome <> SilaGroupedOutcome.Ungrouped OrElse
               Not discovery.Response.Businesses.Any(Function(item) item.BusinessId = business) Then Return New VelratoGroupedStateResult(
                "BUSINESS_SELECTION_REQUIRED", False, Nothing, Nothing, Nothing, False)
            Dim rebind = False
            ' Applies only to identities already locked to a business. Example: locked B1, server
            ' offers B2 and B3, user picks B2, rebind allowed. If the server still offers B1, the
            ' mismatch is refused.
            If _identity IsNot Nothing AndAlso
               (_identity.GroupedRequired OrElse _identity.AssociatedFromBusinessId.HasValue) Then
                If _identity.BusinessId <> business Then
                    Dim lockedBusiness = _identity.BusinessId
                    rebind = _rebind IsNot Nothing AndAlso
                             Not discovery.Response.Businesses.Any(
                                 Function(item) item.BusinessId = lockedBusiness)
                    If Not rebind Then Return New VelratoGroupedStateResult(
                        "BUSINESS_MISMATCH", False, Nothing, Nothing, Nothing, False)
                    ' Only a locked business that the server no longer offers may
                    ' be rebound; the rebind commits only after server admission.
                    Trace.WriteLine(
                        "Grouped identity migration: locked business " & lockedBusiness.ToString("D") &
                        " is no longer offered; rebinding to " & business.ToString("D") &
                        " after server admission.")
                End If
            End If
            ' Invalidate makes the discovery's snapshot and every other outstanding one stale.
            ' Only work captured below can reach Commit.
            _knownGrouped.Add(_selectionDigest)
            Invalidate(SilaLicenseRoute.Grouped, "ACTIVATION_REQUIRED")
            If _identity Is Nothing Then _identity = _capture(_configuration, _key)
            _knownGroupedAssociations.Add(_identity.AssociationId)
            ' The grouped association is persisted only after server admission succeeds.
            Dim identity = _identity
            Dim configuration = _configuration
            Dim registryKey = _key
            Dim associate = If(rebind, _rebind, _associate)
            Coordinator.SelectContext(registryKey, identity.AssociationId,
                                      business, identity.GroupedRequired,
                                      discovery.Response.Request.ActivationCode, 0, 0)
            ' The replacement path skips this local evaluation and relies on the coordinator's
            ' replacement transaction instead.
            If replacementRequestId = Guid.Empty Then Coordinator.Evaluate(Coordinator.Current, Nothing)
            work = CaptureWork()
            ' Runs later inside Coordinator.Commit while Commit holds Gate. The returned identity
            ' is adopted only if no invalidation happened since this snapshot.
            publish = Sub()
                          Dim candidate = associate(configuration, registryKey,
                                                    identity.BusinessId, business,
                                                    identity.AssociationId)
                          If work.Epoch = _epoch Then _identity = candidate
                      End Sub
        End SyncLock
        ' The request is built from the captured context outside the lock, so it reflects the
        ' context selected above even if the session changes meanwhile.
        Dim create = work.Context.CreateRequest(SilaGroupedOperation.Activate, Nothing, Nothing, 0)
        Dim activationRequest = New VelratoGroupedRequest(create.Operation,
                                                       create.AppCode,
                                                       create.ActivationCode,
                                                       create.DeviceFingerprint,
                                                       create.BusinessId,
                                                       create.Epoch,
                                                       create.ExpectedAgreementId,
                                                       create.ExpectedDeviceSeatId,
                                                       Nothing,
                                                       Nothing,
                                                       0,
                                                       replacementRequestId,
                                                       previousCode)
        Dim response = Fetch(activationRequest, discovery.Password, 8)
        ' The lease response is validated and acceptance signalled before Commit. Activate's
        ' restore logic then knows the server admitted the device even if the commit is later
        ' reported stale.
        If response.Outcome = SilaGroupedOutcome.DeviceLease AndAlso Not serverAccepted Is Nothing Then
            response = VelratoGroupedPersistence.Validate(response)
            serverAccepted()
        End If
        Return Commit(work, response, publish)
    End Function

    ''' <summary>
    ''' Remembered sessions never reach the transport. Timeout, IO, socket and Win32 errors map to
    ''' TransportUnavailable, and any other exception to ServerRejected. No exception escapes.
    ''' </summary>
    Private Function Fetch(request As VelratoGroupedRequest, password As String,
                           timeout As Integer) As VelratoGroupedResponse
        If UsingRememberedIdentity Then Return SilaGroupedProtocol.Failure(
            request, SilaGroupedOutcome.TransportUnavailable, Nothing)
        Try
            Return _transport(request, password, timeout)
        Catch ex As Exception When TypeOf ex Is TimeoutException OrElse
                                 TypeOf ex Is IO.IOException OrElse
                                 TypeOf ex Is Net.Sockets.SocketException OrElse
                                 TypeOf ex Is ComponentModel.Win32Exception
            Return SilaGroupedProtocol.Failure(
                request, SilaGroupedOutcome.TransportUnavailable, Nothing)
        Catch ex As Exception
            Return SilaGroupedProtocol.Failure(
                request, SilaGroupedOutcome.ServerRejected, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Remembered sessions and snapshots without context only evaluate locally. Otherwise the
    ''' session evaluates, recaptures to pick up the coordinator's Current context, and requests a
    ''' device lease only when an agreement id is present. The lease request is sent without a
    ''' password.
    ''' </summary>
    Public Function Refresh(work As SilaLicenseWork, timeout As Integer) As VelratoGroupedStateResult
        Dim request As VelratoGroupedRequest
        SyncLock Gate
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            If _remembered OrElse work.Context Is Nothing Then Return Evaluate(work)
            Evaluate(work)
            work = CaptureWork()
            If work.Context Is Nothing OrElse work.Context.AgreementId = 0 Then Return Evaluate(work)
            request = work.Context.CreateRequest(SilaGroupedOperation.DeviceLease, Nothing, Nothing, 0)
        End SyncLock
        Return Commit(work, Fetch(request, Nothing, timeout), Nothing)
    End Function

    ''' <summary>
    ''' Both currency checks are needed. The first rejects a response whose snapshot went stale
    ''' during the network call, and the second catches an invalidation raised by the association
    ''' action or reported by the coordinator.
    ''' </summary>
    Private Function Commit(work As SilaLicenseWork, response As VelratoGroupedResponse,
                            association As Action) As VelratoGroupedStateResult
        SyncLock Gate
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            Dim result = Coordinator.Commit(work.Context, response, association)
            If work.Epoch <> _epoch OrElse result.Status = "STALE_CONTEXT" Then
                Return New VelratoGroupedStateResult(
                    "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            End If
            ' After server admission the selected legacy identity is persisted
            ' as grouped; the write is idempotent and may be repeated.
            If Not _remembered AndAlso result.Allowed AndAlso
               response.Outcome = SilaGroupedOutcome.DeviceLease AndAlso
               Not _identity Is Nothing AndAlso Not _identity.GroupedRequired Then
                Try
                    _identity = _associate(_configuration, _key,
                                           _identity.BusinessId, _identity.BusinessId,
                                           _identity.AssociationId)
                Catch ex As Exception
                    ' Never drop a committed grouped lease because the registry
                    ' write failed; the failure is logged as a pending repair.
                    VelratoActivationLog.Note("Grouped", "RepairFlag",
                                           "REGISTRY_REPAIR_PENDING",
                                           "error=" & ex.GetType().Name)
                End Try
            End If
            _publish(CaptureWork, result)
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' Legacy work is always allowed. Grouped work needs a context and a canonical kind and key.
    ''' The check is local only, and currency is tested again because publishing can re-enter the
    ''' session and change the selection.
    ''' </summary>
    Public Function EvaluateResource(work As SilaLicenseWork, kind As String, key As String) As VelratoGroupedStateResult
        SyncLock Gate
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            If work.Route = SilaLicenseRoute.Legacy Then Return New VelratoGroupedStateResult(
                "LEGACY_RESOURCE", True, Nothing, Nothing, Nothing, False)
            If work.Route <> SilaLicenseRoute.Grouped OrElse work.Context Is Nothing Then Return New VelratoGroupedStateResult(
                "GROUPED_CONTEXT_REQUIRED", False, Nothing, Nothing, Nothing, False)
            If Not VelratoGroupedRequest.IsCanonicalResource(kind, key) Then Return New VelratoGroupedStateResult(
                "RESOURCE_IDENTITY_REQUIRED", False, Nothing, Nothing, Nothing, False)
            Dim result = Coordinator.Evaluate(work.Context,
                                              work.Context.CreateRequest(SilaGroupedOperation.ResourceLease, kind, key, 0))
            PublishResourceDeviceState()
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            Return result
        End SyncLock
    End Function

    Public Function AcquireResource(work As SilaLicenseWork, kind As String,
                                    key As String, Optional timeout As Integer = 8) As VelratoGroupedStateResult
        Dim request As VelratoGroupedRequest
        SyncLock Gate
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            If work.Route = SilaLicenseRoute.Legacy Then Return New VelratoGroupedStateResult(
                "LEGACY_RESOURCE", True, Nothing, Nothing, Nothing, False)
            If work.Route <> SilaLicenseRoute.Grouped OrElse work.Context Is Nothing Then Return New VelratoGroupedStateResult(
                "GROUPED_CONTEXT_REQUIRED", False, Nothing, Nothing, Nothing, False)
            If Not VelratoGroupedRequest.IsCanonicalResource(kind, key) Then Return New VelratoGroupedStateResult(
                "RESOURCE_IDENTITY_REQUIRED", False, Nothing, Nothing, Nothing, False)
            ' A remembered session cannot reach the server, so it only gets the local resource
            ' evaluation.
            If _remembered Then Return EvaluateResource(work, kind, key)
            ' Liveness/epoch checks protect device generation, but resource
            ' cardinality intentionally survives generation and revision changes.
            Dim state = Coordinator.Evaluate(work.Context, Nothing)
            PublishResourceDeviceState()
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            ' A denied device-level state stops the call before any resource lease request is
            ' sent.
            If Not state.Allowed Then Return state
            request = work.Context.CreateRequest(SilaGroupedOperation.ResourceLease, kind, key, 0)
        End SyncLock
        ' Fetched without Gate. The work is checked again after reacquiring the lock, because the
        ' selection or context may have changed meanwhile.
        Dim response = Fetch(request, Nothing, timeout)
        SyncLock Gate
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            Dim result = Coordinator.Commit(work.Context, response, Nothing)
            PublishResourceDeviceState()
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' Evaluates the coordinator's Current context rather than a caller's snapshot, retrying once
    ''' on a revision change. Does nothing when no context exists. Callers hold Gate.
    ''' </summary>
    Private Sub PublishResourceDeviceState()
        Dim context = Coordinator.Current
        If context Is Nothing Then Return
        Dim state = Coordinator.Evaluate(context, Nothing)
        If state.Status = "DEVICE_REVISION_CHANGED" Then state = Coordinator.Evaluate(Coordinator.Current, Nothing)
        _publish(CaptureWork(), state)
    End Sub

    ''' <summary>
    ''' Snapshots without context fall back to Evaluate, which reports the blocked status. Otherwise
    ''' the coordinator checkpoint result is published.
    ''' </summary>
    Public Function Checkpoint(work As SilaLicenseWork) As VelratoGroupedStateResult
        SyncLock Gate
            If Not IsCurrent(work) Then Return New VelratoGroupedStateResult(
                "STALE_CONTEXT", False, Nothing, Nothing, Nothing, False)
            If work.Context Is Nothing Then Return Evaluate(work)
            Dim result = Coordinator.Checkpoint(work.Context)
            _publish(CaptureWork, result)
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' RESET_PENDING is published in a Finally block, so it goes out even if BeginReset throws. The
    ''' ticket request is sent without Gate and committed against a snapshot taken after BeginReset.
    ''' True is returned whatever Commit reports, including a stale result.
    ''' </summary>
    Public Function Reset(work As SilaLicenseWork) As Boolean
        Dim ticket As VelratoGroupedResetTicket
        Dim currentWork As SilaLicenseWork
        SyncLock Gate
            If _remembered Then Return False
            If Not IsCurrent(work) OrElse work.Context Is Nothing Then Return False
            Try
                ticket = Coordinator.BeginReset(work.Context)
            Finally
                _publish(CaptureWork(), New VelratoGroupedStateResult(
                    "RESET_PENDING", False, Nothing, Nothing, Nothing, False))
            End Try
            currentWork = CaptureWork()
        End SyncLock
        Commit(currentWork, Fetch(ticket.Request, Nothing, 8), Nothing)
        Return True
    End Function
End Class
