' Runs grouped-license operations against SQL Server stored procedures and turns either the result
' set or the SQL error into a VelratoGroupedResponse. Execute opens one connection and, for every
' operation except Describe, resolves a device identity wire. It then builds a command through
' CreateCommand for each lookup fingerprint candidate and hands the filled DataSet to
' SilaGroupedProtocol.Parse. On a SQL failure it collects every error number plus an optional
' prefixed server reason, and ClassifySqlFailure picks the outcome and reason code.
' DescribeBusinessCoverage is an independent query on its own connection, and
' DiscoveryFailureMessage maps a response to a user-facing message.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports TelvaBex.SilaGroupedProtocol

''' <summary>
''' Sole owner of grouped license stored-procedure names and bindings.
''' Trusted input is a typed <see cref="VelratoGroupedRequest"/>, not SQL text.
''' </summary>
Public NotInheritable Class VelratoGroupedActivationService
    ''' <summary>
    ''' Stored as rebuilt by SqlConnectionStringBuilder, so a malformed string throws in the
    ''' constructor rather than on the first Execute.
    ''' </summary>
    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' Applied to every command, including the device identity lookup in Execute.
    ''' </summary>
    Private ReadOnly _commandTimeoutSeconds As Integer

    ''' <summary>
    ''' This number also carries VELRATO-prefixed server reasons; ClassifySqlFailure decides whether
    ''' it means a missing binding or a coded denial.
    ''' </summary>
    Private Const BindingMissingErrorNumber As Integer = 51205
    ''' <summary>
    ''' Counted as service-unavailable by IsServiceUnavailableNumber. For a Describe with no
    ''' expected agreement, ClassifySqlFailure instead reads it as a server without grouped
    ''' procedures and reports Ungrouped.
    ''' </summary>
    Private Const ProcedureMissingErrorNumber As Integer = 2812
    ''' <summary>
    ''' Matched ordinally and case-sensitively; a 51205 message without this prefix contributes only
    ''' its number.
    ''' </summary>
    Friend Const ServerReasonPrefix As String = "VELRATO:"

    ''' <summary>
    ''' Throws on a null or blank connection string. The builder also throws on unknown keywords.
    ''' The timeout defaults to 8 seconds.
    ''' </summary>
    Public Sub New(connectionString As String, Optional commandTimeoutSeconds As Integer = 8)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentException("Connection string is required.", NameOf(connectionString))
        End If
        Dim builder As SqlConnectionStringBuilder
        builder = New SqlConnectionStringBuilder(connectionString)
        _connectionString = builder.ConnectionString
        ' Clamped so that 0 or a negative value never reaches SqlCommand, where 0 would mean no
        ' timeout; for example -5 becomes 1.
        _commandTimeoutSeconds = Math.Max(1, commandTimeoutSeconds)
    End Sub

    ''' <summary>
    ''' Returns the parsed response from the first candidate that does not fail with a lone 51205
    ''' error. SqlException and DataException become failure responses instead of propagating, but a
    ''' null request and argument errors from CreateCommand still throw.
    ''' </summary>
    Public Function Execute(request As VelratoGroupedRequest,
                            Optional password As String = Nothing,
                            Optional deviceName As String = Nothing,
                            Optional clientVersion As String = Nothing) As VelratoGroupedResponse
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))

        Using connection As New SqlConnection(_connectionString)
            Try
                connection.Open()
                ' Describe carries no device, so it gets no wire; every other operation resolves
                ' one on the already open connection.
                Dim wire = If(request.Operation = SilaGroupedOperation.Describe, Nothing,
                              SilaDeviceIdentity.ForServer(connection, request.DeviceFingerprint,
                                                           _commandTimeoutSeconds))
                ' New String(0) {} is a one-element array holding Nothing, not an empty array, so
                ' with no wire or with a binding write the loop runs exactly once. CreateCommand
                ' then falls back to request.DeviceFingerprint or wire.Fingerprint.
                Dim lookupCandidates As IList(Of String) =
                    If(wire Is Nothing OrElse IsBindingWrite(request.Operation),
                       New String(0) {},
                       wire.LookupCandidates())
                For candidateIndex = 0 To lookupCandidates.Count - 1
                    ' The filter swallows only a single-error 51205 on a candidate that is not the
                    ' last, moving on to the next fingerprint. With three candidates, lone 51205
                    ' errors on candidates 0 and 1 are retried, while the same error on candidate
                    ' 2, or any other error, reaches the outer handler.
                    Try
                        Using command = CreateCommand(request, password, deviceName, clientVersion,
                                                      wire, lookupCandidates(candidateIndex))
                            command.CommandTimeout = _commandTimeoutSeconds
                            command.Connection = connection
                            Using adapter = New SqlDataAdapter(command)
                                Dim dataSet = New DataSet()
                                adapter.Fill(dataSet)
                                Dim parsed = SilaGroupedProtocol.Parse(dataSet, request, True)
                                ' Only a DeviceLease outcome records the wire as accepted; a
                                ' parsed denial or failure still ends the loop without recording
                                ' it.
                                If parsed.Outcome = SilaGroupedOutcome.DeviceLease Then
                                    SilaDeviceIdentity.RecordAccepted(wire)
                                End If
                                ' Any parsed response, including a failure outcome, stops further
                                ' candidates from being tried.
                                Return parsed
                            End Using
                        End Using
                    Catch ex As SqlException When candidateIndex < lookupCandidates.Count - 1 AndAlso
                                                  ex.Number = BindingMissingErrorNumber AndAlso
                                                  ex.Errors.Count = 1
                    End Try
                Next

                ' Reached only when LookupCandidates returned an empty list, because every loop
                ' pass either returns or throws.
                Return SilaGroupedProtocol.Failure(
                    request, SilaGroupedOutcome.ServerRejected, Nothing)
            Catch ex As SqlException
                ' For 8144 or 201 the connection is passed to SilaDeviceIdentity.ForgetServer,
                ' then classification continues as for any other error.
                If ex.Number = 8144 OrElse ex.Number = 201 Then
                    SilaDeviceIdentity.ForgetServer(connection)
                End If
                ' Every error's number is collected, not just ex.Number, because
                ' ClassifySqlFailure decides on the whole set, for example whether all of them are
                ' transport errors.
                Dim numbers As New List(Of Integer)()
                Dim serverReason As String = Nothing
                For Each sqlError As SqlError In ex.Errors
                    numbers.Add(sqlError.Number)
                    ' Only the operation and number are logged, never the message text.
                    Trace.WriteLine("License discovery/transport SQL failure. Operation=" &
                                    request.Operation.ToString() & "; Number=" &
                                    sqlError.Number.ToString())
                    ' Only a 51205 message carrying the VELRATO prefix is kept as
                    ' the server's reason.
                    If serverReason Is Nothing AndAlso
                       sqlError.Number = BindingMissingErrorNumber AndAlso
                       sqlError.Message IsNot Nothing AndAlso
                       sqlError.Message.StartsWith(ServerReasonPrefix, StringComparison.Ordinal) Then
                        serverReason = sqlError.Message
                    End If
                Next
                ' The first prefixed 51205 message wins as serverReason; later ones are ignored.
                Return ClassifySqlFailure(request, numbers, serverReason)
            Catch ex As DataException
                ' A DataException raised while filling or parsing the result is reported as
                ' InvalidResponse rather than ServerRejected.
                Return SilaGroupedProtocol.Failure(
                    request, SilaGroupedOutcome.InvalidResponse, Nothing)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' These two operations write the seat binding: they always send wire.Fingerprint and never
    ''' iterate lookup candidates.
    ''' </summary>
    Private Shared Function IsBindingWrite(operation As SilaGroupedOperation) As Boolean
        Return operation = SilaGroupedOperation.Activate OrElse
               operation = SilaGroupedOperation.DeviceLease
    End Function

    ''' <summary>
    ''' Chooses between three fixed messages: one for an Ungrouped outcome on a grouped company, one
    ''' for TransportUnavailable, and a generic one that also covers a null response.
    ''' </summary>
    Public Shared Function DiscoveryFailureMessage(response As VelratoGroupedResponse,
                                                   groupedCompany As Boolean) As String
        If response IsNot Nothing Then
            ' Ungrouped gets its own message only when groupedCompany is True; otherwise it falls
            ' through to the generic message.
            If groupedCompany AndAlso response.Outcome = SilaGroupedOutcome.Ungrouped Then
                Return "هذه الشركة تعمل بالاشتراك، والكود المُدخل كود دائم أو لا يخص اشتراكها. " &
                    "أدخل كود جهاز من اشتراك الشركة (يصدره مركز alronor: الاشتراك ← إضافة أجهزة)."
            End If
            If response.Outcome = SilaGroupedOutcome.TransportUnavailable Then
                Return "تعذر الاتصال بخدمة التفعيل. تحقق من الإنترنت ثم أعد المحاولة بنفس الكود."
            End If
        End If
        Return "لم يُقبل هذا الكود. تحقق من كتابته ثم أعد المحاولة؛ " &
            "لا تحذف الكود، وإن تكرر أرسله إلى alronor."
    End Function

    ''' <summary>
    ''' Checks run in fixed priority: Describe ungrouped, replacement fail-closed, all-transport,
    ''' lease binding missing, activation reasons, then a reasonless ServerRejected. The order
    ''' matters because 2812 also counts as service-unavailable, so a replacement failing only with
    ''' 2812 yields REPLACEMENT_CENTER_UPDATE_REQUIRED, not TransportUnavailable.
    ''' </summary>
    Friend Shared Function ClassifySqlFailure(request As VelratoGroupedRequest,
                                              numbers As IList(Of Integer),
                                              Optional serverReason As String = Nothing) As VelratoGroupedResponse
        ' For example, {2812} on a Describe with ExpectedAgreementId 0 is Ungrouped. {2812,
        ' 18456}, or {2812} with a nonzero expected agreement, falls through, and because both are
        ' service-unavailable numbers it becomes TransportUnavailable.
        If request.Operation = SilaGroupedOperation.Describe AndAlso
           request.ExpectedAgreementId = 0 AndAlso numbers IsNot Nothing AndAlso
           numbers.Count > 0 AndAlso
           numbers.All(Function(number As Integer) number = ProcedureMissingErrorNumber) Then
            Return New VelratoGroupedResponse(
                request, SilaGroupedOutcome.Ungrouped, "UNGROUPED",
                SilaGroupedDenialScope.None, 0, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
        End If
        ' Starts False for a null or empty list, so no numbers never counts as a transport
        ' failure.
        Dim allTransportErrors As Boolean =
            numbers IsNot Nothing AndAlso numbers.Count > 0
        ' Every number must qualify; for example {1205, 10054} stays True, while adding 547 makes
        ' it False.
        If allTransportErrors Then
            For Each number In numbers
                allTransportErrors = allTransportErrors AndAlso
                                     (IsTransportErrorNumber(number) OrElse
                                      IsServiceUnavailableNumber(number))
            Next
        End If
        ' A replacement request that hit a missing column or procedure fails closed.
        If request.ReplacementRequestId <> Guid.Empty AndAlso numbers IsNot Nothing AndAlso
           (numbers.Contains(8144) OrElse numbers.Contains(201) OrElse
            numbers.Contains(ProcedureMissingErrorNumber)) Then
            Return SilaGroupedProtocol.Failure(
                request, SilaGroupedOutcome.ServerRejected,
                "REPLACEMENT_CENTER_UPDATE_REQUIRED")
        End If
        If allTransportErrors Then
            Return SilaGroupedProtocol.Failure(
                request, SilaGroupedOutcome.TransportUnavailable, Nothing)
        End If
        ' Only this exact number maps to SERVER_BINDING_MISSING; other SQL
        ' errors remain ServerRejected.
        If request.Operation = SilaGroupedOperation.DeviceLease AndAlso numbers IsNot Nothing AndAlso
           numbers.Count = 1 AndAlso numbers(0) = BindingMissingErrorNumber Then
            ' The server reason is ignored here, so a DeviceLease whose only error is 51205 always
            ' reports SERVER_BINDING_MISSING.
            Return SilaGroupedProtocol.Failure(
                request, SilaGroupedOutcome.ServerRejected, "SERVER_BINDING_MISSING")
        End If
        ' Duplicate seat keys mean the device is bound to another code; other
        ' activation denials are taken from the VELRATO server reason.
        If request.Operation = SilaGroupedOperation.Activate AndAlso numbers IsNot Nothing AndAlso numbers.Count >= 1 Then
            ' Checked before the server reason, so a duplicate key wins even when a VELRATO
            ' message is also present.
            If numbers.Contains(2601) OrElse numbers.Contains(2627) Then
                Return SilaGroupedProtocol.Failure(
                    request, SilaGroupedOutcome.ServerRejected, "DEVICE_HAS_OTHER_CODE")
            End If
            Dim serverCode = SilaGroupedProtocol.ServerReason(serverReason)
            If serverCode IsNot Nothing Then
                ' A replacement forwards any server code. Otherwise only CODE_NOT_FOUND and codes
                ' starting with CODE_BOUND_ELSEWHERE| pass, and any other code falls to the
                ' reasonless result below.
                If request.ReplacementRequestId <> Guid.Empty OrElse serverCode = "CODE_NOT_FOUND" OrElse
                   serverCode.StartsWith("CODE_BOUND_ELSEWHERE|", StringComparison.Ordinal) Then
                    Return SilaGroupedProtocol.Failure(
                        request, SilaGroupedOutcome.ServerRejected, serverCode)
                End If
            End If
        End If
        Return SilaGroupedProtocol.Failure(
            request, SilaGroupedOutcome.ServerRejected, Nothing)
    End Function

    ''' <summary>
    ''' Server-side conditions that ClassifySqlFailure groups with transport errors as
    ''' TransportUnavailable, but only when every collected number is in one of the two sets.
    ''' </summary>
    Friend Shared Function IsServiceUnavailableNumber(number As Integer) As Boolean
        Select Case number
            Case 208, 229, 230, 701, 1205, 1222, ProcedureMissingErrorNumber,
                 4060, 4064, 9002, 17142, 18401, 18456, 40613
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Connection-level failure numbers. A single one of these next to an error of another kind
    ''' does not make the outcome TransportUnavailable.
    ''' </summary>
    Friend Shared Function IsTransportErrorNumber(number As Integer) As Boolean
        Select Case number
            Case -2, -1, 2, 26, 40, 53, 64, 121, 233, 258, 1231,
                 10050, 10051, 10053, 10054, 10060, 10061, 10065,
                 11001, 11002, 11004
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Asks the server which protection already covers the subject business.
    ''' A SQL failure returns Nothing.
    ''' </summary>
    Public Function DescribeBusinessCoverage(appCode As String, businessId As Guid,
                                             activationCode As String) As Tuple(Of Integer, String)
        If String.IsNullOrWhiteSpace(appCode) OrElse businessId = Guid.Empty OrElse
           String.IsNullOrWhiteSpace(activationCode) Then Return Nothing
        Try
            Using connection = New SqlConnection(_connectionString),
                  command = New SqlCommand("lic.usp_DescribeBusinessCoverage", connection)
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = _commandTimeoutSeconds
                ' Values are trimmed here, whereas CreateCommand passes AppCode and ActivationCode
                ' unchanged.
                command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = appCode.Trim()
                command.Parameters.Add("@BusinessId", SqlDbType.UniqueIdentifier).Value = businessId
                command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = activationCode.Trim()
                connection.Open()
                Using reader = command.ExecuteReader()
                    ' Only the first row is read; any further rows are ignored.
                    If Not reader.Read() Then Return Nothing
                    Dim covering = Convert.ToInt32(reader("CoveringSubscriptions"))
                    Dim kind As String =
                        If(reader.IsDBNull(reader.GetOrdinal("StandaloneCodeKind")),
                           String.Empty, Convert.ToString(reader("StandaloneCodeKind")))
                    Return Tuple.Create(covering, kind)
                End Using
            End Using
        Catch ex As SqlException
            Trace.WriteLine("Business coverage check unavailable. Number=" &
                            ex.Number.ToString())
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a stored-procedure command with no connection or timeout; Execute sets both. The
    ''' optional strings are length-checked against the sizes of their parameters before anything
    ''' else, so an over-long value throws ArgumentException.
    ''' </summary>
    Friend Shared Function CreateCommand(request As VelratoGroupedRequest,
                                         password As String,
                                         deviceName As String,
                                         clientVersion As String,
                                         Optional wire As VelratoDeviceWire = Nothing,
                                         Optional lookupFingerprint As String = Nothing) _
        As SqlCommand
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        CheckOptional(password, 200)
        CheckOptional(deviceName, 200)
        CheckOptional(clientVersion, 50)

        Dim procedureName As String
        ' Each operation maps to exactly one procedure; any other enum value throws
        ' ArgumentException.
        Select Case request.Operation
            Case SilaGroupedOperation.Describe
                procedureName = "lic.usp_DescribeAgreementCode"
            Case SilaGroupedOperation.Activate
                procedureName = "lic.usp_ActivateAgreement"
            Case SilaGroupedOperation.DeviceLease
                procedureName = "lic.usp_AgreementLease"
            Case SilaGroupedOperation.ResourceLease
                procedureName = "lic.usp_AgreementResourceLease"
            Case SilaGroupedOperation.StopDevice
                procedureName = "lic.usp_StopAgreementSeatFromDevice"
            Case Else
                Throw New ArgumentException("Unknown grouped operation.")
        End Select

        Dim command = New SqlCommand(procedureName) With {
            .CommandType = CommandType.StoredProcedure
        }
        command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = request.AppCode
        command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value =
            request.ActivationCode
        If request.Operation <> SilaGroupedOperation.Describe Then
            ' Without a wire the request's own fingerprint is sent, and binding writes send
            ' wire.Fingerprint. Other operations send the current lookup candidate, or
            ' wire.Fingerprint when the candidate is Nothing, so ResourceLease or StopDevice tries
            ' each candidate in turn.
            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value =
                If(wire Is Nothing, request.DeviceFingerprint,
                   If(Not IsBindingWrite(request.Operation),
                      If(lookupFingerprint, wire.Fingerprint), wire.Fingerprint))
        End If

        ' Identity-tracking parameters are added only for Activate or DeviceLease with an enabled
        ' wire.
        Dim enableDeviceIdentity =
            wire IsNot Nothing AndAlso wire.Enabled AndAlso IsBindingWrite(request.Operation)
        ' Activate, DeviceLease and ResourceLease send BusinessId and a fixed protocol version of
        ' 1.
        If request.Operation <> SilaGroupedOperation.Describe AndAlso
           request.Operation <> SilaGroupedOperation.StopDevice Then
            command.Parameters.Add("@BusinessId", SqlDbType.UniqueIdentifier).Value =
                request.BusinessId
            command.Parameters.Add("@ProtocolVersion", SqlDbType.Int).Value = 1
        End If
        If request.Operation = SilaGroupedOperation.Describe OrElse
           request.Operation = SilaGroupedOperation.Activate Then
            ' Only Nothing becomes DBNull; an empty or padded password is sent exactly as given,
            ' unlike values passed through OptionalValue.
            command.Parameters.Add("@Password", SqlDbType.NVarChar, 200).Value =
                If(password Is Nothing, DBNull.Value, DirectCast(password, Object))
        End If
        ' Activate always sends device name and client version, while DeviceLease sends them only
        ' when device identity is enabled.
        If request.Operation = SilaGroupedOperation.Activate OrElse enableDeviceIdentity Then
            command.Parameters.Add("@DeviceName", SqlDbType.NVarChar, 200).Value =
                OptionalValue(deviceName)
            command.Parameters.Add("@ClientVersion", SqlDbType.NVarChar, 50).Value =
                OptionalValue(clientVersion)
        End If
        If enableDeviceIdentity Then
            command.Parameters.Add("@PreviousDeviceFingerprint", SqlDbType.NVarChar, 200).Value =
                OptionalValue(wire.PreviousFingerprint)
            command.Parameters.Add("@LegacyDeviceFingerprint", SqlDbType.NVarChar, 200).Value =
                OptionalValue(wire.LegacyFingerprint)
            command.Parameters.Add("@FingerprintVersion", SqlDbType.TinyInt).Value = wire.Version
            command.Parameters.Add("@FingerprintQuality", SqlDbType.NVarChar, 20).Value =
                OptionalValue(wire.Quality)
        End If
        ' Added for any operation whose request carries a non-empty ReplacementRequestId, not only
        ' for Activate.
        If request.ReplacementRequestId <> Guid.Empty Then
            command.Parameters.Add("@ReplaceExistingBinding", SqlDbType.Bit).Value = True
            command.Parameters.Add("@ReplacementRequestId", SqlDbType.UniqueIdentifier).Value =
                request.ReplacementRequestId
            command.Parameters.Add("@PreviousActivationCode", SqlDbType.NVarChar, 75).Value =
                OptionalValue(request.PreviousActivationCode)
        End If
        If request.Operation = SilaGroupedOperation.ResourceLease Then
            ' Sent as given, with no trimming or DBNull conversion.
            command.Parameters.Add("@ResourceKind", SqlDbType.VarChar, 10).Value = request.ResourceKind
            command.Parameters.Add("@ResourceKey", SqlDbType.NVarChar, 200).Value =
                request.ResourceKey
        End If
        Return command
    End Function

    ''' <summary>
    ''' Turns blank into DBNull and trims anything else; for example "  PC-1 " becomes "PC-1".
    ''' </summary>
    Private Shared Function OptionalValue(value As String) As Object
        If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
        Return value.Trim()
    End Function

    ''' <summary>
    ''' Nothing passes. Length is measured before any trimming, so padding counts toward the limit.
    ''' </summary>
    Private Shared Sub CheckOptional(value As String, limit As Integer)
        If value IsNot Nothing AndAlso value.Length > limit Then Throw New ArgumentException("Optional protocol value is too long.")
    End Sub
End Class
