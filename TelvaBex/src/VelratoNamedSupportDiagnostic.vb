' Runs read-only support diagnostics that arrive as signed command tickets and returns their
' results as JSON. Execute is the entry point: it passes the ticket through
' ZaldaTorCommandVerifier.Check, then Validate, then a one-time claim file, then ExecuteTemplate,
' and finally records successful operation-status runs. Each of the four templates is pinned by a
' SHA-256 hash over the shared limits and the template's text or SQL, so a caller must echo the
' exact hash from GetCapabilitiesJson. The operation-status template reads JSON evidence files
' from the user log roots, picks one operation and reports the loaded module identity next to it.
' The static constructor starts hashing the loaded assembly file in the background, and later
' callers wait for or retry that work under a lock.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Globalization.CultureInfo
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web.Script.Serialization

''' <summary>
''' Only shared members are used; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class VelratoNamedSupportDiagnostic
    ''' <summary>
    ''' Ticket kind that Validate requires, and that is echoed in every capabilities and result
    ''' document.
    ''' </summary>
    Public Const CommandKind As String = "diagnostic-readonly"
    ''' <summary>
    ''' Both the hash input and Validate's templateVersion check use this value, so raising it
    ''' changes all four template hashes.
    ''' </summary>
    Public Const TemplateVersion As Integer = 1
    ''' <summary>
    ''' Used as seconds for hashing, SQL and file-scan time limits, but Validate also uses it as the
    ''' maximum expiry window in minutes.
    ''' </summary>
    Public Const MaximumSeconds As Integer = 20
    ''' <summary>
    ''' Cap on rows returned by the SQL templates and on rows kept per operation in ReadOperation.
    ''' </summary>
    Public Const MaximumRows As Integer = 100
    ''' <summary>
    ''' 256 KiB limit applied to each evidence file, to the JSON deserializer and to the final
    ''' result JSON.
    ''' </summary>
    Public Const MaximumBytes As Integer = 262144
    ''' <summary>
    ''' Always returns one row: Reachable is the constant 1 and Online is 1 only when the current
    ''' database status is ONLINE.
    ''' </summary>
    Private Const ConnectionSql As String =
        "SELECT CONVERT(int,1) AS Reachable," &
        "CONVERT(int,CASE WHEN DATABASEPROPERTYEX(DB_NAME(),'Status')=N'ONLINE' THEN 1 ELSE 0 END) AS Online;"
    ''' <summary>
    ''' Returns one row for each of the four fixed dbo table names. Without database VIEW DEFINITION
    ''' permission every row reads Unknown/MetadataUnavailable with a NULL ColumnCount instead of a
    ''' false Missing. Editing this text changes the schema template hash.
    ''' </summary>
    Private Const SchemaSql As String =
        "SELECT v.ObjectName," &
        "CONVERT(bit,CASE WHEN HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION')=1 THEN 1 ELSE 0 END) AS MetadataVisibility," &
        "CASE WHEN ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION'),0)<>1 THEN N'Unknown' " &
        "WHEN OBJECT_ID(N'dbo.'+v.ObjectName,N'U') IS NULL THEN N'Missing' ELSE N'Present' END AS ObjectState," &
        "CASE WHEN ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION'),0)<>1 THEN N'MetadataUnavailable' " &
        "ELSE N'Observed' END AS Observation," &
        "CASE WHEN ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION'),0)<>1 THEN NULL ELSE " &
        "(SELECT COUNT(*) FROM sys.columns c WHERE c.object_id=OBJECT_ID(N'dbo.'+v.ObjectName,N'U')) END AS ColumnCount " &
        "FROM (VALUES(N'TblItem'),(N'TblLabExternalRequest'),(N'TblMedicalServiceInvoiceState'),(N'TblSecurity')) " &
        "v(ObjectName);"
    ''' <summary>
    ''' The assembly that contains this class; its name decides IsProgramProcess and its file is the
    ''' one PrepareLoadedIdentityCore hashes.
    ''' </summary>
    Private Shared ReadOnly LoadedAssembly As Assembly = GetType(VelratoNamedSupportDiagnostic).Assembly
    ''' <summary>
    ''' MVID of the in-memory manifest module in "D" format, later compared against the file on disk
    ''' before the hash is accepted.
    ''' </summary>
    Private Shared ReadOnly LoadedModuleId As String = LoadedAssembly.ManifestModule.ModuleVersionId.ToString("D")
    ''' <summary>
    ''' Null when the assembly has no AssemblyFileVersionAttribute, which makes TryGetLoadedIdentity
    ''' return False.
    ''' </summary>
    Private Shared ReadOnly LoadedFileVersion As String = LoadedAssembly.GetCustomAttributes(
        GetType(AssemblyFileVersionAttribute), False).Cast(Of AssemblyFileVersionAttribute)().Select(
        Function(value) value.Version).FirstOrDefault()
    ''' <summary>
    ''' Stays Nothing until a hash completes. It is written once through Volatile.Write and read
    ''' through Volatile.Read, because the background work item and request threads share it.
    ''' </summary>
    Private Shared LoadedHash As String = Nothing
    Private Const ProgramAssemblyName As String = "TelvaBex"
    ''' <summary>
    ''' True only when this class is loaded from the assembly named TelvaBex. Otherwise program
    ''' identity is read from the application folder instead.
    ''' </summary>
    Private Shared ReadOnly IsProgramProcess As Boolean =
        String.Equals(LoadedAssembly.GetName().Name, ProgramAssemblyName, StringComparison.OrdinalIgnoreCase)
    ''' <summary>
    ''' Serialises PrepareLoadedIdentityCore so the file is hashed by at most one thread at a time.
    ''' </summary>
    Private Shared ReadOnly IdentityLock As New Object()
    ''' <summary>
    ''' Hashing starts on the thread pool when the type initialises, so the first operation-status
    ''' request usually finds the hash ready.
    ''' </summary>
    Shared Sub New()
        ThreadPool.QueueUserWorkItem(AddressOf PrepareLoadedIdentity)
    End Sub

    ''' <summary>
    ''' Computes the hash on the caller's thread if it is not ready yet, blocking on the lock while
    ''' a background run finishes. Returns whether a hash exists afterwards, so a failed attempt can
    ''' be retried on the next call.
    ''' </summary>
    Private Shared Function EnsureLoadedIdentity() As Boolean
        If Volatile.Read(LoadedHash) Is Nothing Then
            PrepareLoadedIdentity(Nothing)
        End If
        Return Volatile.Read(LoadedHash) IsNot Nothing
    End Function

    ''' <summary>
    ''' Double-checked: the second read under the lock skips the work when another thread already
    ''' stored the hash while this one waited.
    ''' </summary>
    Private Shared Sub PrepareLoadedIdentity(unused As Object)
        SyncLock IdentityLock
            If Volatile.Read(LoadedHash) Is Nothing Then
                PrepareLoadedIdentityCore()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Streams the assembly file through SHA-256. Any early return or swallowed exception leaves
    ''' LoadedHash as Nothing instead of storing a partial or unverified value.
    ''' </summary>
    Private Shared Sub PrepareLoadedIdentityCore()
        Try
            Dim timer As Stopwatch = Stopwatch.StartNew()
            Using stream As FileStream = New FileStream(
                LoadedAssembly.Location, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using digest As SHA256 = SHA256.Create()
                    ' Files over 64 MiB are not hashed at all.
                    If stream.Length > 67108864 Then
                        Return
                    End If
                    Dim buffer(65535) As Byte
                    Do
                        ' The 20-second limit is checked before every 64 KiB read, so a slow disk
                        ' abandons the hash.
                        If timer.Elapsed.TotalSeconds > MaximumSeconds Then
                            Return
                        End If
                        Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                        If count = 0 Then
                            Exit Do
                        End If
                        digest.TransformBlock(buffer, 0, count, buffer, 0)
                    Loop
                    digest.TransformFinalBlock(New Byte() {}, 0, 0)
                    ' Loads the same path reflection-only and compares its MVID with the loaded
                    ' module's. A file replaced on disk after load therefore yields no hash
                    ' instead of the hash of a different build.
                    If Assembly.ReflectionOnlyLoadFrom(LoadedAssembly.Location).
                        ManifestModule.ModuleVersionId.ToString("D") <> LoadedModuleId OrElse
                        timer.Elapsed.TotalSeconds > MaximumSeconds Then
                        Return
                    End If
                    Volatile.Write(LoadedHash, ZaldaTorCommandVerifier.HexUpper(digest.Hash))
                End Using
            End Using
        Catch
        End Try
    End Sub

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing for unknown ids, which Validate reports as DIAGNOSTIC_TEMPLATE_UNKNOWN. The
    ''' hashed text is "VELRATO-NAMED-DIAGNOSTIC|1|20|100|262144|" followed by the material, so
    ''' changing any limit or SQL changes the hash.
    ''' </summary>
    Public Shared Function TemplateHash(templateId As String) As String
        Dim material As String
        Select Case templateId
            Case "environment"
                material = "environment:version,processBits,osVersion,clrVersion"
            Case "connection"
                material = ConnectionSql
            Case "schema"
                material = SchemaSql
            Case "operation-status"
                ' This text stands in for the operation-status behaviour, so changing what
                ' ReadOperation selects or returns without editing it leaves the old hash valid.
                material = "operation-status:exclusive-exact-operationId-or-latest(verificationRequestId,affectedScreen,afterUtc,targetModuleVersionId):known-screen=FrmLabExternalRequest:SchemaVersion,OperationId,Sequence,OccurredUtc,Screen,Action,Outcome,ModuleVersionId,ModuleFileSha256?,FileVersion?:loadedModuleIdentity-background-sha256-mvid-version:no-data-not-success"
            Case Else
                Return Nothing
        End Select
        Using digest As SHA256 = SHA256.Create()
            Return ZaldaTorCommandVerifier.HexUpper(digest.ComputeHash(Encoding.UTF8.GetBytes(
                $"VELRATO-NAMED-DIAGNOSTIC|{TemplateVersion}|{MaximumSeconds}|{MaximumRows}|{MaximumBytes}|{material}")))
        End Using
    End Function

    ''' <summary>
    ''' Lists the four template ids with their current version and hash, plus the limits and
    ''' selectors that Validate enforces, for callers building tickets.
    ''' </summary>
    Public Shared Function GetCapabilitiesJson() As String
        Dim templates As New List(Of Object)()
        For Each id As String In {"environment", "connection", "schema", "operation-status"}
            templates.Add(New With {.templateId = id, .templateVersion = TemplateVersion, .templateHash = TemplateHash(id)})
        Next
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
            .operationSelectors = New String() {"operationId", "affectedScreen+afterUtc+targetModuleVersionId"}})
    End Function

    ''' <summary>
    ''' Returns Nothing when the ticket may run, otherwise the first refusal code. Checks run from
    ''' cheap ticket fields, to payload shape, to the device fingerprint hash last.
    ''' </summary>
    Friend Shared Function Validate(context As ZaldaTorCommandHostContext, ticket As ZaldaTorCommandTicket,
                                    nowUtc As DateTime) As String
        If context Is Nothing OrElse ticket Is Nothing Then
            Return "DIAGNOSTIC_NO_CONTEXT"
        End If
        If ticket.Kind <> CommandKind OrElse ticket.CommandGuid = Guid.Empty OrElse ticket.CustomerId <= 0 Then
            Return "DIAGNOSTIC_INVALID_COMMAND"
        End If
        If Not ticket.TargetDeviceId.HasValue OrElse ticket.TargetDeviceId.Value <= 0 Then
            Return "DIAGNOSTIC_TARGET_REQUIRED"
        End If
        If ticket.Elevated Then
            Return "DIAGNOSTIC_ELEVATION_REFUSED"
        End If
        ' Expiry must be in the future and no more than 20 minutes ahead of nowUtc; a ticket
        ' expiring 21 minutes out is refused.
        If ticket.ExpiresUtc <= nowUtc OrElse
            ticket.ExpiresUtc > nowUtc.AddMinutes(MaximumSeconds) Then
            Return "DIAGNOSTIC_EXPIRY_REFUSED"
        End If
        ' A null payload counts as empty; more than 4096 UTF-8 bytes is refused before parsing.
        If Encoding.UTF8.GetByteCount(If(ticket.PayloadJson, "")) > 4096 Then
            Return "DIAGNOSTIC_PAYLOAD_TOO_LARGE"
        End If
        Dim payload As ZaldaTorCommandPayload = ZaldaTorCommandPayload.Parse(ticket.PayloadJson)
        Dim templateId As String = payload.StringValue("templateId")
        Dim expectedTemplateHash As String = TemplateHash(templateId)
        If expectedTemplateHash Is Nothing Then
            Return "DIAGNOSTIC_TEMPLATE_UNKNOWN"
        End If
        ' The raw value must already be an Integer, so a quoted "1" fails even though IntValue
        ' might convert it.
        If Not payload.RawDictionary().ContainsKey("templateVersion") OrElse
           Not TypeOf payload.RawDictionary()("templateVersion") Is Integer Then
            Return "DIAGNOSTIC_VERSION_MISMATCH"
        End If
        If payload.IntValue("templateVersion", 0) <> TemplateVersion Then
            Return "DIAGNOSTIC_VERSION_MISMATCH"
        End If
        ' Ordinal comparison, so the caller must send the hash in exactly the form TemplateHash
        ' produces, including letter case.
        If Not String.Equals(expectedTemplateHash, payload.StringValue("templateHash"), StringComparison.Ordinal) Then
            Return "DIAGNOSTIC_HASH_MISMATCH"
        End If
        Dim allowed As New HashSet(Of String)(New String() {
            "templateId", "templateVersion", "templateHash", "targetFingerprintSha256"},
            StringComparer.Ordinal)
        If templateId = "operation-status" Then
            allowed.Add("verificationRequestId")
            Dim verificationRequestId As Guid
            ' verificationRequestId is optional with an operationId selector, but when present it
            ' must be a non-empty GUID in 32-digit "N" form.
            If payload.RawDictionary().ContainsKey("verificationRequestId") Then
                If Not Guid.TryParseExact(payload.StringValue("verificationRequestId"), "N", verificationRequestId) OrElse
                   verificationRequestId = Guid.Empty Then
                    Return "DIAGNOSTIC_VERIFICATION_REQUIRED"
                End If
            End If
            ' Two mutually exclusive selectors: an exact operationId, or the
            ' affectedScreen+afterUtc+targetModuleVersionId triple, which also requires
            ' verificationRequestId.
            If payload.RawDictionary().ContainsKey("operationId") Then
                If (New String() {"affectedScreen", "afterUtc", "targetModuleVersionId"}).Any(
                    Function(key) payload.RawDictionary().ContainsKey(key)) Then
                    Return "DIAGNOSTIC_SELECTOR_MIXED"
                End If
                allowed.Add("operationId")
                Dim operationId As Guid
                If Not Guid.TryParseExact(payload.StringValue("operationId"), "N", operationId) OrElse
                   operationId = Guid.Empty Then
                    Return "DIAGNOSTIC_OPERATION_REQUIRED"
                End If
            Else
                ' verificationRequestId is still Guid.Empty here when the key was absent, so the
                ' triple selector cannot run without it.
                If verificationRequestId = Guid.Empty Then
                    Return "DIAGNOSTIC_VERIFICATION_REQUIRED"
                End If
                ' Keys are added to the allow-list before the blank check, so a blank value
                ' reports DIAGNOSTIC_OPERATION_REQUIRED rather than an extra-field refusal.
                For Each key As String In {"affectedScreen", "afterUtc", "targetModuleVersionId"}
                    allowed.Add(key)
                    If String.IsNullOrWhiteSpace(payload.StringValue(key)) Then
                        Return "DIAGNOSTIC_OPERATION_REQUIRED"
                    End If
                Next
                If Not String.Equals(payload.StringValue("affectedScreen"), "FrmLabExternalRequest",
                                        StringComparison.Ordinal) Then
                    Return "DIAGNOSTIC_SCREEN_UNKNOWN"
                End If
                Dim moduleVersionId As Guid
                ' Unlike operationId, the module id must use the hyphenated "D" form.
                If Not Guid.TryParseExact(payload.StringValue("targetModuleVersionId"), "D", moduleVersionId) OrElse
                   moduleVersionId = Guid.Empty Then
                    Return "DIAGNOSTIC_MODULE_REQUIRED"
                End If
                Dim afterText As String = payload.StringValue("afterUtc")
                Dim afterUtc As DateTime
                ' afterUtc must end in Z and parse to a UTC kind within the last 7 days; a value
                ' eight days before nowUtc, or one second after it, is refused.
                If Not afterText.EndsWith("Z", StringComparison.Ordinal) OrElse
                   Not DateTime.TryParse(
                    afterText, InvariantCulture, DateTimeStyles.RoundtripKind, afterUtc) OrElse
                   afterUtc.Kind <> DateTimeKind.Utc OrElse
                   afterUtc > nowUtc OrElse afterUtc < nowUtc.AddDays(-7) Then
                    Return "DIAGNOSTIC_TIME_RANGE_REFUSED"
                End If
            End If
        End If
        ' Runs after the per-template keys are added, so operationId sent with a non-operation
        ' template is refused here.
        If payload.RawDictionary().Keys.Any(Function(key) Not allowed.Contains(key)) Then
            Return "DIAGNOSTIC_EXTRA_FIELD_REFUSED"
        End If
        If String.IsNullOrWhiteSpace(context.DeviceFingerprint) Then
            Return "DIAGNOSTIC_IDENTITY_UNAVAILABLE"
        End If
        ' The payload must carry the SHA-256 of this device's fingerprint string, formatted by
        ' HexUpper, which binds the ticket to one machine.
        Dim fingerprint As String
        Using sha As SHA256 = SHA256.Create()
            fingerprint = ZaldaTorCommandVerifier.HexUpper(sha.ComputeHash(Encoding.UTF8.GetBytes(context.DeviceFingerprint)))
        End Using
        If Not String.Equals(fingerprint, payload.StringValue("targetFingerprintSha256"), StringComparison.Ordinal) Then
            Return "DIAGNOSTIC_TARGET_MISMATCH"
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The order matters: the claim file is written only after both checks pass, so a rejected
    ''' ticket never uses up its command id. Exceptions after the checks become
    ''' DIAGNOSTIC_EXECUTION_FAILED carrying only the exception type name.
    ''' </summary>
    Public Shared Function Execute(context As ZaldaTorCommandHostContext,
                                   ticket As ZaldaTorCommandTicket) As ZaldaTorCommandResult
        Dim reason As String = ZaldaTorCommandVerifier.Check(ticket, DateTime.UtcNow)
        If reason IsNot Nothing Then Return ZaldaTorCommandResult.Failure(reason, Nothing)
        reason = Validate(context, ticket, DateTime.UtcNow)
        If reason IsNot Nothing Then Return ZaldaTorCommandResult.Failure(reason, Nothing)
        Try
            ' One shared claim folder under the common application data folder, so a command id is
            ' run at most once per machine within the claim retention window.
            Dim claimFolder As String = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                "Velrato Technology", ProgramAssemblyName, "Support", "diagnostic-claims")
            If Not TryClaim(claimFolder, ticket, DateTime.UtcNow) Then
                Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_REPLAY_REFUSED", Nothing)
            End If
            Dim payload As ZaldaTorCommandPayload = ZaldaTorCommandPayload.Parse(ticket.PayloadJson)
            Dim result As ZaldaTorCommandResult = ExecuteTemplate(context, payload)
            ' Called with the result whatever its outcome; the method itself ignores failures.
            RememberVerificationRequest(ticket, payload, result)
            Return result
        Catch ex As Exception
            Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_EXECUTION_FAILED", ex.GetType().Name)
        End Try
    End Function

    ''' <summary>
    ''' Records the ticket against its verification request only for a successful operation-status
    ''' result with a positive TicketId and a valid "N" GUID. Exceptions are swallowed so recording
    ''' cannot change the result already produced.
    ''' </summary>
    Friend Shared Sub RememberVerificationRequest(ticket As ZaldaTorCommandTicket,
                                                  payload As ZaldaTorCommandPayload,
                                                  result As ZaldaTorCommandResult)
        Try
            If ticket Is Nothing OrElse payload Is Nothing OrElse
                result Is Nothing OrElse Not result.Succeeded Then Return
            If Not String.Equals(payload.StringValue("templateId"), "operation-status",
                                 StringComparison.Ordinal) Then Return
            If Not ticket.TicketId.HasValue OrElse ticket.TicketId.Value <= 0 Then Return
            Dim verificationRequestId As Guid
            If Not Guid.TryParseExact(
                payload.StringValue("verificationRequestId"), "N", verificationRequestId) OrElse
                verificationRequestId = Guid.Empty Then Return
            ZaldaTorVerificationContext.Record(ticket.TicketId.Value, verificationRequestId, DateTime.UtcNow)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only works inside the program's own process and only once a verified hash exists. It
    ''' converts the 64 hex characters into 32 bytes, e.g. "AB" at position 0 becomes
    ''' bytes(0)=&amp;HAB. The ByRef outputs are set only when it returns True.
    ''' </summary>
    Friend Shared Function TryGetLoadedIdentity(ByRef fileVersion As String,
                                               ByRef moduleVersionId As Guid,
                                               ByRef moduleSha256 As Byte()) As Boolean
        Try
            If Not IsProgramProcess OrElse Not EnsureLoadedIdentity() Then Return False
            Dim hash As String = Volatile.Read(LoadedHash)
            If String.IsNullOrEmpty(hash) OrElse hash.Length <> 64 OrElse
                String.IsNullOrEmpty(LoadedFileVersion) Then
                Return False
            End If
            Dim bytes(31) As Byte
            For i As Integer = 0 To 31
                bytes(i) = Byte.Parse(hash.Substring(i * 2, 2), NumberStyles.HexNumber, InvariantCulture)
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
    ''' Returns False when a claim for this CommandGuid already exists. Other IO errors propagate so
    ''' Execute reports them as execution failures instead of running the command.
    ''' </summary>
    Friend Shared Function TryClaim(folder As String, ticket As ZaldaTorCommandTicket, nowUtc As DateTime) As Boolean
        Directory.CreateDirectory(folder)
        EnsureOrdinaryDirectory(folder)
        Dim files() As String = Directory.GetFiles(folder, "*.claim")
        ' All .claim files are counted, stale or not; more than 4096 aborts the claim.
        If files.Length > 4096 Then Throw New IOException("Diagnostic claim capacity reached")
        For Each claimFile As String In files
            ' Only files named like a 32-hex-digit claim, not reparse points, and last written
            ' over a day ago are pruned, so a replay is refused for at least one day.
            If Regex.IsMatch(Path.GetFileName(claimFile), "\A[0-9a-f]{32}\.claim\z") AndAlso
               (File.GetAttributes(claimFile) And FileAttributes.ReparsePoint) = 0 AndAlso
               File.GetLastWriteTimeUtc(claimFile) < nowUtc.AddDays(-1) Then File.Delete(claimFile)
        Next
        Dim claimPath As String = Path.Combine(folder, ticket.CommandGuid.ToString("N") & ".claim")
        Try
            ' CreateNew makes the existence check and the write one atomic step, so two concurrent
            ' runs of the same ticket cannot both succeed.
            Using stream As New FileStream(claimPath, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                Dim value As Byte() = Encoding.ASCII.GetBytes(
                    ticket.ExpiresUtc.ToUniversalTime().ToString("O", InvariantCulture))
                stream.Write(value, 0, value.Length)
                stream.Flush(True)
            End Using
            Return True
        Catch ex As IOException
            ' Any IOException while the file exists, including a lost creation race, is treated as
            ' a replay.
            If File.Exists(claimPath) Then Return False
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Walks from the folder up to the volume root and throws if any level is a reparse point, so
    ''' claims and evidence are never read through a link.
    ''' </summary>
    Private Shared Sub EnsureOrdinaryDirectory(folder As String)
        Dim item As New DirectoryInfo(folder)
        Do Until item Is Nothing
            If (item.Attributes And FileAttributes.ReparsePoint) <> 0 Then
                Throw New IOException("Ordinary diagnostic directory required")
            End If
            item = item.Parent
        Loop
    End Sub

    ''' <summary>
    ''' Builds the template rows, then wraps them with operation details and the loaded module
    ''' identity. The 20-second limit is checked once after the rows are read, and the 256 KiB
    ''' output limit at the end.
    ''' </summary>
    Friend Shared Function ExecuteTemplate(context As ZaldaTorCommandHostContext,
                                           payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        Dim timer As Stopwatch = Stopwatch.StartNew()
        Dim rows As New List(Of Object)()
        Select Case payload.StringValue("templateId")
            Case "environment"
                Dim clientVersion As String = If(context.ClientVersion, "")
                ' Client version text is reported only if it is 1–40 digits and dots; anything
                ' else becomes "unknown".
                If Not Regex.IsMatch(clientVersion, "\A[0-9.]{1,40}\z") Then clientVersion = "unknown"
                rows.Add(New With {
                    .version = clientVersion,
                    .processBits = IntPtr.Size * 8,
                    .osVersion = Environment.OSVersion.Version.ToString(),
                    .clrVersion = Environment.Version.ToString()})
            Case "connection", "schema"
                Dim connection As String = context.ResolveCompanyConnection(Nothing)
                If String.IsNullOrWhiteSpace(connection) Then
                    Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_COMPANY_UNAVAILABLE", Nothing)
                End If
                ' The resolved connection string is kept, but the timeout, application name and
                ' read-only intent are overridden for every diagnostic query.
                Dim builder As New SqlConnectionStringBuilder(connection) With {
                    .ConnectTimeout = 5, .ApplicationName = "VelratoNamedDiagnosticV1",
                    .ApplicationIntent = ApplicationIntent.[ReadOnly]}
                ' The token cancels the open, execute and every row read once 20 seconds pass in
                ' total, on top of the per-command timeout.
                Using cancellation As New CancellationTokenSource(TimeSpan.FromSeconds(MaximumSeconds))
                    Using connectionRoot As New SqlConnection(builder.ConnectionString)
                        connectionRoot.OpenAsync(cancellation.Token).GetAwaiter().GetResult()
                        Using command As New SqlCommand(If(payload.StringValue("templateId") = "connection",
                                                           ConnectionSql, SchemaSql), connectionRoot) With {
                            .CommandTimeout = MaximumSeconds}
                            Using reader As SqlDataReader =
                                command.ExecuteReaderAsync(CommandBehavior.SequentialAccess,
                                                           cancellation.Token).GetAwaiter().GetResult()
                                ' Stops at 100 rows even if the query returns more; limitReached
                                ' reports that case.
                                Do While rows.Count < MaximumRows AndAlso
                                    reader.ReadAsync(cancellation.Token).GetAwaiter().GetResult()
                                    Dim row As New Dictionary(Of String, Object)(StringComparer.Ordinal)
                                    ' Columns are read in ascending order, which SequentialAccess
                                    ' requires; a DBNull is stored as Nothing so it serialises as
                                    ' null.
                                    For index As Integer = 0 To reader.FieldCount - 1
                                        row.Add(reader.GetName(index),
                                                If(reader.IsDBNull(index), Nothing, reader.GetValue(index)))
                                    Next
                                    rows.Add(row)
                                Loop
                            End Using
                        End Using
                    End Using
                End Using
            Case "operation-status"
                rows = ReadOperation(context, payload, timer)
            Case Else
                Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_TEMPLATE_UNKNOWN", Nothing)
        End Select
        ' ReadOperation enforces the limit itself; for the other templates this is the only time
        ' check after the rows are read.
        If timer.Elapsed.TotalSeconds > MaximumSeconds Then
            Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_TIMEOUT", Nothing)
        End If
        Dim operationId As String = ""
        Dim operationOutcome As String = ""
        Dim operationIdentityAvailable As Boolean = False
        Dim operationModuleVersionId As String = ""
        Dim operationModuleSha256 As String = ""
        Dim operationFileVersion As String = ""
        If payload.StringValue("templateId") = "operation-status" AndAlso rows.Count > 0 Then
            ' ReadOperation sorts rows by Sequence, so the last row is the operation's newest
            ' step. Outcome was validated as 0–4, so it always indexes this five-name array.
            Dim row As Dictionary(Of String, Object) = DirectCast(rows(rows.Count - 1), Dictionary(Of String, Object))
            operationId = Convert.ToString(row("OperationId"), InvariantCulture)
            operationOutcome = (New String() {"NotStarted", "Running", "Succeeded", "RolledBack",
                                              "Unknown"})(Convert.ToInt32(row("Outcome"), InvariantCulture))
            operationIdentityAvailable = row.ContainsKey("ModuleFileSha256") AndAlso
                                         row.ContainsKey("FileVersion")
            operationModuleVersionId = Convert.ToString(row("ModuleVersionId"), InvariantCulture)
            If row.ContainsKey("ModuleFileSha256") Then
                operationModuleSha256 = Convert.ToString(row("ModuleFileSha256"), InvariantCulture)
            End If
            If row.ContainsKey("FileVersion") Then
                operationFileVersion = Convert.ToString(row("FileVersion"), InvariantCulture)
            End If
        End If
        Dim loadedModuleVersionId As String = LoadedModuleId
        Dim identityFileVersion As String = LoadedFileVersion
        Dim loadedProcessName As String = LoadedAssembly.GetName().Name
        ' Makes sure the hash is computed or retried before it is reported, instead of relying on
        ' the background run.
        If payload.StringValue("templateId") = "operation-status" AndAlso IsProgramProcess Then
            EnsureLoadedIdentity()
        End If
        Dim loadedSha256 As String = Volatile.Read(LoadedHash)
        ' Outside the program process the module identity comes from the application folder
        ' instead of this assembly, and any missing value leaves loadedModuleIdentityAvailable
        ' False.
        If payload.StringValue("templateId") = "operation-status" AndAlso Not IsProgramProcess Then
            Dim programIdentity As VelratoProgramFileIdentity = VelratoProgramFileIdentity.Read(context.ApplicationRoot)
            loadedProcessName = ProgramAssemblyName
            loadedModuleVersionId = If(programIdentity Is Nothing, "", programIdentity.ModuleVersionId.ToString("D"))
            loadedSha256 = If(programIdentity Is Nothing, Nothing, programIdentity.Sha256)
            identityFileVersion = If(programIdentity Is Nothing, Nothing, programIdentity.FileVersion)
        End If
        Dim loadedIdentityAvailable As Boolean =
            Not String.IsNullOrEmpty(loadedSha256) AndAlso Not String.IsNullOrEmpty(identityFileVersion) AndAlso
            Not String.IsNullOrEmpty(loadedModuleVersionId)
        ' verificationStatus is "no-data" when operation-status finds nothing, so an empty result
        ' is never reported as an observed success.
        Dim resultJson As String = New JavaScriptSerializer().Serialize(New With {
            .kind = CommandKind,
            .ok = True,
            .templateId = payload.StringValue("templateId"),
            .templateVersion = TemplateVersion,
            .templateHash = TemplateHash(payload.StringValue("templateId")),
            .rows = rows,
            .count = rows.Count,
            .limitReached = rows.Count = MaximumRows,
            .evidenceAvailable = (rows.Count > 0),
            .selectedOperationId = operationId,
            .operationState = operationOutcome,
            .sourceIdentityAvailable = operationIdentityAvailable,
            .verificationRequestId = If(payload.StringValue("verificationRequestId"), ""),
            .moduleVersionId = operationModuleVersionId,
            .moduleSha256 = operationModuleSha256,
            .fileVersion = operationFileVersion,
            .sourceOrigin = If(rows.Count > 0 AndAlso
                               payload.StringValue("templateId") = "operation-status",
                               "recorded-loaded-module", ""),
            .loadedModuleIdentityAvailable = loadedIdentityAvailable,
            .loadedModuleIdentity = New With {
                .moduleVersionId = loadedModuleVersionId,
                .moduleSha256 = If(loadedSha256, ""),
                .fileVersion = If(identityFileVersion, ""),
                .assemblyName = loadedProcessName},
            .verificationStatus = If(payload.StringValue("templateId") = "operation-status",
                                     If(rows.Count = 0, "no-data", "observed"), "not-applicable")})
        If Encoding.UTF8.GetByteCount(resultJson) > MaximumBytes Then
            Return ZaldaTorCommandResult.Failure("DIAGNOSTIC_OUTPUT_LIMIT", Nothing)
        End If
        Return New ZaldaTorCommandResult() With {.Succeeded = True, .ResultJson = resultJson}
    End Function

    ''' <summary>
    ''' Gathers validated operation records from up to 8 log roots and groups them by OperationId.
    ''' It returns the rows of the operation with the newest OccurredUtc, sorted by Sequence.
    ''' Malformed evidence throws and fails the whole command instead of being skipped silently.
    ''' </summary>
    Private Shared Function ReadOperation(context As ZaldaTorCommandHostContext,
                                          payload As ZaldaTorCommandPayload,
                                          timer As Stopwatch) As List(Of Object)
        Dim byOperation As Boolean = payload.RawDictionary().ContainsKey("operationId")
        Dim targetOperationId As Guid
        Dim targetModuleVersionId As Guid
        Dim afterUtc As DateTime
        If byOperation Then
            ' Validate already checked these formats, so ParseExact is not expected to throw here.
            targetOperationId = Guid.ParseExact(payload.StringValue("operationId"), "N")
        Else
            targetModuleVersionId = Guid.ParseExact(payload.StringValue("targetModuleVersionId"), "D")
            afterUtc = DateTime.Parse(
                payload.StringValue("afterUtc"), InvariantCulture, DateTimeStyles.RoundtripKind)
        End If
        ' operations keeps each operation's rows; latest keeps its newest OccurredUtc and decides
        ' which operation is returned.
        Dim operations As New Dictionary(Of Guid, List(Of Dictionary(Of String, Object)))()
        Dim latest As New Dictionary(Of Guid, DateTime)()
        Dim files As Integer = 0
        For Each logRoot As String In context.UserLogRoots.Take(8)
            Dim folder As String = Path.Combine(logRoot, "OperationsV1")
            If Not Directory.Exists(folder) Then Continue For
            EnsureOrdinaryDirectory(folder)
            For Each evidenceFile As String In Directory.EnumerateFiles(folder, "operations-*.json")
                ' Every file matching the wildcard counts toward the limit of 64 across all roots,
                ' including files skipped afterwards by name, age or size.
                files += 1
                If files > 64 Then Throw New InvalidDataException("Diagnostic evidence scan limit reached")
                If timer.Elapsed.TotalSeconds > MaximumSeconds Then Throw New TimeoutException()
                If Not Regex.IsMatch(Path.GetFileName(evidenceFile), "\Aoperations-[0-9a-f]{32}\.json\z") Then Continue For
                Dim info As New FileInfo(evidenceFile)
                ' Skips files over 256 KiB, files last written more than 7 days ago, and reparse
                ' points, without failing.
                If info.Length > MaximumBytes OrElse info.LastWriteTimeUtc < DateTime.UtcNow.AddDays(-7) OrElse
                   (info.Attributes And FileAttributes.ReparsePoint) <> 0 Then Continue For
                Dim json As String = ReadBoundedEvidence(evidenceFile, timer)
                Dim entries As Object() = TryCast(
                    (New JavaScriptSerializer() With {.MaxJsonLength = MaximumBytes}).DeserializeObject(json), Object())
                If entries Is Nothing Then Continue For
                For Each rawEntry As Object In entries
                    If timer.Elapsed.TotalSeconds > MaximumSeconds Then Throw New TimeoutException()
                    Dim item As Dictionary(Of String, Object) = TryCast(rawEntry, Dictionary(Of String, Object))
                    Dim operationId As Guid
                    ' Entries without a usable non-empty OperationId, or for a different operation
                    ' when selecting by id, are skipped rather than treated as errors.
                    If item Is Nothing OrElse Not item.ContainsKey("OperationId") OrElse
                       Not Guid.TryParse(Convert.ToString(item("OperationId"), InvariantCulture),
                                         operationId) OrElse
                       operationId = Guid.Empty OrElse (byOperation AndAlso operationId <> targetOperationId) Then Continue For
                    Dim row As New Dictionary(Of String, Object)()
                    ' All eight fields are required. One missing field throws InvalidDataException
                    ' for the whole scan.
                    For Each key As String In {"SchemaVersion", "OperationId", "Sequence", "OccurredUtc", "Screen",
                                               "Action", "Outcome", "ModuleVersionId"}
                        If Not item.ContainsKey(key) Then Throw New InvalidDataException("Incomplete operation evidence")
                        row.Add(key, item(key))
                    Next
                    Dim screen As String = Convert.ToString(row("Screen"), InvariantCulture)
                    If Not Regex.IsMatch(screen, "\A[A-Za-z][A-Za-z0-9_]{0,100}\z") Then
                        Throw New InvalidDataException("Invalid screen identifier")
                    End If
                    Dim moduleVersionId As Guid
                    Dim occurredUtc As DateTime
                    If Not Guid.TryParse(Convert.ToString(row("ModuleVersionId"), InvariantCulture),
                                         moduleVersionId) OrElse
                       Not DateTime.TryParse(
                        Convert.ToString(row("OccurredUtc"), InvariantCulture), InvariantCulture,
                        DateTimeStyles.RoundtripKind, occurredUtc) Then
                        Throw New InvalidDataException("Invalid operation identity")
                    End If
                    ' Normalised to UTC so the window and afterUtc comparisons use one time base.
                    occurredUtc = occurredUtc.ToUniversalTime()
                    ' Events in the future or older than 7 days are dropped. Under the triple
                    ' selector an event must also match the screen, the module id and afterUtc
                    ' exactly.
                    If occurredUtc > DateTime.UtcNow OrElse occurredUtc < DateTime.UtcNow.AddDays(-7) OrElse
                       (Not byOperation AndAlso (screen <> payload.StringValue("affectedScreen") OrElse
                                                 moduleVersionId <> targetModuleVersionId OrElse
                                                 occurredUtc < afterUtc)) Then Continue For
                    Dim schemaVersion As Integer = Convert.ToInt32(row("SchemaVersion"), InvariantCulture)
                    Dim action As Integer = Convert.ToInt32(row("Action"), InvariantCulture)
                    Dim outcome As Integer = Convert.ToInt32(row("Outcome"), InvariantCulture)
                    Dim sequence As Integer = Convert.ToInt32(row("Sequence"), InvariantCulture)
                    If schemaVersion <> 1 OrElse action < 0 OrElse action > 4 OrElse
                       outcome < 0 OrElse outcome > 4 OrElse sequence < 1 Then
                        Throw New InvalidDataException("Invalid operation state")
                    End If
                    ' Values are rewritten in canonical forms (N-format GUID, D-format module id,
                    ' round-trip time, Int32 numbers) so the output does not depend on how the
                    ' evidence file wrote them.
                    row("OperationId") = operationId.ToString("N")
                    row("ModuleVersionId") = moduleVersionId.ToString("D")
                    row("OccurredUtc") = occurredUtc.ToString("O", InvariantCulture)
                    row("Screen") = screen
                    row("SchemaVersion") = schemaVersion
                    row("Action") = action
                    row("Outcome") = outcome
                    row("Sequence") = sequence
                    ' The optional hash and file version are copied only if well formed, so
                    ' ExecuteTemplate's sourceIdentityAvailable is False when either is missing or
                    ' malformed.
                    If item.ContainsKey("ModuleFileSha256") AndAlso
                       Regex.IsMatch(Convert.ToString(item("ModuleFileSha256"), InvariantCulture),
                                     "\A[A-Fa-f0-9]{64}\z") Then
                        row("ModuleFileSha256") = Convert.ToString(
                            item("ModuleFileSha256"), InvariantCulture).ToUpperInvariant()
                    End If
                    If item.ContainsKey("FileVersion") AndAlso
                       Regex.IsMatch(Convert.ToString(item("FileVersion"), InvariantCulture),
                                     "\A[0-9.]{1,40}\z") Then
                        row("FileVersion") = Convert.ToString(item("FileVersion"), InvariantCulture)
                    End If
                    If Not operations.ContainsKey(operationId) Then
                        operations.Add(operationId, New List(Of Dictionary(Of String, Object))())
                        latest.Add(operationId, occurredUtc)
                    End If
                    operations(operationId).Add(row)
                    ' With 101 rows for one operation, only the 100 highest Sequence values are
                    ' kept and the lowest is dropped.
                    If operations(operationId).Count > MaximumRows Then
                        operations(operationId) = operations(operationId).
                            OrderByDescending(Function(entry) Convert.ToInt32(entry("Sequence"), InvariantCulture)).
                            Take(MaximumRows).ToList()
                    End If
                    If occurredUtc > latest(operationId) Then latest(operationId) = occurredUtc
                Next
            Next
        Next
        If operations.Count = 0 Then Return New List(Of Object)()
        ' Newest OccurredUtc wins; on a tie the smaller Guid is chosen so the choice does not
        ' depend on file order.
        Dim selectedOperation As Guid =
            (From pair In latest Order By pair.Value Descending, pair.Key).First().Key
        Return (From entry In operations(selectedOperation) Order By
            Convert.ToInt32(entry("Sequence"), InvariantCulture) Select DirectCast(entry, Object)).ToList()
    End Function

    ''' <summary>
    ''' Shares ReadWrite and Delete so a program still writing the log is not blocked. The 256 KiB
    ''' limit is applied again while reading, because the file may have grown since its length was
    ''' checked.
    ''' </summary>
    Private Shared Function ReadBoundedEvidence(evidenceFile As String, timer As Stopwatch) As String
        Using stream As New FileStream(evidenceFile, FileMode.Open, FileAccess.Read,
                                       FileShare.ReadWrite Or FileShare.Delete)
            Using memory As New MemoryStream()
                Dim buffer(4095) As Byte
                Do
                    If timer.Elapsed.TotalSeconds > MaximumSeconds Then Throw New TimeoutException()
                    Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                    If count = 0 Then Exit Do
                    If memory.Length + count > MaximumBytes Then
                        Throw New InvalidDataException("Diagnostic input size limit reached")
                    End If
                    memory.Write(buffer, 0, count)
                Loop
                ' Removes a leading U+FEFF byte order mark so the JSON parser sees the array
                ' first.
                Return Encoding.UTF8.GetString(memory.ToArray()).TrimStart(ChrW(&HFEFF))
            End Using
        End Using
    End Function
End Class
