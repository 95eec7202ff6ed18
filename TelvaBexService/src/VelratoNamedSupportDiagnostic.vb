' Runs a fixed set of read-only support diagnostics for a verified command ticket and returns
' bounded JSON. The diagnostics cover the runtime environment, database reachability, presence of
' a few tables, or the latest recorded operation for one screen. Execute drives the flow: the
' external verifier check, Validate's payload and device checks, a one-time claim file per command
' guid, ExecuteTemplate, then RememberVerificationRequest. Each template is pinned by a SHA-256
' over its definition and the shared limits, so caller and host must agree on the exact text. A
' background task started by the shared constructor hashes the loaded assembly file once into
' LoadedHash, which results report as the loaded module identity.
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Web.Script.Serialization

''' <summary>
''' Holds only shared members; the private constructor keeps it from being instantiated, and every
''' limit constant feeds both validation and the template hashes.
''' </summary>
Public NotInheritable Class VelratoNamedSupportDiagnostic
    Private Shared ReadOnly LoadedAssembly As System.Reflection.Assembly = GetType(VelratoNamedSupportDiagnostic).Assembly
    ''' <summary>
    ''' The module version id of the assembly actually loaded, in "D" form; the background hash is
    ''' only accepted when the file on disk carries this same id.
    ''' </summary>
    Private Shared ReadOnly LoadedModuleId As String = LoadedAssembly.ManifestModule.ModuleVersionId.ToString("D")
    ''' <summary>
    ''' Null when the assembly has no file version attribute, which makes TryGetLoadedIdentity
    ''' return False and marks identity as unavailable in results.
    ''' </summary>
    Private Shared ReadOnly LoadedFileVersion As String = LoadedAssembly _
        .GetCustomAttributes(GetType(System.Reflection.AssemblyFileVersionAttribute), False) _
        .Cast(Of System.Reflection.AssemblyFileVersionAttribute)() _
        .Select(Function(value) value.Version) _
        .FirstOrDefault()
    ''' <summary>
    ''' Stays Nothing until one full, in-time, id-matching hash succeeds; it is written once under
    ''' IdentityLock and read through Volatile everywhere.
    ''' </summary>
    Private Shared LoadedHash As String = Nothing
    Private Const ProgramAssemblyName As String = "TelvaBex"
    ''' <summary>
    ''' Decides whether this process reports its own module identity or falls back to the program
    ''' file index read from the application root.
    ''' </summary>
    Private Shared ReadOnly IsProgramProcess As Boolean =
        String.Equals(LoadedAssembly.GetName().Name, ProgramAssemblyName, StringComparison.OrdinalIgnoreCase)
    Private Shared ReadOnly IdentityLock As New Object()

    Shared Sub New()
        ' Hashing starts in the background as soon as the type is first touched, so later
        ' diagnostics usually find LoadedHash ready without paying for the file read.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf PrepareLoadedIdentity)
    End Sub

    Private Shared Function EnsureLoadedIdentity() As Boolean
        ' When the background work has not finished or has failed, the caller computes
        ' synchronously; the lock makes it wait for an in-progress attempt rather than hash twice.
        If Volatile.Read(LoadedHash) Is Nothing Then PrepareLoadedIdentity(Nothing)
        Return Volatile.Read(LoadedHash) IsNot Nothing
    End Function

    Private Shared Sub PrepareLoadedIdentity(unused As Object)
        SyncLock IdentityLock
            ' Rechecked inside the lock so a caller that queued behind the background task does
            ' not repeat a hash that already succeeded.
            If Volatile.Read(LoadedHash) Is Nothing Then PrepareLoadedIdentityCore()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Any failure, timeout or mismatch returns quietly and leaves LoadedHash Nothing, so a later
    ''' EnsureLoadedIdentity call retries from scratch.
    ''' </summary>
    Private Shared Sub PrepareLoadedIdentityCore()
        Try
            Dim watch = Stopwatch.StartNew()
            ' The file is opened read-only with read sharing, so other readers of the assembly are
            ' not blocked while it is hashed.
            Using stream As New FileStream(LoadedAssembly.Location, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using sha256 = System.Security.Cryptography.SHA256.Create()
                    ' Critical for diagnostic safety: refuse stale or oversized disk bytes before the
                    ' background identity nominates a loaded module.
                    If stream.Length > 67108864 Then Return
                    ' The file is hashed in 64 KiB chunks, so memory use does not grow with file
                    ' size.
                    Dim buffer(65535) As Byte
                    Do
                        ' The 20 second budget is checked before each chunk; a slow disk abandons
                        ' the hash instead of holding IdentityLock indefinitely.
                        If watch.Elapsed.TotalSeconds > 20 Then Return
                        Dim bytes = stream.Read(buffer, 0, buffer.Length)
                        If bytes = 0 Then Exit Do
                        sha256.TransformBlock(buffer, 0, bytes, buffer, 0)
                    Loop
                    ' An empty final block completes the digest after all chunks have gone through
                    ' TransformBlock.
                    sha256.TransformFinalBlock(New Byte() {}, 0, 0)
                    ' Reading the module version id back from the file proves that the bytes just
                    ' hashed belong to the module loaded in memory, not to a file replaced on disk
                    ' since load.
                    Dim observed = Reflection.Assembly.ReflectionOnlyLoadFrom(LoadedAssembly.Location)
                    If observed.ManifestModule.ModuleVersionId.ToString("D") <> LoadedModuleId OrElse
                        watch.Elapsed.TotalSeconds > 20 Then Return
                    ' Published only after both checks pass, so readers see either Nothing or a
                    ' complete hash.
                    Volatile.Write(LoadedHash, ZaldaTorCommandVerifier.HexUpper(sha256.Hash))
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Tickets must carry exactly this kind, and it also tags every result and the capabilities
    ''' document.
    ''' </summary>
    Public Const CommandKind As String = "diagnostic-readonly"
    Public Const TemplateVersion As Integer = 1
    ''' <summary>
    ''' Caps elapsed time for one diagnostic in seconds; Validate also uses the same value, 20, as
    ''' the maximum number of minutes a ticket may remain valid.
    ''' </summary>
    Public Const MaximumSeconds As Integer = 20
    ''' <summary>
    ''' Caps rows returned by SQL templates and rows kept per operation in operation-status.
    ''' </summary>
    Public Const MaximumRows As Integer = 100
    ''' <summary>
    ''' 256 KiB, applied to the result JSON, to each evidence file read and to the deserializer's
    ''' maximum length.
    ''' </summary>
    Public Const MaximumBytes As Integer = 262144
    ''' <summary>
    ''' Returns one row; Online is 1 only when the current database reports ONLINE status.
    ''' </summary>
    Private Const ConnectionSql As String = _
        "SELECT CONVERT(int,1) AS Reachable,CONVERT(int,CASE WHEN DATABASEPROPERTYEX(DB_NAME(),'Status')=N'ONLINE' THEN 1 ELSE 0 END) AS Online;"
    ''' <summary>
    ''' Returns one row per listed table; without VIEW DEFINITION permission the state is Unknown
    ''' and ColumnCount is NULL, so missing permission is never reported as a missing table.
    ''' </summary>
    Private Const SchemaSql As String = _
        "SELECT v.ObjectName," & _
        "CONVERT(bit,CASE WHEN HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION')=1 THEN 1 ELSE 0 END) AS MetadataVisibility," & _
        "CASE WHEN ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION'),0)<>1 THEN N'Unknown' WHEN OBJECT_ID(N'dbo.'+v.ObjectName,N'U') IS NULL THEN N'Missing' ELSE N'Present' END AS ObjectState," & _
        "CASE WHEN ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION'),0)<>1 THEN N'MetadataUnavailable' ELSE N'Observed' END AS Observation," & _
        "CASE WHEN ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION'),0)<>1 THEN NULL ELSE (SELECT COUNT(*) FROM sys.columns c WHERE c.object_id=OBJECT_ID(N'dbo.'+v.ObjectName,N'U')) END AS ColumnCount " & _
        "FROM (VALUES(N'TblItem'),(N'TblLabExternalRequest'),(N'TblMedicalServiceInvoiceState'),(N'TblSecurity')) v(ObjectName);"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing for any unrecognised id, including Nothing itself. Validate treats that as
    ''' DIAGNOSTIC_TEMPLATE_UNKNOWN. The hashed text is "VELRATO-NAMED-DIAGNOSTIC|1|20|100|262144|"
    ''' followed by the definition.
    ''' </summary>
    Public Shared Function TemplateHash(templateId As String) As String
        ' Selecting the definition by exact, case-sensitive id also acts as the allow-list of
        ' templates.
        Dim definition As String
        Select Case templateId
            Case "environment"
                definition = "environment:version,processBits,osVersion,clrVersion"
            Case "connection"
                definition = ConnectionSql
            Case "schema"
                definition = SchemaSql
            Case "operation-status"
                ' Operation-status has no SQL, so this descriptive string fixes its selector rules
                ' and field list into the hash; editing it changes the hash clients must send.
                definition = "operation-status:exclusive-exact-operationId-or-latest(verificationRequestId,affectedScreen,afterUtc,targetModuleVersionId):known-screen=FrmLabExternalRequest:SchemaVersion,OperationId,Sequence,OccurredUtc,Screen,Action,Outcome,ModuleVersionId,ModuleFileSha256?,FileVersion?:loadedModuleIdentity-background-sha256-mvid-version:no-data-not-success"
            Case Else
                Return Nothing
        End Select
        ' Every limit constant is part of the hashed text, so changing any limit changes all four
        ' template hashes at once.
        Using sha = SHA256.Create()
            Return ZaldaTorCommandVerifier.HexUpper(sha.ComputeHash(Encoding.UTF8.GetBytes(
                "VELRATO-NAMED-DIAGNOSTIC|" & TemplateVersion.ToString(Globalization.CultureInfo.InvariantCulture) & "|" &
                MaximumSeconds.ToString(Globalization.CultureInfo.InvariantCulture) & "|" &
                MaximumRows.ToString(Globalization.CultureInfo.InvariantCulture) & "|" &
                MaximumBytes.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & definition)))
        End Using
    End Function

    ''' <summary>
    ''' Lists the four templates with their current hashes so a caller can build payloads whose
    ''' templateHash matches Validate exactly.
    ''' </summary>
    Public Shared Function GetCapabilitiesJson() As String
        Dim templates As New List(Of Object)
        For Each templateId In {"environment", "connection", "schema", "operation-status"}
            templates.Add(New With {.templateId = templateId,
                                    .templateVersion = TemplateVersion,
                                    .templateHash = TemplateHash(templateId)})
        Next
        ' The bracketed name is needed because ReadOnly is a Visual Basic keyword;
        ' maximumExpiryMinutes advertises the same 20 that Validate enforces in minutes.
        Return New JavaScriptSerializer().Serialize(New With {
            .kind = CommandKind,
            .templates = templates,
            .maximumSeconds = MaximumSeconds,
            .maximumRows = MaximumRows,
            .maximumBytes = MaximumBytes,
            .requiresTargetDevice = True,
            .requiresFingerprintHash = True,
            .maximumExpiryMinutes = MaximumSeconds,
            .[readOnly] = True,
            .operationScreens = New String() {"FrmLabExternalRequest"},
            .operationSelectors = New String() {"operationId", "affectedScreen+afterUtc+targetModuleVersionId"}
        })
    End Function

    ''' <summary>
    ''' Returns Nothing when the ticket may run, otherwise the first failing reason code; the checks
    ''' run in a fixed order, so a ticket with several faults reports only the earliest.
    ''' </summary>
    Friend Shared Function Validate(context As ZaldaTorCommandHostContext,
                                    ticket As ZaldaTorCommandTicket,
                                    nowUtc As DateTime) As String
        If context Is Nothing OrElse ticket Is Nothing Then Return "DIAGNOSTIC_NO_CONTEXT"
        If ticket.Kind <> CommandKind OrElse ticket.CommandGuid = Guid.Empty OrElse ticket.CustomerId <= 0 Then
            Return "DIAGNOSTIC_INVALID_COMMAND"
        End If
        If Not ticket.TargetDeviceId.HasValue OrElse ticket.TargetDeviceId.Value <= 0 Then
            Return "DIAGNOSTIC_TARGET_REQUIRED"
        End If
        If ticket.Elevated Then Return "DIAGNOSTIC_ELEVATION_REFUSED"
        ' The expiry must lie strictly after now and no more than 20 minutes ahead: with now at
        ' 10:00, an expiry of 10:20 passes, while 10:00 and 10:21 are refused.
        If ticket.ExpiresUtc <= nowUtc OrElse ticket.ExpiresUtc > nowUtc.AddMinutes(MaximumSeconds) Then
            Return "DIAGNOSTIC_EXPIRY_REFUSED"
        End If
        ' The size check runs before parsing, so a payload over 4096 UTF-8 bytes is never
        ' deserialized.
        If Encoding.UTF8.GetByteCount(If(ticket.PayloadJson, "")) > 4096 Then Return "DIAGNOSTIC_PAYLOAD_TOO_LARGE"
        Dim payload = ZaldaTorCommandPayload.Parse(ticket.PayloadJson)
        Dim templateId = payload.StringValue("templateId")
        ' An absent or unknown templateId yields Nothing here, which covers both cases with one
        ' reason code.
        Dim expectedHash = TemplateHash(templateId)
        If expectedHash Is Nothing Then Return "DIAGNOSTIC_TEMPLATE_UNKNOWN"
        ' The stored value must be a boxed Integer equal to 1; a string "1" or a non-integer
        ' number is refused even where IntValue might convert it.
        If Not payload.RawDictionary().ContainsKey("templateVersion") OrElse Not TypeOf payload.RawDictionary()("templateVersion") Is Integer OrElse
            payload.IntValue("templateVersion", 0) <> TemplateVersion Then
            Return "DIAGNOSTIC_VERSION_MISMATCH"
        End If
        If Not String.Equals(expectedHash, payload.StringValue("templateHash"), StringComparison.Ordinal) Then Return "DIAGNOSTIC_HASH_MISMATCH"
        ' Keys not added to this set by the branches below cause DIAGNOSTIC_EXTRA_FIELD_REFUSED,
        ' so each selector accepts only its own fields.
        Dim allowed As New HashSet(Of String)(New String() {"templateId", "templateVersion", "templateHash", "targetFingerprintSha256"}, StringComparer.Ordinal)
        If templateId = "operation-status" Then
            allowed.Add("verificationRequestId")
            Dim verificationRequestId As Guid
            ' In the operationId form verificationRequestId is optional, but if present it must be
            ' 32 hex digits with no hyphens ("N" format) and non-empty.
            If payload.RawDictionary().ContainsKey("verificationRequestId") AndAlso
                (Not Guid.TryParseExact(payload.StringValue("verificationRequestId"), "N", verificationRequestId) OrElse
                 verificationRequestId = Guid.Empty) Then Return "DIAGNOSTIC_VERIFICATION_REQUIRED"
            ' Two selector modes: an exact operationId, or the screen, time and module triple that
            ' picks the latest matching operation.
            If payload.RawDictionary().ContainsKey("operationId") Then
                ' Exact identity is mutually exclusive with the bounded latest-outcome selector.
                If {"affectedScreen", "afterUtc", "targetModuleVersionId"}.Any(Function(key) payload.RawDictionary().ContainsKey(key)) Then
                    Return "DIAGNOSTIC_SELECTOR_MIXED"
                End If
                allowed.Add("operationId")
                Dim operationId As Guid
                ' A "D"-form or empty operation id is refused; only the 32-digit "N" form is
                ' accepted.
                If Not Guid.TryParseExact(payload.StringValue("operationId"), "N", operationId) OrElse
                    operationId = Guid.Empty Then Return "DIAGNOSTIC_OPERATION_REQUIRED"
            Else
                ' The selector is a closed, timezone-anchored and short window so command dispatch cannot
                ' become an unbounded historical-log or screen-specific evidence scan.
                If verificationRequestId = Guid.Empty Then Return "DIAGNOSTIC_VERIFICATION_REQUIRED"
                ' Each key is allowed before its emptiness check, so a missing key reports
                ' DIAGNOSTIC_OPERATION_REQUIRED rather than an extra-field error.
                For Each key In {"affectedScreen", "afterUtc", "targetModuleVersionId"}
                    allowed.Add(key)
                    If String.IsNullOrWhiteSpace(payload.StringValue(key)) Then Return "DIAGNOSTIC_OPERATION_REQUIRED"
                Next
                ' FrmLabExternalRequest is the only screen this selector accepts, matching
                ' operationScreens in the capabilities document.
                If payload.StringValue("affectedScreen") <> "FrmLabExternalRequest" Then Return "DIAGNOSTIC_SCREEN_UNKNOWN"
                Dim targetModule As Guid
                ' The target module id must be in hyphenated "D" form, which is how ReadOperation
                ' later parses and compares it.
                If Not Guid.TryParseExact(payload.StringValue("targetModuleVersionId"), "D", targetModule) OrElse
                    targetModule = Guid.Empty Then Return "DIAGNOSTIC_MODULE_REQUIRED"
                Dim afterText = payload.StringValue("afterUtc")
                Dim after As Date
                ' afterUtc must end in "Z", parse as UTC, and fall within the last seven days up
                ' to now; a value eight days old, one in the future, or one with a numeric offset
                ' is refused.
                If Not (afterText.EndsWith("Z", StringComparison.Ordinal) AndAlso
                        DateTime.TryParse(afterText, Globalization.CultureInfo.InvariantCulture,
                                          DateTimeStyles.RoundtripKind, after) AndAlso
                        after.Kind = DateTimeKind.Utc AndAlso after <= nowUtc) OrElse
                    after < nowUtc.AddDays(-7) Then Return "DIAGNOSTIC_TIME_RANGE_REFUSED"
            End If
        End If
        ' Checked after the branches have finished adding their allowed keys; even keys of the
        ' other selector mode count as extra.
        If payload.RawDictionary().Keys.Any(Function(key) Not allowed.Contains(key)) Then
            Return "DIAGNOSTIC_EXTRA_FIELD_REFUSED"
        End If
        ' The payload carries only a SHA-256 of the device fingerprint, so the raw fingerprint is
        ' compared by hashing the local one the same way.
        If String.IsNullOrWhiteSpace(context.DeviceFingerprint) Then Return "DIAGNOSTIC_IDENTITY_UNAVAILABLE"
        Dim actualFingerprint As String
        Using sha = SHA256.Create()
            actualFingerprint = ZaldaTorCommandVerifier.HexUpper(sha.ComputeHash(
                Encoding.UTF8.GetBytes(context.DeviceFingerprint)))
        End Using
        ' An ordinal comparison means the payload hash must use the same letter case that HexUpper
        ' produces.
        If Not String.Equals(actualFingerprint, payload.StringValue("targetFingerprintSha256"),
                             StringComparison.Ordinal) Then Return "DIAGNOSTIC_TARGET_MISMATCH"
        Return Nothing
    End Function

    ''' <summary>
    ''' Exceptions from claiming, parsing or executing are turned into DIAGNOSTIC_EXECUTION_FAILED
    ''' carrying only the exception type name, so no message text leaves the host.
    ''' </summary>
    Public Shared Function Execute(context As ZaldaTorCommandHostContext,
                                   ticket As ZaldaTorCommandTicket) As ZaldaTorCommandResult
        ' The ticket verifier runs first and Validate second; the claim is taken only after both
        ' pass, so a rejected ticket leaves no claim file behind.
        Dim failure = ZaldaTorCommandVerifier.Check(ticket, DateTime.UtcNow)
        If failure IsNot Nothing Then Return ZaldaTorCommandResult.Failure(failure, Nothing)
        failure = Validate(context, ticket, DateTime.UtcNow)
        If failure IsNot Nothing Then Return ZaldaTorCommandResult.Failure(failure, Nothing)
        Try
            Dim claimFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                           "Velrato Technology", ProgramAssemblyName, "Support", "diagnostic-claims")
            ' A second run of the same command guid finds its claim file and is refused, even if
            ' the first run later failed.
            If Not TryClaim(claimFolder, ticket, DateTime.UtcNow) Then
                Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_REPLAY_REFUSED", Nothing)
            End If
            Dim payload = ZaldaTorCommandPayload.Parse(ticket.PayloadJson)
            ' The payload is parsed again from the ticket, which Validate already accepted, so the
            ' selector values can be parsed with the exact-format calls in ReadOperation.
            Dim result = ExecuteTemplate(context, payload)
            RememberVerificationRequest(ticket, payload, result)
            Return result
        Catch ex As Exception
            Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_EXECUTION_FAILED", ex.GetType().Name)
        End Try
    End Function

    ''' <summary>
    ''' Records which ticket carried a verification request, only after a successful
    ''' operation-status run; errors are swallowed so recording can never change the returned
    ''' result.
    ''' </summary>
    Friend Shared Sub RememberVerificationRequest(ticket As ZaldaTorCommandTicket,
                                                  payload As ZaldaTorCommandPayload,
                                                  result As ZaldaTorCommandResult)
        Try
            If ticket Is Nothing OrElse payload Is Nothing OrElse result Is Nothing OrElse Not result.Succeeded Then Return
            If Not String.Equals(payload.StringValue("templateId"), "operation-status", StringComparison.Ordinal) Then Return
            ' Tickets without a positive id have nothing to link the request to and are skipped.
            If Not ticket.TicketId.HasValue OrElse ticket.TicketId.Value <= 0 Then Return
            Dim verificationRequestId As Guid
            ' In the exact-operationId mode verificationRequestId is optional, so a run without
            ' one records nothing.
            If Not Guid.TryParseExact(payload.StringValue("verificationRequestId"), "N", verificationRequestId) OrElse
                verificationRequestId = Guid.Empty Then Return
            ZaldaTorVerificationContext.Record(ticket.TicketId.Value, verificationRequestId, DateTime.UtcNow)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Outputs are assigned only on success; on False the ByRef arguments keep whatever values the
    ''' caller passed in.
    ''' </summary>
    Friend Shared Function TryGetLoadedIdentity(ByRef fileVersion As String,
                                                ByRef moduleVersionId As Guid,
                                                ByRef moduleSha256() As Byte) As Boolean
        Try
            ' Only the Program process reports its own loaded module identity.
            If Not IsProgramProcess OrElse Not EnsureLoadedIdentity() Then Return False
            Dim hash = Volatile.Read(LoadedHash)
            ' A SHA-256 in hex is 64 characters; any other length or a missing file version is
            ' treated as unknown identity.
            If String.IsNullOrEmpty(hash) OrElse hash.Length <> 64 OrElse String.IsNullOrEmpty(LoadedFileVersion) Then Return False
            Dim bytes(31) As Byte
            ' Each byte comes from two hex characters: bytes(3) is read from characters 6 and 7,
            ' so a hash starting "A1" gives 0xA1 as the first byte.
            For index = 0 To 31
                bytes(index) = Byte.Parse(hash.Substring(index * 2, 2),
                                          Globalization.NumberStyles.HexNumber,
                                          Globalization.CultureInfo.InvariantCulture)
            Next
            moduleVersionId = Guid.Parse(LoadedModuleId)
            moduleSha256 = bytes
            fileVersion = LoadedFileVersion
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when this command guid is claimed for the first time and False when a claim
    ''' already exists; other I/O failures are thrown to Execute.
    ''' </summary>
    Friend Shared Function TryClaim(folder As String,
                                    ticket As ZaldaTorCommandTicket,
                                    nowUtc As DateTime) As Boolean
        Directory.CreateDirectory(folder)
        ' Any junction or symbolic link anywhere on the path makes the claim fail rather than
        ' write through it.
        EnsureOrdinaryDirectory(folder)
        Dim existing = Directory.GetFiles(folder, "*.claim")
        ' The count covers every .claim file before pruning; past 4096 the claim throws, so
        ' Execute reports an execution failure.
        If existing.Length > 4096 Then Throw New IOException("Diagnostic claim capacity reached")
        For Each claimFile In existing
            ' Only files named as 32 lowercase hex digits plus .claim, the form written below, are
            ' eligible for pruning.
            If Not System.Text.RegularExpressions.Regex.IsMatch(Path.GetFileName(claimFile), "\A[0-9a-f]{32}\.claim\z") Then Continue For
            If (File.GetAttributes(claimFile) And FileAttributes.ReparsePoint) <> 0 Then Continue For
            ' Tickets expire within 20 minutes, so a claim kept for one day outlives every ticket
            ' it can guard.
            If File.GetLastWriteTimeUtc(claimFile) < nowUtc.AddDays(-1) Then File.Delete(claimFile)
        Next
        Dim claimPath = Path.Combine(folder, ticket.CommandGuid.ToString("N") & ".claim")
        Try
            ' CreateNew makes creation atomic: when two runs race with the same guid, only one
            ' creates the file.
            Using stream As New FileStream(claimPath, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                ' The claim stores the ticket expiry in round-trip "O" format; its content is not
                ' read back here, only the file's existence and write time matter.
                Dim bytes = Encoding.ASCII.GetBytes(ticket.ExpiresUtc.ToUniversalTime().ToString("O", Globalization.CultureInfo.InvariantCulture))
                stream.Write(bytes, 0, bytes.Length)
                ' Flushing to disk keeps the claim in place across a crash right after the run
                ' starts.
                stream.Flush(True)
            End Using
            Return True
        Catch ex As IOException
            ' An existing file after the failure means the guid was already claimed; any other I/O
            ' error is rethrown.
            If File.Exists(claimPath) Then Return False
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Walks from the folder up to the root through each Parent; the loop ends when Parent returns
    ''' Nothing at the root.
    ''' </summary>
    Private Shared Sub EnsureOrdinaryDirectory(folder As String)
        Dim item As New DirectoryInfo(folder)
        Do While item IsNot Nothing
            If (item.Attributes And FileAttributes.ReparsePoint) <> 0 Then
                Throw New IOException("Ordinary diagnostic directory required")
            End If
            item = item.Parent
        Loop
    End Sub

    ''' <summary>
    ''' Runs one template and wraps its rows in the result JSON; elapsed time and output size are
    ''' checked after the work, so an over-limit run still ends as a failure.
    ''' </summary>
    Friend Shared Function ExecuteTemplate(context As ZaldaTorCommandHostContext,
                                           payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        Dim watch = Stopwatch.StartNew()
        Dim rows As New List(Of Object)
        Dim templateId = payload.StringValue("templateId")
        Select Case templateId
            Case "environment"
                Dim version = If(context.ClientVersion, "")
                ' The client version is passed through only if it is 1 to 40 digits and dots;
                ' anything else becomes "unknown".
                If Not System.Text.RegularExpressions.Regex.IsMatch(version, "\A[0-9.]{1,40}\z") Then version = "unknown"
                ' processBits is pointer size times eight: 8 bytes gives 64, 4 gives 32.
                rows.Add(New With {.version = version,
                                  .processBits = IntPtr.Size * 8,
                                  .osVersion = Environment.OSVersion.Version.ToString(),
                                  .clrVersion = Environment.Version.ToString()})
            Case "connection", "schema"
                ' Passing Nothing asks the host for its default company connection; an empty
                ' result means no database is configured.
                Dim source = context.ResolveCompanyConnection(Nothing)
                If String.IsNullOrWhiteSpace(source) Then Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_COMPANY_UNAVAILABLE", Nothing)
                ' A 5 second connect timeout and read-only intent keep the probe short and
                ' read-only.
                Dim builder As New SqlConnectionStringBuilder(source) With {
                    .ConnectTimeout = 5,
                    .ApplicationName = "VelratoNamedDiagnosticV1",
                    .ApplicationIntent = ApplicationIntent.ReadOnly}
                ' One cancellable SQL session owns all queue time and execution, preventing aggregate timeout drift.
                Using cancellation As New CancellationTokenSource(TimeSpan.FromSeconds(MaximumSeconds))
                    Using connection As New SqlConnection(builder.ConnectionString)
                        ' The same token bounds opening, execution and reading, so the combined
                        ' time for all three is capped at 20 seconds.
                        connection.OpenAsync(cancellation.Token).GetAwaiter().GetResult()
                        Using command As New SqlCommand(If(templateId = "connection", ConnectionSql, SchemaSql), connection) With {
                            .CommandTimeout = MaximumSeconds}
                            ' SequentialAccess requires each row's columns to be read in order;
                            ' the loop below reads them by ascending index, which keeps that
                            ' order.
                            Using reader = command.ExecuteReaderAsync(CommandBehavior.SequentialAccess, cancellation.Token).GetAwaiter().GetResult()
                                ' Reading stops at 100 rows even if more remain; limitReached in
                                ' the result then becomes true.
                                Do While rows.Count < MaximumRows AndAlso reader.ReadAsync(cancellation.Token).GetAwaiter().GetResult()
                                    Dim row As New Dictionary(Of String, Object)(StringComparer.Ordinal)
                                    For i = 0 To reader.FieldCount - 1
                                        row.Add(reader.GetName(i), If(reader.IsDBNull(i), Nothing, reader.GetValue(i)))
                                    Next
                                    rows.Add(row)
                                Loop
                            End Using
                        End Using
                    End Using
                End Using
            Case "operation-status"
                ' ReadOperation throws on its own limits; Execute catches those as execution
                ' failures.
                rows = ReadOperation(context, payload, watch)
            Case Else
                Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_TEMPLATE_UNKNOWN", Nothing)
        End Select
        ' Checked after the template completes, so a run that finished late is still reported as a
        ' timeout.
        If watch.Elapsed.TotalSeconds > MaximumSeconds Then Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_TIMEOUT", Nothing)
        ' Only the last row, the operation's aggregate conclusion, is summarized.
        Dim outcomeText = ""
        Dim operationId = ""
        Dim outcomeObserved As Boolean = False
        Dim observedModuleVersionId = ""
        Dim recordedModuleFileSha256 = ""
        Dim recordedFileVersion = ""
        ' Rows come back sorted by Sequence, so the last row holds the highest sequence number.
        If templateId = "operation-status" AndAlso rows.Count > 0 Then
            Dim aggregate = DirectCast(rows(rows.Count - 1), Dictionary(Of String, Object))
            operationId = Convert.ToString(aggregate("OperationId"), Globalization.CultureInfo.InvariantCulture)
            Dim outcomes = {"NotStarted", "Running", "Succeeded", "RolledBack", "Unknown"}
            ' ReadOperation only keeps Outcome values from 0 to 4, so the index stays in range; an
            ' Outcome of 3 yields "RolledBack".
            outcomeText = outcomes(Convert.ToInt32(aggregate("Outcome"), Globalization.CultureInfo.InvariantCulture))
            ' Both optional fields must be present on the last row for the source identity to
            ' count as observed.
            outcomeObserved = aggregate.ContainsKey("ModuleFileSha256") AndAlso aggregate.ContainsKey("FileVersion")
            observedModuleVersionId = Convert.ToString(aggregate("ModuleVersionId"), Globalization.CultureInfo.InvariantCulture)
            If aggregate.ContainsKey("ModuleFileSha256") Then recordedModuleFileSha256 = Convert.ToString(aggregate("ModuleFileSha256"), Globalization.CultureInfo.InvariantCulture)
            If aggregate.ContainsKey("FileVersion") Then recordedFileVersion = Convert.ToString(aggregate("FileVersion"), Globalization.CultureInfo.InvariantCulture)
        End If
        Dim identityModuleVersionId As String = LoadedModuleId
        Dim identityFileVersion As String = LoadedFileVersion
        Dim identityModuleName As String = LoadedAssembly.GetName().Name
        ' May hash the assembly synchronously if the background task has not finished; other
        ' templates just report whatever LoadedHash holds.
        If templateId = "operation-status" AndAlso IsProgramProcess Then EnsureLoadedIdentity()
        Dim identityHash As String = Volatile.Read(LoadedHash)
        If templateId = "operation-status" AndAlso Not IsProgramProcess Then
            ' Outside the program process, identity comes from the program file index under the
            ' application root; a missing index gives an empty module id and null hash and
            ' version.
            Dim index = VelratoProgramFileIdentity.Read(context.ApplicationRoot)
            identityModuleName = ProgramAssemblyName
            identityModuleVersionId = If(index Is Nothing, "", index.ModuleVersionId.ToString("D"))
            identityHash = If(index Is Nothing, Nothing, index.Sha256)
            identityFileVersion = If(index Is Nothing, Nothing, index.FileVersion)
        End If
        ' Identity is reported as known only when hash, file version and module id are all
        ' non-empty.
        Dim identityKnown As Boolean = Not String.IsNullOrEmpty(identityHash) AndAlso Not String.IsNullOrEmpty(identityFileVersion) AndAlso Not String.IsNullOrEmpty(identityModuleVersionId)
        ' Operation status is a remediation postcondition: success and no data remain distinct observations.
        Dim json = New JavaScriptSerializer().Serialize(New With {
            .kind = CommandKind, .ok = True, .templateId = templateId,
            .templateVersion = TemplateVersion, .templateHash = TemplateHash(templateId),
            .rows = rows, .count = rows.Count, .limitReached = rows.Count = MaximumRows, .evidenceAvailable = rows.Count > 0,
            .selectedOperationId = operationId, .operationState = outcomeText, .sourceIdentityAvailable = outcomeObserved,
            .verificationRequestId = If(payload.StringValue("verificationRequestId"), ""),
            .moduleVersionId = observedModuleVersionId,
            .moduleSha256 = recordedModuleFileSha256, .fileVersion = recordedFileVersion,
            .sourceOrigin = If(rows.Count > 0 AndAlso templateId = "operation-status", "recorded-loaded-module", ""),
            .loadedModuleIdentityAvailable = identityKnown,
            .loadedModuleIdentity = New With {.moduleVersionId = identityModuleVersionId, .moduleSha256 = If(identityHash, ""),
                                 .fileVersion = If(identityFileVersion, ""), .assemblyName = identityModuleName},
            .verificationStatus = If(templateId = "operation-status",
                                 (If(rows.Count = 0, "no-data", "observed")), "not-applicable")
        })
        ' The size limit applies to the final JSON, so many large rows can fail the whole result
        ' even when under the row cap.
        If Encoding.UTF8.GetByteCount(json) > MaximumBytes Then Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_OUTPUT_LIMIT", Nothing)
        Return New ZaldaTorCommandResult With {.Succeeded = True, .ResultJson = json}
    End Function

    ''' <summary>
    ''' Scans rolling operation logs, groups valid entries by operation, and returns the chosen
    ''' operation's entries in Sequence order, or an empty list when nothing matches.
    ''' </summary>
    Private Shared Function ReadOperation(context As ZaldaTorCommandHostContext,
                                          payload As ZaldaTorCommandPayload,
                                          timer As Stopwatch) As List(Of Object)
        Dim hasOperationId = payload.RawDictionary().ContainsKey("operationId")
        ' Validate already guaranteed the format, so these exact parses do not fail for payloads
        ' that reached here.
        Dim expectedOperation As Guid = If(hasOperationId,
                                           Guid.ParseExact(payload.StringValue("operationId"), "N"),
                                           Guid.Empty)
        Dim targetModule As Guid = If(hasOperationId, Guid.Empty,
                                      Guid.ParseExact(payload.StringValue("targetModuleVersionId"), "D"))
        Dim after As Date = If(hasOperationId, Date.MinValue,
                               Date.Parse(payload.StringValue("afterUtc"),
                                          Globalization.CultureInfo.InvariantCulture,
                                          DateTimeStyles.RoundtripKind))
        Dim outcomesByOperation As New Dictionary(Of Guid, List(Of Dictionary(Of String, Object)))
        Dim latestByOperation As New Dictionary(Of Guid, Date)
        ' Bound expensive historical scans even when the identity window intentionally spans multiple log roots.
        Dim filesInspected = 0
        ' At most the first eight log roots are searched.
        For Each logRoot In context.UserLogRoots.Take(8)
            Dim folder = Path.Combine(logRoot, "OperationsV1")
            If Not Directory.Exists(folder) Then Continue For
            EnsureOrdinaryDirectory(folder)
            For Each filePath In Directory.EnumerateFiles(folder, "operations-*.json")
                filesInspected += 1
                ' Reaching the limit fails the whole diagnostic instead of returning a partial,
                ' possibly misleading selection.
                If filesInspected > 64 Then Throw New InvalidDataException("Diagnostic evidence scan limit reached")
                If timer.Elapsed.TotalSeconds > MaximumSeconds Then Throw New TimeoutException()
                If Not System.Text.RegularExpressions.Regex.IsMatch(Path.GetFileName(filePath), "\Aoperations-[0-9a-f]{32}\.json\z") Then Continue For
                ' Files over 256 KiB, last written more than seven days ago, or marked as reparse
                ' points are skipped without failing the scan.
                Dim file As New FileInfo(filePath)
                ' Skip oversized, old or reparse-point evidence files.
                If file.Length > MaximumBytes OrElse file.LastWriteTimeUtc < DateTime.UtcNow.AddDays(-7) OrElse
                    (file.Attributes And FileAttributes.ReparsePoint) <> 0 Then Continue For
                Dim serializer As New JavaScriptSerializer() With {
                    .MaxJsonLength = MaximumBytes
                }
                ' Deserialize the rolling JSON array boundedly rather than trusting appended bytes as valid.
                Dim entries = TryCast(serializer.DeserializeObject(ReadBoundedEvidence(filePath, timer)), Object())
                ' A file whose top level is not a JSON array is skipped.
                If entries Is Nothing Then Continue For
                For Each raw In entries
                    If timer.Elapsed.TotalSeconds > MaximumSeconds Then Throw New TimeoutException()
                    Dim value = TryCast(raw, Dictionary(Of String, Object))
                    If value Is Nothing OrElse Not value.ContainsKey("OperationId") Then Continue For
                    Dim parsedOperation As Guid
                    ' Any Guid format is accepted here, and the parsed value is compared, so
                    ' letter case and hyphens in the log do not matter.
                    If Not Guid.TryParse(Convert.ToString(value("OperationId"), Globalization.CultureInfo.InvariantCulture), parsedOperation) OrElse
                        parsedOperation = Guid.Empty OrElse (hasOperationId AndAlso parsedOperation <> expectedOperation) Then Continue For
                    Dim operation As New Dictionary(Of String, Object)()
                    For Each key In {"SchemaVersion", "OperationId", "Sequence", "OccurredUtc", "Screen", "Action", "Outcome", "ModuleVersionId"}
                        ' A matching entry lacking any required field fails the whole diagnostic
                        ' instead of being silently dropped.
                        If Not value.ContainsKey(key) Then Throw New InvalidDataException("Incomplete operation evidence")
                        operation.Add(key, value(key))
                    Next
                    Dim screen = Convert.ToString(operation("Screen"), Globalization.CultureInfo.InvariantCulture)
                    ' A screen name must start with a letter and hold at most 101 letters, digits
                    ' or underscores; anything else is treated as corrupt evidence.
                    If Not System.Text.RegularExpressions.Regex.IsMatch(screen, "\A[A-Za-z][A-Za-z0-9_]{0,100}\z") Then Throw New InvalidDataException("Invalid screen identifier")
                    Dim moduleVersionId As Guid, occurredUtc As Date
                    If Not Guid.TryParse(Convert.ToString(operation("ModuleVersionId"), Globalization.CultureInfo.InvariantCulture), moduleVersionId) OrElse
                        Not Date.TryParse(Convert.ToString(operation("OccurredUtc"), Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, occurredUtc) Then Throw New InvalidDataException("Invalid operation identity")
                    ' Times are normalized to UTC before the seven-day window and the afterUtc
                    ' bound are compared.
                    occurredUtc = occurredUtc.ToUniversalTime()
                    If occurredUtc > DateTime.UtcNow OrElse occurredUtc < DateTime.UtcNow.AddDays(-7) Then Continue For
                    ' In selector mode an entry must match screen, module and time all at once; in
                    ' exact mode only the operation id filter above applies.
                    If Not hasOperationId AndAlso (screen <> payload.StringValue("affectedScreen") OrElse
                        moduleVersionId <> targetModule OrElse occurredUtc < after) Then Continue For
                    Dim schema = Convert.ToInt32(operation("SchemaVersion"), Globalization.CultureInfo.InvariantCulture)
                    Dim action = Convert.ToInt32(operation("Action"), Globalization.CultureInfo.InvariantCulture)
                    Dim outcome = Convert.ToInt32(operation("Outcome"), Globalization.CultureInfo.InvariantCulture)
                    Dim eventSequence = Convert.ToInt32(operation("Sequence"), Globalization.CultureInfo.InvariantCulture)
                    ' Schema 1, action and outcome from 0 to 4, and a sequence of at least 1 are
                    ' required; the outcome range is what keeps the outcome text lookup in
                    ' ExecuteTemplate in bounds.
                    If Not (schema = 1 AndAlso action >= 0 AndAlso action <= 4 AndAlso
                        outcome >= 0 AndAlso outcome <= 4) OrElse eventSequence < 1 Then Throw New InvalidDataException("Invalid operation state")
                    ' Fields are rewritten in canonical forms so the JSON output does not depend
                    ' on how the log formatted them.
                    operation("OperationId") = parsedOperation.ToString("N")
                    operation("ModuleVersionId") = moduleVersionId.ToString("D")
                    operation("OccurredUtc") = occurredUtc.ToString("O", Globalization.CultureInfo.InvariantCulture)
                    operation("Screen") = screen
                    operation("SchemaVersion") = schema
                    operation("Action") = action
                    operation("Outcome") = outcome
                    operation("Sequence") = eventSequence
                    ' Optional fields are copied only when well formed; a malformed hash or
                    ' version is dropped without failing the entry.
                    If value.ContainsKey("ModuleFileSha256") AndAlso
                        System.Text.RegularExpressions.Regex.IsMatch(Convert.ToString(value("ModuleFileSha256"), Globalization.CultureInfo.InvariantCulture), "\A[A-Fa-f0-9]{64}\z") Then
                        operation("ModuleFileSha256") = Convert.ToString(value("ModuleFileSha256"), Globalization.CultureInfo.InvariantCulture).ToUpperInvariant()
                    End If
                    If value.ContainsKey("FileVersion") AndAlso
                        System.Text.RegularExpressions.Regex.IsMatch(Convert.ToString(value("FileVersion"), Globalization.CultureInfo.InvariantCulture), "\A[0-9.]{1,40}\z") Then
                        operation("FileVersion") = Convert.ToString(value("FileVersion"), Globalization.CultureInfo.InvariantCulture)
                    End If
                    ' The first entry of each operation seeds both the entry list and its latest
                    ' time.
                    If Not outcomesByOperation.ContainsKey(parsedOperation) Then
                        outcomesByOperation.Add(parsedOperation, New List(Of Dictionary(Of String, Object)))
                        latestByOperation.Add(parsedOperation, occurredUtc)
                    End If
                    outcomesByOperation(parsedOperation).Add(operation)
                    ' On the 101st entry the list is sorted by Sequence descending and cut to 100,
                    ' dropping the lowest sequence, so memory per operation stays bounded.
                    If outcomesByOperation(parsedOperation).Count > MaximumRows Then
                        outcomesByOperation(parsedOperation) = outcomesByOperation(parsedOperation) _
                            .OrderByDescending(Function(entry) Convert.ToInt32(entry("Sequence"), Globalization.CultureInfo.InvariantCulture)) _
                            .Take(MaximumRows).ToList()
                    End If
                    If occurredUtc > latestByOperation(parsedOperation) Then latestByOperation(parsedOperation) = occurredUtc
                Next
            Next
        Next
        If outcomesByOperation.Count = 0 Then Return New List(Of Object)
        ' The operation with the most recent entry wins; a tie is broken by the smallest Guid so
        ' the choice is deterministic.
        Dim selectedOperation = latestByOperation _
            .OrderByDescending(Function(pair) pair.Value) _
            .ThenBy(Function(pair) pair.Key) _
            .First().Key
        ' Preserve causally ordered evidence for one operation; rows[last] is its strongest known conclusion.
        Return outcomesByOperation(selectedOperation).OrderBy(Function(entry) Convert.ToInt32(entry("Sequence"), Globalization.CultureInfo.InvariantCulture)).Select(Function(entry) CObj(entry)).ToList()
    End Function

    ''' <summary>
    ''' Returns the whole file as text, or throws when it exceeds 256 KiB or the time budget runs
    ''' out.
    ''' </summary>
    Private Shared Function ReadBoundedEvidence(file As String, timer As Stopwatch) As String
        ' Write and delete sharing let the logging process keep appending to or replacing the file
        ' while it is read.
        Using entries As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Write Or FileShare.Delete)
            Using bounded As New MemoryStream()
                Dim buffer(4095) As Byte
                Do
                    If timer.Elapsed.TotalSeconds > MaximumSeconds Then Throw New TimeoutException()
                    Dim n = entries.Read(buffer, 0, buffer.Length)
                    If n = 0 Then Exit Do
                    ' Checked before each write, so the buffer never holds more than 256 KiB even
                    ' when the file grows during the read.
                    If bounded.Length + n > MaximumBytes Then Throw New InvalidDataException("Diagnostic input size limit reached")
                    bounded.Write(buffer, 0, n)
                Loop
                ' TrimStart removes a leading byte-order mark character (U+FEFF) that would
                ' otherwise break JSON parsing.
                Return Encoding.UTF8.GetString(bounded.ToArray()).TrimStart(ChrW(65279))
            End Using
        End Using
    End Function

End Class
