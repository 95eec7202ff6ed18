' Decides after a server round trip whether a fresh or cached device or resource lease may be used
' at a caller-supplied UTC time. The CanUseAfter entry points compare the latest attempt with the
' cache: a fresh lease that regresses against the cache is refused, a TransportUnavailable attempt
' falls back to the cache, and any other outcome is refused. Usability then checks request
' context, expected agreement and seat ids, time windows, and a collection of denials that can
' override a lease unless the lease is newer. The Same helpers define the identity comparisons
' used throughout, all with ordinal string matching.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports TelvaBex.SilaGroupedProtocol

''' <summary>
''' Deterministic post-server policy for grouped licensing. It deliberately
''' does not check time by itself; callers pass the trusted time.
''' </summary>
Public NotInheritable Class VelratoGroupedPolicy
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A null current makes SameContext fail before current is dereferenced. The epoch must also
    ''' match, so a response to an older epoch is never current.
    ''' </summary>
    Public Shared Function IsCurrentResponse(response As VelratoGroupedResponse,
                                             current As VelratoGroupedRequest) As Boolean
        If response Is Nothing OrElse Not SameContext(response.Request, current, True) OrElse
           response.Request.Operation <> current.Operation OrElse
           response.Request.ResourceKind <> current.ResourceKind OrElse
           response.Request.ResourceKey <> current.ResourceKey Then Return False
        ' Ids are compared only when both sides are nonzero; for example, expected 7 passes with
        ' response 0 but fails with 8.
        If current.ExpectedAgreementId <> 0 AndAlso response.AgreementId <> 0 AndAlso
           response.AgreementId <> current.ExpectedAgreementId Then Return False
        If current.ExpectedDeviceSeatId <> 0 AndAlso response.DeviceSeatId <> 0 AndAlso
           response.DeviceSeatId <> current.ExpectedDeviceSeatId Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Applies only to DeviceLease and Activate requests, and only a DeviceLease or
    ''' TransportUnavailable attempt can succeed.
    ''' </summary>
    Public Shared Function CanUseAfterDeviceAttempt(cache As VelratoGroupedResponse,
                                                    attempt As VelratoGroupedResponse,
                                                    current As VelratoGroupedRequest,
                                                    trustedNowUtc As DateTime,
                                                    authority As IEnumerable(Of VelratoGroupedResponse)) As Boolean
        If Not IsCurrentResponse(attempt, current) OrElse
           (current.Operation <> SilaGroupedOperation.DeviceLease AndAlso
            current.Operation <> SilaGroupedOperation.Activate) Then Return False
        Select Case attempt.Outcome
            Case SilaGroupedOutcome.DeviceLease
                ' A fresh lease with the same identity as a cached one is refused if it regresses:
                ' older ServerUtc, lower AgreementVersion, or the same version with a different
                ' ActivityCode or ProfileVersion. For example, cache version 3 and attempt version
                ' 3 with a new ProfileVersion is refused.
                If cache IsNot Nothing AndAlso
                   cache.Outcome = SilaGroupedOutcome.DeviceLease AndAlso
                   SameLeaseIdentity(cache, attempt) AndAlso
                   (attempt.ServerUtc.Value < cache.ServerUtc.Value OrElse
                    attempt.DeviceTerms.AgreementVersion < cache.DeviceTerms.AgreementVersion OrElse
                    (attempt.DeviceTerms.AgreementVersion = cache.DeviceTerms.AgreementVersion AndAlso
                     (attempt.DeviceTerms.ActivityCode <> cache.DeviceTerms.ActivityCode OrElse
                      attempt.DeviceTerms.ProfileVersion <> cache.DeviceTerms.ProfileVersion))) Then Return False
                Return IsDeviceLeaseUsable(attempt, current, trustedNowUtc, authority)
            Case SilaGroupedOutcome.TransportUnavailable
                ' On a transport failure the cache is re-evaluated against current and the given
                ' time; a Nothing cache is refused.
                Return IsDeviceLeaseUsable(cache, current, trustedNowUtc, authority)
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsDeviceLeaseUsable(lease As VelratoGroupedResponse,
                                               current As VelratoGroupedRequest,
                                               trustedNowUtc As DateTime,
                                               authority As IEnumerable(Of VelratoGroupedResponse)) As Boolean
        ' A Nothing authority is refused, while an empty one passes once the candidate checks
        ' hold.
        If Not IsDeviceCandidateUsable(lease, current, trustedNowUtc) OrElse authority Is Nothing Then Return False
        For Each denial As VelratoGroupedResponse In authority
            ' Every entry must be a Denied response; a single Nothing or non-denial entry makes
            ' the lease unusable.
            If denial Is Nothing OrElse denial.Outcome <> SilaGroupedOutcome.Denied Then Return False
            If AppliesToDevice(denial, lease) AndAlso Not CanDeviceLeaseRecover(lease, denial) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Requires a usable device lease first, so every device rule and denial also governs resource
    ''' leases.
    ''' </summary>
    Public Shared Function IsResourceLeaseUsable(resource As VelratoGroupedResponse,
                                                 device As VelratoGroupedResponse,
                                                 current As VelratoGroupedRequest,
                                                 trustedNowUtc As DateTime,
                                                 authority As IEnumerable(Of VelratoGroupedResponse)) As Boolean
        If resource Is Nothing OrElse resource.Outcome <> SilaGroupedOutcome.ResourceLease OrElse
           current Is Nothing OrElse current.Operation <> SilaGroupedOperation.ResourceLease OrElse
           Not SameContext(resource.Request, current, False) OrElse
           resource.Request.ResourceKind <> current.ResourceKind OrElse
           resource.Request.ResourceKey <> current.ResourceKey OrElse
           Not IsDeviceLeaseUsable(device, current, trustedNowUtc, authority) Then Return False
        ' All must hold: same lease identity as the device lease, ServerUtc at or before now, now
        ' before LeaseUntilUtc, and a matching resource seat whenever a positive one is expected.
        If SameLeaseIdentity(resource, device) AndAlso resource.ServerUtc.Value <= trustedNowUtc AndAlso
           trustedNowUtc < resource.LeaseUntilUtc.Value AndAlso
           (current.ExpectedResourceSeatId <= 0 OrElse resource.ResourceSeatId = current.ExpectedResourceSeatId) Then
        Else
            Return False
        End If
        ' Authority is known to be non-null here, and IsDeviceLeaseUsable has already proved every
        ' entry is a Denied response. A matching resource-scoped denial issued at or after the
        ' resource lease's ServerUtc blocks it, with no recovery path.
        For Each denial As VelratoGroupedResponse In authority
            If denial.Scope = SilaGroupedDenialScope.Resource AndAlso
               SameBusiness(denial, resource) AndAlso
               denial.Request.ResourceKind = current.ResourceKind AndAlso
               denial.Request.ResourceKey = current.ResourceKey AndAlso
               resource.ServerUtc.Value <= denial.ServerUtc.Value Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Same shape as the device path, but the only regression checked against the cache is an older
    ''' ServerUtc.
    ''' </summary>
    Public Shared Function CanUseAfterResourceAttempt(cache As VelratoGroupedResponse,
                                                      attempt As VelratoGroupedResponse,
                                                      device As VelratoGroupedResponse,
                                                      current As VelratoGroupedRequest,
                                                      trustedNowUtc As DateTime,
                                                      authority As IEnumerable(Of VelratoGroupedResponse)) As Boolean
        If Not IsCurrentResponse(attempt, current) OrElse
           current.Operation <> SilaGroupedOperation.ResourceLease Then Return False
        Select Case attempt.Outcome
            Case SilaGroupedOutcome.ResourceLease
                If cache IsNot Nothing AndAlso
                   cache.Outcome = SilaGroupedOutcome.ResourceLease AndAlso
                   SameLeaseIdentity(cache, attempt) AndAlso
                   cache.Request.ResourceKind = attempt.Request.ResourceKind AndAlso
                   cache.Request.ResourceKey = attempt.Request.ResourceKey AndAlso
                   attempt.ServerUtc.Value < cache.ServerUtc.Value Then Return False
                Return IsResourceLeaseUsable(attempt, device, current, trustedNowUtc, authority)
            Case SilaGroupedOutcome.TransportUnavailable
                Return IsResourceLeaseUsable(cache, device, current, trustedNowUtc, authority)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Recovery needs the same agreement and fingerprint and a lease strictly newer than the
    ''' denial. For example, a denial at T and a lease at T plus five minutes recovers, while both
    ''' at T does not. Agreement and Device scopes then recover, Business only for the same
    ''' business, and any other scope never recovers.
    ''' </summary>
    Public Shared Function CanDeviceLeaseRecover(lease As VelratoGroupedResponse,
                                                 denial As VelratoGroupedResponse) As Boolean
        If lease Is Nothing OrElse denial Is Nothing OrElse
           lease.Outcome <> SilaGroupedOutcome.DeviceLease OrElse
           denial.Outcome <> SilaGroupedOutcome.Denied OrElse
           Not SameAgreement(lease, denial) OrElse
           Not String.Equals(lease.Request.DeviceFingerprint, denial.Request.DeviceFingerprint, StringComparison.Ordinal) OrElse
           lease.ServerUtc.Value <= denial.ServerUtc.Value Then Return False
        Select Case denial.Scope
            Case SilaGroupedDenialScope.Agreement, SilaGroupedDenialScope.Device
                Return True
            Case SilaGroupedDenialScope.Business
                Return lease.Request.BusinessId = denial.Request.BusinessId
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' A Local or Unspecified nowUtc is refused even if its value is right. The epoch is not
    ''' compared, and unlike IsCurrentResponse, a zero lease id fails against a positive expected
    ''' id.
    ''' </summary>
    Private Shared Function IsDeviceCandidateUsable(lease As VelratoGroupedResponse,
                                                    current As VelratoGroupedRequest,
                                                    nowUtc As DateTime) As Boolean
        If lease Is Nothing OrElse current Is Nothing OrElse
           lease.Outcome <> SilaGroupedOutcome.DeviceLease OrElse
           lease.DeviceTerms Is Nothing OrElse
           Not SameContext(lease.Request, current, False) OrElse
           (current.ExpectedAgreementId > 0 AndAlso lease.AgreementId <> current.ExpectedAgreementId) OrElse
           (current.ExpectedDeviceSeatId > 0 AndAlso lease.DeviceSeatId <> current.ExpectedDeviceSeatId) OrElse
           nowUtc.Kind <> DateTimeKind.Utc Then Return False
        Dim terms = lease.DeviceTerms
        ' Refused while the clock is behind the lease's server time or before the terms start.
        If nowUtc < lease.ServerUtc.Value OrElse nowUtc < terms.StartsAtUtc Then Return False
        ' Expiration is the earliest of LeaseUntilUtc, ValidUntilUtc and ServerUtc plus
        ' OfflineBlockDays. With ServerUtc T, lease until T+30d, valid until T+20d and 7 offline
        ' days, it is T+7d, and the check is exclusive.
        Dim expiration = lease.LeaseUntilUtc.Value
        If terms.ValidUntilUtc < expiration Then expiration = terms.ValidUntilUtc
        Dim offlineUntil = lease.ServerUtc.Value.AddDays(terms.OfflineBlockDays)
        If offlineUntil < expiration Then expiration = offlineUntil
        Return nowUtc < expiration
    End Function

    ''' <summary>
    ''' Any other scope, such as Resource, never blocks a device lease.
    ''' </summary>
    Private Shared Function AppliesToDevice(denial As VelratoGroupedResponse,
                                            lease As VelratoGroupedResponse) As Boolean
        If Not SameAgreement(denial, lease) Then Return False
        Select Case denial.Scope
            Case SilaGroupedDenialScope.Agreement
                Return True
            Case SilaGroupedDenialScope.Device
                Return denial.DeviceSeatId = lease.DeviceSeatId
            Case SilaGroupedDenialScope.Business
                Return denial.Request.BusinessId = lease.Request.BusinessId
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' AgreementId must be positive, so two responses with id 0 never match.
    ''' </summary>
    Private Shared Function SameAgreement(left As VelratoGroupedResponse,
                                          right As VelratoGroupedResponse) As Boolean
        Return left.AgreementId > 0 AndAlso left.AgreementId = right.AgreementId AndAlso
               String.Equals(left.Request.AppCode, right.Request.AppCode, StringComparison.Ordinal)
    End Function

    Private Shared Function SameBusiness(left As VelratoGroupedResponse,
                                         right As VelratoGroupedResponse) As Boolean
        Return SameAgreement(left, right) AndAlso left.Request.BusinessId = right.Request.BusinessId
    End Function

    ''' <summary>
    ''' Lease identity adds seat, activation code and fingerprint to business, so a lease for
    ''' another code or device on the same seat is unrelated.
    ''' </summary>
    Private Shared Function SameLeaseIdentity(left As VelratoGroupedResponse,
                                              right As VelratoGroupedResponse) As Boolean
        Return SameBusiness(left, right) AndAlso left.DeviceSeatId = right.DeviceSeatId AndAlso
               String.Equals(left.Request.ActivationCode, right.Request.ActivationCode, StringComparison.Ordinal) AndAlso
               String.Equals(left.Request.DeviceFingerprint, right.Request.DeviceFingerprint, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Requires both requests to be non-null. Epoch is compared only when asked: IsCurrentResponse
    ''' includes it, but the usability checks omit it, so a cached lease stays usable across an
    ''' epoch change.
    ''' </summary>
    Private Shared Function SameContext(left As VelratoGroupedRequest,
                                        right As VelratoGroupedRequest,
                                        includeEpoch As Boolean) As Boolean
        Return left IsNot Nothing AndAlso right IsNot Nothing AndAlso
               String.Equals(left.AppCode, right.AppCode, StringComparison.Ordinal) AndAlso
               String.Equals(left.ActivationCode, right.ActivationCode, StringComparison.Ordinal) AndAlso
               String.Equals(left.DeviceFingerprint, right.DeviceFingerprint, StringComparison.Ordinal) AndAlso
               left.BusinessId = right.BusinessId AndAlso
               (Not includeEpoch OrElse left.Epoch = right.Epoch)
    End Function
End Class
