' Checks whether an activation may replace an earlier one, and defines the immutable request and
' response shapes for grouped licensing operations. Preflight opens one encrypted SQL connection
' and hands the raw fingerprint to SilaDeviceIdentity.ForServer. It then sends the fingerprints
' that call yields, plus the activation codes, to one stored procedure and accepts exactly one
' decision row. VelratoGroupedRequest rejects bad argument combinations in its constructor, so any
' instance that exists already passed those rules. The response and terms types copy their
' incoming lists into read-only collections.
Imports System.Globalization
Imports System.Collections.ObjectModel

Public NotInheritable Class VelratoActivationReplacementService


    ''' <summary>
    ''' Holds the caller's connection string as rebuilt by the constructor, with the three forced
    ''' settings, and is reused for every Preflight call.
    ''' </summary>
    Private ReadOnly _connection As String

    Public Sub New(connectionString As String)
        ' The builder overrides whatever the caller supplied for these three keys. A malformed
        ' connection string makes the builder throw here rather than on first use.
        Dim builder As New SqlClient.SqlConnectionStringBuilder(connectionString) With {
            .Encrypt = True,
            .TrustServerCertificate = False,
            .PersistSecurityInfo = False
        }
        _connection = builder.ConnectionString
    End Sub

    Public Function Preflight(app As String, code As String, fingerprint As String, business As Guid, previous As String) As VelratoActivationReplacementPreflight
        Using sql As New SqlClient.SqlConnection(_connection)
            Try
                sql.Open()
                ' ForServer receives the already opened connection, so Open must come first. Its
                ' Fingerprint, PreviousFingerprint and LegacyFingerprint fill the three
                ' fingerprint parameters.
                Dim wire = SilaDeviceIdentity.ForServer(sql, fingerprint, 8)
                Using cmd As New SqlClient.SqlCommand("lic.usp_PreflightActivationReplacement", sql) With {
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = 8
                }
                    cmd.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = app
                    cmd.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = code
                    cmd.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = wire.Fingerprint
                    ' Guid.Empty is sent as SQL NULL. The DirectCast to Object gives both branches
                    ' of If a common type.
                    cmd.Parameters.Add("@BusinessId", SqlDbType.UniqueIdentifier).Value = If(business = Guid.Empty, DBNull.Value, DirectCast(business, Object))
                    cmd.Parameters.Add("@PreviousActivationCode", SqlDbType.NVarChar, 75).Value = TextValue(previous)
                    cmd.Parameters.Add("@PreviousDeviceFingerprint", SqlDbType.NVarChar, 200).Value = TextValue(wire.PreviousFingerprint)
                    cmd.Parameters.Add("@LegacyDeviceFingerprint", SqlDbType.NVarChar, 200).Value = TextValue(wire.LegacyFingerprint)
                    Using row = cmd.ExecuteReader()
                        If Not row.Read() Then Throw New DataException("Replacement preflight returned no decision.")
                        ' ResultCode is trimmed and upper-cased, so " ok " still satisfies
                        ' Allowed. A NULL ResultCode becomes an empty string and is not allowed.
                        ' NULL ids become 0.
                        Dim result As New VelratoActivationReplacementPreflight With {
                            .ResultCode = Convert.ToString(row("ResultCode")).Trim().ToUpperInvariant(),
                            .NeedsReplacement = Convert.ToBoolean(row("NeedsReplacement")),
                            .IsGrouped = Convert.ToBoolean(row("IsGrouped")),
                            .AgreementId = If(IsDBNull(row("AgreementId")), 0L, Convert.ToInt64(row("AgreementId"))),
                            .DeviceSeatId = If(IsDBNull(row("DeviceSeatId")), 0L, Convert.ToInt64(row("DeviceSeatId")))
                        }
                        ' The decision must be the only row in the only result set, and Read
                        ' consumes a row as it tests. An allowed grouped decision also needs both
                        ' ids positive: ResultCode "OK", IsGrouped True, AgreementId 12 and
                        ' DeviceSeatId 0 throws here.
                        If row.Read() OrElse row.NextResult() OrElse (result.Allowed AndAlso result.IsGrouped AndAlso (result.AgreementId <= 0 OrElse result.DeviceSeatId <= 0)) Then
                            Throw New DataException("Ambiguous replacement preflight.")
                        End If
                        Return result
                    End Using
                End Using
            Catch ex As SqlClient.SqlException When ex.Number = 2812 OrElse ex.Number = 8144 OrElse ex.Number = 201
                ' This result has Allowed False, NeedsReplacement False and both ids 0.
                Return New VelratoActivationReplacementPreflight With {.ResultCode = "REPLACEMENT_CENTER_UPDATE_REQUIRED"}
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Null, empty and whitespace-only text become DBNull; any other value is passed unchanged,
    ''' without trimming.
    ''' </summary>
    Private Shared Function TextValue(value As String) As Object
        Return If(String.IsNullOrWhiteSpace(value), DirectCast(DBNull.Value, Object), DirectCast(value, Object))
    End Function

End Class

''' <summary>
''' A mutable holder filled by Preflight; its properties can be changed after it is returned.
''' </summary>
Public NotInheritable Class VelratoActivationReplacementPreflight
    Public Property ResultCode As String
    Public Property NeedsReplacement As Boolean
    Public Property IsGrouped As Boolean
    Public Property AgreementId As Long
    Public Property DeviceSeatId As Long
    Public ReadOnly Property Allowed As Boolean
        Get
            ' The comparison is case-sensitive, and only Preflight normalizes ResultCode, so
            ' instances built elsewhere must use exactly "OK".
            Return ResultCode = "OK"
        End Get
    End Property
End Class

Public NotInheritable Class VelratoGroupedRequest
    Public ReadOnly Operation As SilaGroupedOperation
    Public ReadOnly AppCode, ActivationCode, DeviceFingerprint, ResourceKind, ResourceKey As String
    Public ReadOnly BusinessId As Guid
    Public ReadOnly ExpectedAgreementId, ExpectedDeviceSeatId, ExpectedResourceSeatId, Epoch As Long
    Public Sub New(operation As SilaGroupedOperation, appCode As String, activationCode As String, deviceFingerprint As String, businessId As Guid, epoch As Long, Optional expectedAgreementId As Long = 0L, Optional expectedDeviceSeatId As Long = 0L, Optional resourceKind As String = Nothing, Optional resourceKey As String = Nothing, Optional expectedResourceSeatId As Long = 0L, Optional replacementRequestId As Guid = Nothing, Optional previousActivationCode As String = Nothing)
        ' IsDefined catches integers cast to the enum that match no named member.
        If Not [Enum].IsDefined(GetType(SilaGroupedOperation), operation) Then Throw New ArgumentException("Unknown grouped operation.")
        CheckText(appCode, 50)
        CheckText(activationCode, 75)
        If epoch <= 0 Then Throw New ArgumentException("A captured positive context epoch is required.")
        ' ResolveDevice is exempt from both the fingerprint and the business checks, so its
        ' DeviceFingerprint may be Nothing and its BusinessId Guid.Empty.
        If operation <> SilaGroupedOperation.ResolveDevice Then CheckText(deviceFingerprint, 200)
        If operation <> SilaGroupedOperation.ResolveDevice AndAlso businessId = Guid.Empty Then Throw New ArgumentException("Explicit business scope is required.")
        ' The agreement and device seat ids travel as a pair: (0,0) and (5,9) pass, while (5,0)
        ' throws.
        If expectedAgreementId < 0 OrElse expectedDeviceSeatId < 0 OrElse expectedResourceSeatId < 0 OrElse (expectedAgreementId = 0) <> (expectedDeviceSeatId = 0) Then Throw New ArgumentException("Incomplete expected identity.")
        ' Every operation except ResolveDevice and Activate must carry the pair checked above as a
        ' nonzero identity.
        If operation <> SilaGroupedOperation.ResolveDevice AndAlso operation <> SilaGroupedOperation.Activate AndAlso expectedAgreementId = 0 Then Throw New ArgumentException("A previously authenticated agreement/device identity is required.")
        ' ResourceLease needs kind exactly "WhatsApp" or "AI" (case-sensitive) and a canonical
        ' key, but ExpectedResourceSeatId may still be 0. Every other operation must leave all
        ' three resource values empty.
        If operation = SilaGroupedOperation.ResourceLease Then
            If resourceKind <> "WhatsApp" AndAlso resourceKind <> "AI" Then Throw New ArgumentException("Unsupported resource kind.")
            If Not IsCanonicalResource(resourceKind, resourceKey) Then Throw New ArgumentException("Canonical resource identity is required.")
        ElseIf Not String.IsNullOrEmpty(resourceKind) OrElse Not String.IsNullOrEmpty(resourceKey) OrElse expectedResourceSeatId <> 0 Then
            Throw New ArgumentException("Resource identity is invalid for this operation.")
        End If
        ' The optional Guid defaults to Guid.Empty, which means no replacement.
        If replacementRequestId <> Guid.Empty AndAlso operation <> SilaGroupedOperation.Activate Then Throw New ArgumentException("Replacement requires explicit activation.")
        ' Nothing is accepted here. Only the length is checked, and unlike ActivationCode the
        ' value is stored untrimmed.
        If If(previousActivationCode, "").Length > 75 Then Throw New ArgumentException("Invalid previous activation identity.")
        Me.ReplacementRequestId = replacementRequestId
        Me.PreviousActivationCode = previousActivationCode
        Me.Operation = operation
        Me.AppCode = appCode
        ' CheckText measured the raw value, so normalizing can only shorten it: " ab c-12 "
        ' becomes "ABC-12". Only space characters are removed, not tabs.
        Me.ActivationCode = activationCode.Trim().Replace(" ", "").ToUpperInvariant()
        Me.DeviceFingerprint = deviceFingerprint
        Me.BusinessId = businessId
        Me.Epoch = epoch
        Me.ExpectedAgreementId = expectedAgreementId
        Me.ExpectedDeviceSeatId = expectedDeviceSeatId
        Me.ExpectedResourceSeatId = expectedResourceSeatId
        Me.ResourceKind = resourceKind
        Me.ResourceKey = resourceKey
    End Sub
    ''' <summary>
    ''' Assigned in the constructor above, like the other read-only fields.
    ''' </summary>
    Public ReadOnly ReplacementRequestId As Guid
    Public ReadOnly PreviousActivationCode As String

    ''' <summary>
    ''' Length counts any surrounding whitespace, because the value is not trimmed first.
    ''' </summary>
    Private Shared Sub CheckText(value As String, limit As Integer)
        If String.IsNullOrWhiteSpace(value) OrElse value.Length > limit Then Throw New ArgumentException("Required protocol identity is empty or too long.")
    End Sub

    ''' <summary>
    ''' Accepts only keys with a single spelling: ASCII digits, no leading zero, at most 200
    ''' characters, and parseable as a positive Long.
    ''' </summary>
    Friend Shared Function IsCanonicalResource(kind As String, key As String) As Boolean
        ' The leading-zero rule rejects both "0" and "0123", so the same number cannot appear
        ' under two keys.
        If String.IsNullOrEmpty(key) OrElse key(0) = "0"c OrElse key.Length > 200 Then Return False
        For Each character In key
            If character < "0"c OrElse character > "9"c Then Return False
        Next
        Dim value As Long
        ' NumberStyles.None forbids signs and whitespace. Digit strings above Long.MaxValue fail
        ' TryParse, so in practice a key has at most 19 digits.
        If Not Long.TryParse(key, NumberStyles.None, CultureInfo.InvariantCulture, value) OrElse value <= 0 Then Return False
        ' For WhatsApp, "12345678" (8 digits) passes and "1234567" fails. For AI, any key that
        ' survived the checks above passes.
        Return kind = "AI" OrElse (kind = "WhatsApp" AndAlso key.Length >= 8 AndAlso key.Length <= 15)
    End Function
End Class

Public NotInheritable Class VelratoGroupedBusiness
    Public ReadOnly BusinessId As Guid
    Public ReadOnly BusinessName, ActivityCode As String
    Public ReadOnly ProfileVersion As Integer
    ''' <summary>
    ''' The Friend constructor means only code in this assembly can create businesses.
    ''' </summary>
    Friend Sub New(id As Guid, name As String, activity As String, version As Integer)
        BusinessId = id : BusinessName = name : ActivityCode = activity : ProfileVersion = version
    End Sub
End Class

Public NotInheritable Class VelratoGroupedFeature
    Public ReadOnly FeatureCode, LegacyPermissionTitle As String
    Friend Sub New(code As String, title As String)
        FeatureCode = code : LegacyPermissionTitle = title
    End Sub
End Class

Public NotInheritable Class VelratoGroupedDeviceTerms
    ''' <summary>
    ''' In this declaration each As clause types every name listed since the previous one, so
    ''' StartsAtUtc is a Date and OfflineBlockDays is an Integer.
    ''' </summary>
    Public ReadOnly LicenseId As Long, StartsAtUtc, ValidUntilUtc As Date, AgreementVersion, ProfileVersion, OfflineWarningDays, OfflineBlockDays, ExpiryWarningDays, MaxDevices As Integer, ActivityCode, EntitlementsPipe, EffectiveDisplayName As String, Features As ReadOnlyCollection(Of VelratoGroupedFeature)
    Public ReadOnly BillingStartsAtUtc As Date?, AllowEarlyActivation As Boolean
    Friend Sub New(license As Long, starts As Date, expires As Date, agreementVersion As Integer, profileVersion As Integer, activity As String, warning As Integer, block As Integer, expiryWarning As Integer, maxDevices As Integer, pipe As String, display As String, features As List(Of VelratoGroupedFeature), Optional billingStartsAtUtc As Date? = Nothing, Optional allowEarlyActivation As Boolean = False)
        LicenseId = license : StartsAtUtc = starts : ValidUntilUtc = expires : Me.AgreementVersion = agreementVersion : Me.ProfileVersion = profileVersion : ActivityCode = activity
        OfflineWarningDays = warning : OfflineBlockDays = block : ExpiryWarningDays = expiryWarning : Me.MaxDevices = maxDevices : EntitlementsPipe = pipe : EffectiveDisplayName = display
        Me.BillingStartsAtUtc = billingStartsAtUtc
        Me.AllowEarlyActivation = allowEarlyActivation
        ' The list is copied, so the caller's later changes do not show through Features. A
        ' Nothing list makes the List constructor throw.
        Me.Features = New List(Of VelratoGroupedFeature)(features).AsReadOnly()
    End Sub
End Class

Public NotInheritable Class VelratoGroupedResponse
    Public ReadOnly Request As VelratoGroupedRequest
    Public ReadOnly Outcome As SilaGroupedOutcome, ResultCode As String, Scope As SilaGroupedDenialScope
    ''' <summary>
    ''' Only the three timestamps are nullable; the ids default to 0 when absent.
    ''' </summary>
    Public ReadOnly AgreementId, DeviceSeatId, ResourceSeatId As Long, ServerUtc, DecisionUtc, LeaseUntilUtc As Date?
    Public ReadOnly DeviceTerms As VelratoGroupedDeviceTerms, Businesses As ReadOnlyCollection(Of VelratoGroupedBusiness)
    Friend Sub New(request As VelratoGroupedRequest, outcome As SilaGroupedOutcome, resultCode As String, Optional scope As SilaGroupedDenialScope = SilaGroupedDenialScope.None, Optional agreementId As Long = 0, Optional deviceSeatId As Long = 0, Optional resourceSeatId As Long = 0, Optional serverUtc As Date? = Nothing, Optional decisionUtc As Date? = Nothing, Optional leaseUntilUtc As Date? = Nothing, Optional terms As VelratoGroupedDeviceTerms = Nothing, Optional businesses As List(Of VelratoGroupedBusiness) = Nothing)
        Me.Request = request : Me.Outcome = outcome : Me.ResultCode = resultCode : Me.Scope = scope
        Me.AgreementId = agreementId : Me.DeviceSeatId = deviceSeatId : Me.ResourceSeatId = resourceSeatId
        Me.ServerUtc = serverUtc : Me.DecisionUtc = decisionUtc : Me.LeaseUntilUtc = leaseUntilUtc
        Me.DeviceTerms = terms
        ' Businesses is never Nothing: a missing list becomes an empty read-only copy.
        ' DeviceTerms, however, may stay Nothing.
        Me.Businesses = New List(Of VelratoGroupedBusiness)(If(businesses, New List(Of VelratoGroupedBusiness))).AsReadOnly()
    End Sub
End Class
