' Sends activation, refresh, suspension and identity-registration calls to stored procedures in
' the lic schema over a connection string the service rebuilds itself. Activation and refresh
' share TryExecute. It sends the device fingerprint data, turns the first result row into the
' licence state and records the fingerprint locally once the server accepts it. If the server
' lacks the modern procedures or tables, they return False so the caller can use another path.
' Suspension and registration instead try each candidate fingerprint in turn until the server
' takes one.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics

Public NotInheritable Class VelratoModernActivationService
    Private ReadOnly _connectionString As String
    Private ReadOnly _commandTimeoutSeconds As Integer

    Public Sub New(connectionString As String, Optional commandTimeoutSeconds As Integer = 8)
        If String.IsNullOrWhiteSpace(connectionString) Then _
            Throw New ArgumentException("Connection string is required.", NameOf(connectionString))

        ' Whatever the caller's string says, encryption is turned on, server certificate
        ' validation stays on and credentials are not kept in the connection string after it
        ' opens.
        Dim builder As New SqlConnectionStringBuilder(connectionString) With {
            .Encrypt = True,
            .TrustServerCertificate = False,
            .PersistSecurityInfo = False
        }
        _connectionString = builder.ConnectionString
        ' A zero or negative timeout is raised to 1 second rather than left as 0, which would mean
        ' no limit.
        _commandTimeoutSeconds = Math.Max(1, commandTimeoutSeconds)
    End Sub

    Public Function TryActivate(appCode As String, activationCode As String, deviceFingerprint As String,
                                deviceName As String, clientVersion As String, password As String,
                                ByRef state As VelratoClientLicenseState,
                                Optional replacementRequestId As Guid = Nothing,
                                Optional previousActivationCode As String = Nothing,
                                Optional replacementBusinessId As Guid = Nothing) As Boolean
        ' The replacement arguments are forwarded only so TryExecute can add them. A Guid left at
        ' Nothing is Guid.Empty, so no replacement parameters are sent.
        Return TryExecute("lic.usp_ActivateLicense", appCode, activationCode, deviceFingerprint,
                          clientVersion, state, deviceName, password, replacementRequestId,
                          previousActivationCode, replacementBusinessId)
    End Function

    Public Function TryRefresh(appCode As String, activationCode As String, deviceFingerprint As String,
                               clientVersion As String, ByRef state As VelratoClientLicenseState) As Boolean
        ' Passing Nothing leaves both Guids empty and both strings null, so a refresh never
        ' carries replacement data. DeviceName is then taken from the machine name if the
        ' fingerprint data is enabled.
        Return TryExecute("lic.usp_RefreshLicense", appCode, activationCode, deviceFingerprint, clientVersion, state, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Requests complete server-side suspension of a specific code and its licensed device.
    ''' </summary>
    Public Function SuspendForDevice(appCode As String, activationCode As String, deviceFingerprint As String) As Boolean
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            ' The fingerprint candidates come from the device-identity component. Each is sent in
            ' turn until the server confirms the suspension.
            Dim candidates = SilaDeviceIdentity.ForServer(connection, deviceFingerprint, _commandTimeoutSeconds).LookupCandidates()
            For index = 0 To candidates.Count - 1
                Try
                    Using command As New SqlCommand("lic.usp_SuspendLicenseFromDevice", connection)
                        command.CommandType = CommandType.StoredProcedure
                        command.CommandTimeout = _commandTimeoutSeconds
                        command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = appCode
                        command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = activationCode
                        command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = candidates(index)
                        command.Parameters.Add("@Reason", SqlDbType.NVarChar, 1000).Value =
                            "Administrator-requested code suspension and local activation reset."
                        Using reader = command.ExecuteReader()
                            Dim table As New DataTable()
                            table.Load(reader)
                            ' Exactly one confirmation row is required. No row, or several rows,
                            ' means the result is ambiguous and the method throws without trying
                            ' another candidate.
                            If table.Rows.Count <> 1 Then Throw New DataException("Suspension confirmation is missing or ambiguous.")
                            ' The row must confirm the same app, code and candidate fingerprint. A
                            ' mismatch throws a DataException, which the SqlException filter below
                            ' does not catch.
                            If VelratoLicenseSuspensionConfirmation.IsConfirmed(table.Rows(0), appCode, activationCode, candidates(index)) Then
                                Return True
                            End If
                            Throw New DataException("Server suspension confirmation did not match the requested complete code suspension.")
                        End Using
                    End Using
                Catch ex As SqlException When index < candidates.Count - 1 AndAlso ex.Number = 51102
                End Try
            Next

            ' Reached only when there are no candidates at all, because every candidate either
            ' returns, throws or moves on to the next one.
            Throw New DataException("Suspension confirmation is missing.")
        End Using
    End Function

    Public Function TryRegisterActivationIdentity(appCode As String, activationCode As String, deviceFingerprint As String, clientDisplayName As String) As Boolean
        ' Any blank argument makes the method skip the call and return False instead of throwing.
        If String.IsNullOrWhiteSpace(appCode) OrElse String.IsNullOrWhiteSpace(activationCode) OrElse
           String.IsNullOrWhiteSpace(deviceFingerprint) OrElse String.IsNullOrWhiteSpace(clientDisplayName) Then Return False
        Try
            Using connection As New SqlConnection(_connectionString)
                connection.Open()
                Dim candidates = SilaDeviceIdentity.ForServer(connection, deviceFingerprint.Trim(), _commandTimeoutSeconds).LookupCandidates()
                ' Server error 51000 on a candidate that is not the last one moves on to the next
                ' candidate. The same error on the last candidate falls to the outer SqlException
                ' handler and returns False.
                For index = 0 To candidates.Count - 1
                    Try
                        Using command As New SqlCommand("lic.usp_RegisterActivationIdentity", connection)
                            command.CommandType = CommandType.StoredProcedure
                            command.CommandTimeout = _commandTimeoutSeconds
                            command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = appCode.Trim()
                            command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = activationCode.Trim()
                            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = candidates(index)
                            command.Parameters.Add("@ClientDisplayName", SqlDbType.NVarChar, 250).Value = clientDisplayName.Trim()
                            ' Success means the procedure ran without error. No result is read.
                            command.ExecuteNonQuery()
                            Return True
                        End Using
                    Catch ex As SqlException When index < candidates.Count - 1 AndAlso ex.Number = 51000
                    End Try
                Next
                Return False
            End Using
        Catch ex As SqlException
            ' Only the error number or type name is traced, so no connection or argument text
            ' reaches the trace output.
            Trace.WriteLine("Activation identity registration was skipped. SqlNumber=" & ex.Number.ToString())
            Return False
        Catch ex As Exception
            Trace.WriteLine("Activation identity registration was skipped. ErrorType=" & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the server answered with at least one row, even when the resulting
    ''' state is unsuccessful. Returns False, with state set to Nothing, only when the procedure or
    ''' a table it needs is missing. Any other exception reaches the caller.
    ''' </summary>
    Private Function TryExecute(procedureName As String, appCode As String, activationCode As String,
                                deviceFingerprint As String, clientVersion As String,
                                ByRef state As VelratoClientLicenseState, deviceName As String, password As String,
                                Optional replacementRequestId As Guid = Nothing, Optional previousActivationCode As String = Nothing, Optional replacementBusinessId As Guid = Nothing) As Boolean
        Try
            Using connection As New SqlConnection(_connectionString),
                  command As New SqlCommand(procedureName, connection)
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = _commandTimeoutSeconds
                command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = appCode
                command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = activationCode
                command.Parameters.Add("@ClientVersion", SqlDbType.NVarChar, 50).Value = DbValue(clientVersion)
                ' Only activation sends the device name and password. The exact, case-sensitive
                ' procedure name decides this.
                Dim isActivation = String.Equals(procedureName, "lic.usp_ActivateLicense", StringComparison.Ordinal)
                If isActivation Then
                    command.Parameters.Add("@DeviceName", SqlDbType.NVarChar, 200).Value = DbValue(deviceName)
                    command.Parameters.Add("@Password", SqlDbType.NVarChar, 200).Value = DbValue(password)
                End If
                ' A non-empty request id turns on replacement. An empty business id is sent as SQL
                ' NULL, not as an all-zero Guid.
                If replacementRequestId <> Guid.Empty Then
                    command.Parameters.Add("@ReplaceExistingBinding", SqlDbType.Bit).Value = True
                    command.Parameters.Add("@ReplacementRequestId", SqlDbType.UniqueIdentifier).Value = replacementRequestId
                    command.Parameters.Add("@PreviousActivationCode", SqlDbType.NVarChar, 75).Value = DbValue(previousActivationCode)
                    command.Parameters.Add("@ReplacementBusinessId", SqlDbType.UniqueIdentifier).Value = If(replacementBusinessId = Guid.Empty, DBNull.Value, DirectCast(replacementBusinessId, Object))
                End If
                ' The connection opens before the fingerprint is built, because ForServer receives
                ' the open connection.
                connection.Open()
                Dim wire = SilaDeviceIdentity.ForServer(connection, deviceFingerprint, _commandTimeoutSeconds)
                command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = wire.Fingerprint
                ' The extra fingerprint fields are sent only when the identity says they are
                ' enabled. Refresh adds DeviceName here, falling back to the machine name when the
                ' caller passed none.
                If wire.Enabled Then
                    If Not isActivation Then
                        command.Parameters.Add("@DeviceName", SqlDbType.NVarChar, 200).Value =
                            DbValue(If(deviceName, Environment.MachineName))
                    End If
                    command.Parameters.Add("@PreviousDeviceFingerprint", SqlDbType.NVarChar, 200).Value = DbValue(wire.PreviousFingerprint)
                    command.Parameters.Add("@LegacyDeviceFingerprint", SqlDbType.NVarChar, 200).Value = DbValue(wire.LegacyFingerprint)
                    command.Parameters.Add("@FingerprintVersion", SqlDbType.TinyInt).Value = wire.Version
                    command.Parameters.Add("@FingerprintQuality", SqlDbType.NVarChar, 20).Value = DbValue(wire.Quality)
                End If

                Using reader = command.ExecuteReader()
                    Dim table As New DataTable()
                    table.Load(reader)
                    ' Only the first row is used. An empty result throws a DataException, which is
                    ' not caught here.
                    If table.Rows.Count = 0 Then Throw New DataException("Activation server returned no result.")
                    state = VelratoClientLicenseState.FromServerRow(table.Rows(0))
                    ' The fingerprint is recorded as accepted only after a successful state, so a
                    ' rejected activation leaves the local record unchanged.
                    If state IsNot Nothing AndAlso state.IsSuccessful Then SilaDeviceIdentity.RecordAccepted(wire)
                End Using
            End Using
            Return True
        Catch ex As SqlException When IsModernSchemaUnavailable(ex)
            state = Nothing
            Return False
        End Try
    End Function

    Private Shared Function IsModernSchemaUnavailable(ex As SqlException) As Boolean
        ' SQL Server error 2812 means the stored procedure could not be found, and 208 means an
        ' object name is invalid. Both are taken to mean the modern licence schema is not
        ' installed.
        Return ex.Number = 2812 OrElse ex.Number = 208
    End Function

    ''' <summary>
    ''' Blank or Nothing becomes DBNull, and other text is trimmed. For example, "  v2 " becomes
    ''' "v2" and "   " becomes NULL.
    ''' </summary>
    Private Shared Function DbValue(value As String) As Object
        If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
        Return value.Trim()
    End Function

End Class
