' Turns a server result DataSet into a VelratoGroupedResponse for a grouped request, checking
' every field strictly and raising DataException through Need on the first violation. Parse
' rejects unauthenticated transports before reading anything, and turns any DataException into an
' InvalidResponse failure. ParseCore checks the single header row, then branches: discovery goes
' to ParseDiscovery, any non-OK code goes to ParseDenial, and OK becomes either a resource lease
' or a device lease built with terms and features from the second table. The typed accessors
' require each column to exist and to hold exactly the expected runtime type. ServerReason and
' Failure let callers map server messages to result codes and build failure responses.
Imports System.Text
Public NotInheritable Class SilaGroupedProtocol
    ''' <summary>
    ''' Besides naming outcomes, these codes are the specific result codes that Failure accepts on a
    ''' ServerRejected outcome.
    ''' </summary>
    Public Const ServerBindingMissing As String = "SERVER_BINDING_MISSING"
    Public Const CodeBoundElsewhere As String = "CODE_BOUND_ELSEWHERE"
    Public Const CodeNotFound As String = "CODE_NOT_FOUND"
    Public Const DeviceHasOtherCode As String = "DEVICE_HAS_OTHER_CODE"

    Private Sub New()
    End Sub

    Public Shared Function Parse(data As DataSet, request As VelratoGroupedRequest, authenticatedTransport As Boolean) As VelratoGroupedResponse
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        ' An unauthenticated transport gets InvalidResponse without the data being looked at.
        If Not authenticatedTransport Then Return Failure(request, SilaGroupedOutcome.InvalidResponse)
        Try
            Return ParseCore(data, request)
        Catch ex As DataException
            Return Failure(request, SilaGroupedOutcome.InvalidResponse)
        End Try
    End Function

    ''' <summary>
    ''' Reads a message of the form "SILA:CODE|...", where Substring(5) skips the five-character
    ''' prefix. A message without the prefix, or with an unknown code, gives Nothing. Split always
    ''' yields at least one segment, so segments(0) exists even for "SILA:".
    ''' </summary>
    Friend Shared Function ServerReason(message As String) As String
        If message Is Nothing OrElse Not message.StartsWith("SILA:", StringComparison.Ordinal) Then Return Nothing
        Dim segments = message.Substring(5).Split("|"c)
        Select Case segments(0)
            Case CodeNotFound : Return CodeNotFound
            Case CodeBoundElsewhere
                ' Missing segments become empty strings, so the result always has two pipes:
                ' "SILA:CODE_BOUND_ELSEWHERE|Shop A" gives "CODE_BOUND_ELSEWHERE|Shop A|".
                Dim business = If(segments.Length > 1, CleanReasonText(segments(1), 100), String.Empty)
                Dim activity = If(segments.Length > 2, CleanReasonText(segments(2), 10), String.Empty)
                Return $"{CodeBoundElsewhere}|{business}|{activity}"
            Case Else
                ' A known replacement refusal is returned unchanged; any other code gives Nothing.
                Return If(IsReplacementRefusal(segments(0)), segments(0), Nothing)
        End Select
    End Function

    Private Shared Function IsReplacementRefusal(code As String) As Boolean
        Select Case code
            Case "DEVICE_IDENTITY_REQUIRED", "NOT_STARTED", "EXPIRED", "SUSPENDED",
                 "CODE_BOUND_TO_OTHER_DEVICE", "DEVICE_BLOCKED", "INVALID_KEY",
                 "REPLACEMENT_CENTER_UPDATE_REQUIRED", "BUSINESS_NOT_COVERED"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Drops control characters and pipes so the text cannot add segments to the pipe-joined
    ''' reason. It stops once limit characters are kept and then trims, so the result can be shorter
    ''' than limit. A null input gives an empty string.
    ''' </summary>
    Private Shared Function CleanReasonText(rawText As String, limit As Integer) As String
        Dim reason As New StringBuilder()
        For Each ch In If(rawText, String.Empty)
            If Not Char.IsControl(ch) AndAlso ch <> "|"c Then reason.Append(ch)
            If reason.Length >= limit Then Exit For
        Next
        Return reason.ToString().Trim()
    End Function

    Private Shared Function IsSpecificRejection(resultCode As String) As Boolean
        ' CODE_BOUND_ELSEWHERE counts only in its composed "code|business|activity" form as built
        ' by ServerReason. Callers must pass a non-null code, which Failure ensures.
        Return resultCode = ServerBindingMissing OrElse resultCode = CodeNotFound OrElse
               resultCode = DeviceHasOtherCode OrElse resultCode.StartsWith("CODE_BOUND_ELSEWHERE|", StringComparison.Ordinal)
    End Function

    Friend Shared Function Failure(request As VelratoGroupedRequest, outcome As SilaGroupedOutcome, Optional resultCode As String = Nothing) As VelratoGroupedResponse
        ' Only the three failure outcomes are allowed here; any other outcome throws.
        If outcome <> SilaGroupedOutcome.TransportUnavailable AndAlso outcome <> SilaGroupedOutcome.ServerRejected AndAlso outcome <> SilaGroupedOutcome.InvalidResponse Then Throw New ArgumentException("Not a failure outcome.")
        ' A result code may only ride on ServerRejected, and only if it is a specific rejection.
        ' The exception is a replacement refusal on an Activate request whose ReplacementRequestId
        ' is not empty.
        If resultCode IsNot Nothing AndAlso
           (outcome <> SilaGroupedOutcome.ServerRejected OrElse
            (Not IsSpecificRejection(resultCode) AndAlso
             Not (request.Operation = SilaGroupedOperation.Activate AndAlso request.ReplacementRequestId <> Guid.Empty AndAlso
                  IsReplacementRefusal(resultCode)))) Then Throw New ArgumentException("Only a server rejection may carry a specific result code.")
        ' Without a code, the outcome name such as "InvalidResponse" becomes the result code; all
        ' identifiers are zero and all times and payloads are Nothing.
        Return New VelratoGroupedResponse(request, outcome, If(resultCode, outcome.ToString()), SilaGroupedDenialScope.None, 0L, 0L, 0L, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Function

    Private Shared Function ParseCore(data As DataSet, request As VelratoGroupedRequest) As VelratoGroupedResponse
        ' AndAlso stops at a null DataSet before Tables is touched.
        Need(data IsNot Nothing AndAlso data.Tables.Count > 0, "Missing result.")
        Need(data.Tables(0).Rows.Count = 1, "Ambiguous header.")
        Dim row = data.Tables(0).Rows(0)
        Dim code = Text(row, "ResultCode")
        ' Discovery branches off before the agreement, seat and business checks, which its header
        ' does not carry.
        If request.Operation = SilaGroupedOperation.Discovery Then Return ParseDiscovery(data, request, code)
        ' A discovery answer to any other operation is rejected rather than treated as a fallback.
        Need(code <> "GROUPED" AndAlso code <> "UNGROUPED", "Discovery cannot authorize runtime fallback.")
        Dim agreement = PositiveLong(row, "AgreementId")
        Dim seat = PositiveLong(row, "SeatId")
        ' An expected identifier of zero means the request has no expectation to compare.
        Need(request.ExpectedAgreementId = 0 OrElse request.ExpectedAgreementId = agreement, "Agreement mismatch.")
        ' Only an OK resource lease checks the resource seat; a denied resource request is checked
        ' against the expected device seat.
        Dim resource = request.Operation = SilaGroupedOperation.ResourceLease AndAlso code = "OK"
        If resource Then
            Need(request.ExpectedResourceSeatId = 0 OrElse seat = request.ExpectedResourceSeatId, "Resource seat mismatch.")
        Else
            Need(request.ExpectedDeviceSeatId = 0 OrElse request.ExpectedDeviceSeatId = seat, "Device seat mismatch.")
        End If
        ' StopDevice is the only operation that skips the business identity check.
        If request.Operation <> SilaGroupedOperation.StopDevice Then Need(GuidValue(row, "BusinessId") = request.BusinessId, "Business mismatch.")
        Dim serverUtc = Utc(row, "ServerUtc")
        If request.Operation = SilaGroupedOperation.ResourceLease Then
            Need(Text(row, "ResourceKind") = request.ResourceKind AndAlso Text(row, "ResourceKey") = request.ResourceKey, "Resource mismatch.")
        ElseIf request.Operation <> SilaGroupedOperation.StopDevice AndAlso code <> "OK" Then
            ' Non-OK answers to device operations must carry both resource columns, set to null.
            Need(IsNull(row, "ResourceKind") AndAlso IsNull(row, "ResourceKey"), "Unexpected resource denial.")
        End If
        ' Denials are handled before any lease field is read, so they need no LeaseUntilUtc value.
        If code <> "OK" Then Return ParseDenial(data, request, row, code, agreement, seat, serverUtc)
        Need(request.Operation <> SilaGroupedOperation.StopDevice, "Stop operation returned active.")
        Dim leaseUntil = Utc(row, "LeaseUntilUtc")
        ' The lease must end strictly after server time; a zero-length lease fails.
        Need(leaseUntil > serverUtc, "No positive lease.")
        If resource Then
            ' A resource lease comes with the header table alone and lasts at most 90 days. The
            ' response takes its device seat from the request and its resource seat from the row.
            Need(data.Tables.Count = 1 AndAlso leaseUntil <= serverUtc.AddDays(90), "Malformed resource lease.")
            Return New VelratoGroupedResponse(request, SilaGroupedOutcome.ResourceLease, code, SilaGroupedDenialScope.None, agreement, request.ExpectedDeviceSeatId, seat, serverUtc, Nothing, leaseUntil, Nothing, Nothing)
        End If
        Need(data.Tables.Count = 2, "Missing scoped feature result.")
        Need(Text(row, "LicenseKind") = "Subscription" AndAlso Text(row, "LicenseStatus") = "Active" AndAlso Text(row, "DecisionClass") = "ACTIVE", "Invalid active status.")
        Need(PositiveInt(row, "ProtocolVersion") = 1, "Unsupported protocol.")
        ' AgreementVersion must equal EntitlementsVersion; the shared value is passed on as the
        ' entitlements version.
        Dim entitlements = PositiveInt(row, "AgreementVersion")
        Need(entitlements = PositiveInt(row, "EntitlementsVersion"), "Conflicting agreement versions.")
        Dim profile = PositiveInt(row, "ProfileVersion")
        Dim activity = Text(row, "ActivityCode")
        Dim start = Utc(row, "StartsAtUtc")
        Dim valid = Utc(row, "ValidUntilUtc")
        Dim block = PositiveInt(row, "OfflineBlockDays")
        Dim warning = NonnegativeInt(row, "OfflineWarningDays")
        ' With OfflineBlockDays 30, the lease may end no later than serverUtc plus 30 days and no
        ' later than ValidUntilUtc. The warning days may not exceed 30, and the term must already
        ' have started.
        Need(block <= 90 AndAlso warning <= block AndAlso start <= serverUtc AndAlso valid > serverUtc AndAlso
             leaseUntil <= valid AndAlso leaseUntil <= serverUtc.AddDays(block), "Invalid device lease bounds.")
        Dim features As New List(Of VelratoGroupedFeature)
        ' Comparison ignores case, so "Print" after "PRINT" counts as a duplicate.
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' The columns are required even when the feature table has no rows.
        Need(data.Tables(1).Columns.Contains("FeatureCode") AndAlso data.Tables(1).Columns.Contains("LegacyPermissionTitle"), "Missing feature columns.")
        For Each featureRow As DataRow In data.Tables(1).Rows
            Dim featureCode = Text(featureRow, "FeatureCode")
            Need(seen.Add(featureCode), "Duplicate feature.")
            features.Add(New VelratoGroupedFeature(featureCode, NullableText(featureRow, "LegacyPermissionTitle")))
        Next
        ' BillingStartsAtUtc and AllowEarlyActivation are optional columns: when absent or null
        ' they give Nothing and False. EntitlementsPipe must be present but may be empty.
        Dim terms As New VelratoGroupedDeviceTerms(PositiveLong(row, "LicenseId"), start, valid, entitlements, profile, activity,
                                                warning, block, NonnegativeInt(row, "ExpiryWarningDays"), PositiveInt(row, "MaxDevices"),
                                                Text(row, "EntitlementsPipe", True), NullableText(row, "EffectiveDisplayName"), features,
                                                If(row.Table.Columns.Contains("BillingStartsAtUtc") AndAlso Not row.IsNull("BillingStartsAtUtc"), Utc(row, "BillingStartsAtUtc"), New Nullable(Of DateTime)()),
                                                row.Table.Columns.Contains("AllowEarlyActivation") AndAlso Not row.IsNull("AllowEarlyActivation") AndAlso Convert.ToBoolean(row("AllowEarlyActivation")))
        Return New VelratoGroupedResponse(request, SilaGroupedOutcome.DeviceLease, code, SilaGroupedDenialScope.None, agreement, seat, 0L, serverUtc, Nothing, leaseUntil, terms, Nothing)
    End Function

    Private Shared Function ParseDiscovery(data As DataSet, request As VelratoGroupedRequest, code As String) As VelratoGroupedResponse
        If code = "UNGROUPED" Then
            ' UNGROUPED is accepted only when the request expects no agreement, so a known grouped
            ' identity cannot be downgraded.
            Need(data.Tables.Count = 1 AndAlso request.ExpectedAgreementId = 0, "Known grouped identity cannot downgrade.")
            Return New VelratoGroupedResponse(request, SilaGroupedOutcome.Ungrouped, code, SilaGroupedDenialScope.None, 0L, 0L, 0L, Nothing, Nothing, Nothing, Nothing, Nothing)
        End If
        ' Any other code, or a table count other than two, is malformed.
        Need(code = "GROUPED" AndAlso data.Tables.Count = 2, "Malformed discovery.")
        Dim businesses As New List(Of VelratoGroupedBusiness)
        Dim ids As New HashSet(Of Guid)
        For Each row As DataRow In data.Tables(1).Rows
            Dim id = GuidValue(row, "BusinessId")
            ' Business identities must be unique and, as checked below, at least one must be
            ' listed.
            Need(ids.Add(id), "Duplicate business.")
            businesses.Add(New VelratoGroupedBusiness(id, Text(row, "BusinessName"), Text(row, "ActivityCode"), PositiveInt(row, "ProfileVersion")))
        Next
        Need(businesses.Count > 0, "Grouped discovery has no permitted business.")
        Return New VelratoGroupedResponse(request, SilaGroupedOutcome.Grouped, code, SilaGroupedDenialScope.None, 0L, 0L, 0L, Nothing, Nothing, Nothing, Nothing, businesses)
    End Function

    Private Shared Function ParseDenial(data As DataSet, request As VelratoGroupedRequest, row As DataRow, code As String, agreement As Long, deviceSeat As Long, server As DateTime) As VelratoGroupedResponse
        ' The code fixes the expected scope, decision class and stop scope. The row's
        ' DecisionClass and StopScope columns must then match, so a mislabelled denial fails.
        Dim decision = Utc(row, "DecisionUtc")
        Need(decision <= server, "Authority decision is later than server time.")
        Dim scope As SilaGroupedDenialScope
        Dim decisionClass As String
        Dim stopScope As String
        Select Case code
            Case "SUSPENDED", "REVOKED", "EXPIRED", "NOT_STARTED" : scope = SilaGroupedDenialScope.Agreement : decisionClass = "AUTHORITATIVE_STOP" : stopScope = "LICENSE"
            Case "DEVICE_BLOCKED", "DEVICE_DEACTIVATED" : scope = SilaGroupedDenialScope.Device : decisionClass = "AUTHORITATIVE_STOP" : stopScope = "DEVICE"
            ' DEVICE_NOT_ACTIVATED and FEATURE_NOT_ALLOWED are allowed only for resource leases,
            ' where they get Feature scope. BUSINESS_NOT_COVERED gets Business scope on any
            ' operation.
            Case "BUSINESS_NOT_COVERED", "DEVICE_NOT_ACTIVATED", "FEATURE_NOT_ALLOWED" : Need(code = "BUSINESS_NOT_COVERED" OrElse request.Operation = SilaGroupedOperation.ResourceLease, "Resource-only scope denial on device operation.") : scope = If(request.Operation = SilaGroupedOperation.ResourceLease AndAlso code <> "BUSINESS_NOT_COVERED", SilaGroupedDenialScope.Feature, SilaGroupedDenialScope.Business) : decisionClass = "SCOPE_DENIED" : stopScope = "NONE"
            Case "RESOURCE_NOT_ACTIVE" : Need(request.Operation = SilaGroupedOperation.ResourceLease, "Resource denial without resource request.") : scope = SilaGroupedDenialScope.Resource : decisionClass = "RESOURCE_DENIED" : stopScope = "NONE"
            Case Else : Throw New DataException("Unknown authority result.")
        End Select
        Need(Text(row, "DecisionClass") = decisionClass AndAlso Text(row, "StopScope") = stopScope, "Conflicting denial scope.")
        If request.Operation = SilaGroupedOperation.StopDevice Then
            ' A stop is confirmed only by DEVICE_BLOCKED with the header table alone. A
            ' LeaseUntilUtc there is optional, but if present it must still pass Utc validation;
            ' the value itself is discarded.
            Need(code = "DEVICE_BLOCKED" AndAlso data.Tables.Count = 1, "Invalid direct stop confirmation.")
            If Not IsNull(row, "LeaseUntilUtc") Then Utc(row, "LeaseUntilUtc")
        Else
            ' Every other denial must come with an empty feature table and a null lease.
            Need(data.Tables.Count = 2 AndAlso data.Tables(1).Rows.Count = 0 AndAlso IsNull(row, "LeaseUntilUtc"), "Denial granted a lease or features.")
        End If
        Return New VelratoGroupedResponse(request, SilaGroupedOutcome.Denied, code, scope, agreement, deviceSeat, 0L, server, decision, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' This is the single failure path; Parse converts its exception into InvalidResponse.
    ''' </summary>
    Private Shared Sub Need(condition As Boolean, message As String)
        If Not condition Then Throw New DataException(message)
    End Sub

    Private Shared Function Value(row As DataRow, name As String, type As Type) As Object
        Need(row.Table.Columns.Contains(name), "Missing protocol field: " & name)
        Dim fieldValue = row(name)
        ' The runtime type must match exactly, so an Integer in a field read as Long fails; DBNull
        ' is rejected here.
        Need(fieldValue IsNot DBNull.Value AndAlso fieldValue.GetType() Is type, "Invalid protocol type: " & name)
        Return fieldValue
    End Function

    Private Shared Function IsNull(row As DataRow, name As String) As Boolean
        ' The column must exist even though its value may be null.
        Need(row.Table.Columns.Contains(name), "Missing nullable protocol field: " & name)
        Return row.IsNull(name)
    End Function

    Private Shared Function Text(row As DataRow, name As String, Optional allowEmpty As Boolean = False) As String
        Dim textValue = DirectCast(Value(row, name, GetType(String)), String)
        ' Whitespace-only text is rejected unless allowEmpty is set.
        Need(allowEmpty OrElse Not String.IsNullOrWhiteSpace(textValue), "Empty protocol field: " & name)
        Return textValue
    End Function

    Private Shared Function NullableText(row As DataRow, name As String) As String
        ' A null gives Nothing; any present value, including an empty string, is returned.
        Return If(IsNull(row, name), Nothing, Text(row, name, True))
    End Function

    Private Shared Function PositiveLong(row As DataRow, name As String) As Long
        Dim number = CLng(Value(row, name, GetType(Long)))
        Need(number > 0, "Invalid identifier: " & name)
        Return number
    End Function

    Private Shared Function NonnegativeInt(row As DataRow, name As String) As Integer
        Dim number = CInt(Value(row, name, GetType(Integer)))
        Need(number >= 0, "Negative field: " & name)
        Return number
    End Function

    Private Shared Function PositiveInt(row As DataRow, name As String) As Integer
        ' Builds on NonnegativeInt, so a negative value fails there before the zero check runs.
        Dim number = NonnegativeInt(row, name)
        Need(number > 0, "Nonpositive field: " & name)
        Return number
    End Function

    Private Shared Function GuidValue(row As DataRow, name As String) As Guid
        Dim identity = DirectCast(Value(row, name, GetType(Guid)), Guid)
        ' The message names the business because every caller reads BusinessId.
        Need(identity <> Guid.Empty, "Empty business identity.")
        Return identity
    End Function

    Private Shared Function Utc(row As DataRow, name As String) As DateTime
        Dim stamp = DirectCast(Value(row, name, GetType(DateTime)), DateTime)
        ' Local kinds are rejected, and only whole seconds pass (10,000,000 ticks each). The
        ' 91-day margin below MaxValue keeps the later AddDays(90) and AddDays(block) calls, with
        ' block at most 90, from overflowing.
        Need(stamp.Kind <> DateTimeKind.Local AndAlso stamp.Ticks Mod 10000000L = 0L AndAlso
             stamp > DateTime.MinValue AndAlso stamp < DateTime.MaxValue.AddDays(-91), "Invalid authority timestamp.")
        ' An Unspecified stamp is relabelled as UTC without conversion.
        Return DateTime.SpecifyKind(stamp, DateTimeKind.Utc)
    End Function
End Class
