' Keeps a per-machine, per-database licence grant in protected files so that the licence can be
' judged offline. TryRecord checks its inputs, builds a canonical JSON grant and writes it with a
' companion seen-time file. TryRead decrypts the grant and the seen file, checks both again, and
' returns Nothing on any mismatch. Evaluate passes the grant through SilaOfflineLicence.Evaluate.
' Folders are named by a hash of the lowercased database name under a shared machine root, and the
' older per-user root is copied in when no explicit root is given. Cloud denials live in a
' separate file that survives grant withdrawal, and every write goes through a pending file that
' is moved or replaced into place.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds the branch's on-disk licence grant, so that the licence can be verified without a
''' company record to read from it.
'''
''' The grant lives on the machine itself.  It is written when the operator confirms the logged
''' user, and stays until it is withdrawn.
'''
''' The grant is protected and written through a pending file that is then moved or replaced
''' into place.  Its protected bytes must therefore be stable, which [VelratoOfflineLogin.FormatUtc]
''' and [VelratoOfflineCanonicalJson.Write] are used for.  [VelratoOfflineLicence.Evaluate] then reads
''' the grant through the same reducer as a signed licence chain.
''' </summary>
Public NotInheritable Class VelratoBranchLicence

    Public Const GrantFileName As String = "licence-grant.vrf"
    Public Const SeenFileName As String = "licence-seen.vrf"

    ''' <summary>
    ''' Throws on invalid bytes, so a decrypted payload that is not valid UTF-8 fails to decode. The
    ''' surrounding catch then treats it as unreadable instead of letting replacement characters
    ''' reach the JSON parser.
    ''' </summary>
    Private Shared ReadOnly StrictUtf8 As New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Durable, per-machine root for branch licence state.
    ''' </summary>
    Public Shared Property MachineRootOverride As String
    ''' <summary>
    ''' The same machine's older local-profile root, retained for migration.
    ''' </summary>
    Public Shared Property LegacyRootOverride As String

    ''' <summary>
    ''' A non-blank override wins. Otherwise the root sits under common application data, which
    ''' every account on the machine shares.
    ''' </summary>
    Public Shared Function DefaultRoot() As String
        If Not String.IsNullOrWhiteSpace(MachineRootOverride) Then Return MachineRootOverride
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            "Velrato Technology", "TelvaBex", "Branch", "Licence")
    End Function

    ''' <summary>
    ''' Under per-user local application data, so only the current account sees it.
    ''' </summary>
    Public Shared Function LegacyRoot() As String
        If Not String.IsNullOrWhiteSpace(LegacyRootOverride) Then Return LegacyRootOverride
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "VelratoTechnology", "TelvaBex", "BranchLicence")
    End Function

    ''' <summary>
    ''' Copies only when the old folder exists and the new folder has no grant yet. The seen file is
    ''' copied before the grant, and the grant's presence is the "already done" check, so a copy
    ''' interrupted halfway is tried again on the next call.
    ''' </summary>
    Public Shared Sub MigrateLegacy(database As String)
        Try
            Dim oldFolder = Path.Combine(LegacyRoot(), FolderKey(database))
            Dim newFolder = Path.Combine(DefaultRoot(), FolderKey(database))
            If Not Directory.Exists(oldFolder) OrElse File.Exists(Path.Combine(newFolder, GrantFileName)) Then Return
            For Each fileName In New String() {SeenFileName, GrantFileName}
                Dim oldPath = Path.Combine(oldFolder, fileName)
                If File.Exists(oldPath) Then
                    ' The old bytes are decrypted and then protected again through
                    ' WriteProtectedFile. The new copy therefore goes through the same protection
                    ' and pending-file steps as a fresh write.
                    WriteProtectedFile(Path.Combine(newFolder, fileName), VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(oldPath)))
                End If
            Next
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on a folder that does not exist yet. It gives built-in Users Modify rights that
    ''' are inherited by subfolders and files, so other accounts can rewrite the files. Errors while
    ''' setting the access rules are ignored, but an error while creating the folder propagates.
    ''' </summary>
    Private Shared Sub EnsureSharedFolder(folder As String)
        If Directory.Exists(folder) Then Return
        Directory.CreateDirectory(folder)
        Try
            Dim security = Directory.GetAccessControl(folder)
            Dim inheritance = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            security.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing),
                                                            FileSystemRights.Modify, inheritance, PropagationFlags.None, AccessControlType.Allow))
            Directory.SetAccessControl(folder, security)
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                                TypeOf ex Is InvalidOperationException OrElse
                                TypeOf ex Is IOException
        End Try
    End Sub

    ''' <summary>
    ''' Null is treated as empty, and the name is trimmed and lowercased, so " Sales" and "sales"
    ''' share a folder. The "branch" tag and the name are each written with a length prefix before
    ''' hashing with SHA-256. The result is returned as hex.
    ''' </summary>
    Public Shared Function FolderKey(database As String) As String
        Dim canonical = (If(database, String.Empty)).Trim().ToLowerInvariant()
        Using material As New MemoryStream()
            VelratoOfflineCrypto.WritePrefixed(material, System.Text.Encoding.UTF8.GetBytes("branch"))
            VelratoOfflineCrypto.WritePrefixed(material, System.Text.Encoding.UTF8.GetBytes(canonical))
            Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(material.ToArray()))
        End Using
    End Function

    ''' <summary>
    ''' Gives "branch|", the folder hash, "|", and the business id as 32 hex digits without hyphens.
    ''' TryRead and Evaluate rebuild this key to check the stored one.
    ''' </summary>
    Public Shared Function CompanyKey(database As String, businessId As Guid) As String
        Return "branch|" & FolderKey(database) & "|" &
               businessId.ToString("N", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Migration runs only for the default root (rootFolder Nothing), and it runs on every lookup.
    ''' The grant check inside it makes repeat runs return early.
    ''' </summary>
    Private Shared Function FolderFor(rootFolder As String, database As String) As String
        If rootFolder Is Nothing Then MigrateLegacy(database)
        Return Path.Combine(If(rootFolder, DefaultRoot()), FolderKey(database))
    End Function

#Region " Recording the grant "

    ''' <summary>
    ''' Persists the grant and refreshes the seen anchor.
    ''' </summary>
    Public Shared Function TryRecord(rootFolder As String,
                                     route As String,
                                     businessId As Guid,
                                     database As String,
                                     product As String,
                                     confirmedUtc As DateTime,
                                     timeSource As String,
                                     licenceUntilUtc As DateTime?,
                                     warningDays As Integer,
                                     blockDays As Integer,
                                     machineHash As String,
                                     Optional registryScope As String = "",
                                     Optional cloudAuthorityUtc As DateTime? = Nothing) As Boolean
        Try
            database = (If(database, String.Empty)).Trim()
            ' The database name must be 1 to 128 characters after trimming.
            If database.Length = 0 OrElse database.Length > 128 Then Return False
            If route <> "cloud" AndAlso route <> "legacy" Then Return False
            ' An empty business id is accepted only on the legacy route, and only when a registry
            ' scope is given.
            If businessId = Guid.Empty AndAlso (route <> "legacy" OrElse String.IsNullOrWhiteSpace(registryScope)) Then Return False
            If String.IsNullOrWhiteSpace(product) OrElse String.IsNullOrWhiteSpace(machineHash) Then Return False
            If timeSource <> "server" AndAlso timeSource <> "licence-clock" Then Return False
            ' Needs 0 <= warningDays < blockDays <= 365. For example, 7 and 30 pass, while 30 and
            ' 30 are refused.
            If warningDays < 0 OrElse blockDays <= warningDays OrElse blockDays > 365 Then Return False

            ' Converted to UTC and cut to whole seconds, so the formatted text parses back to the
            ' same value. For example, 10:15:30.750 is stored as 10:15:30.
            confirmedUtc = Truncate(Silence(confirmedUtc))
            If confirmedUtc.Year < 2000 OrElse confirmedUtc.Year >= 9000 Then Return False

            Dim untilText As String = String.Empty
            ' Empty text means no expiry date. TryRead treats empty as "no limit" but rejects a
            ' grant whose key is missing.
            If licenceUntilUtc.HasValue Then untilText = SilaOfflineLogin.FormatUtc(Truncate(Silence(licenceUntilUtc.Value)))

            Dim grant As New JObject()
            grant("v") = New JValue(1L)
            grant("state") = New JValue("granted")
            grant("registry_scope") = New JValue(If(registryScope, String.Empty))
            ' Only cloud grants carry an authority time, which defaults to the confirmation time.
            ' Evaluate compares it with any recorded cloud denial.
            If route = "cloud" Then grant("authority_utc") = New JValue(SilaOfflineLogin.FormatUtc(Truncate(Silence(cloudAuthorityUtc.GetValueOrDefault(confirmedUtc)))))
            grant("route") = New JValue(route)
            grant("confirmed_utc") = New JValue(SilaOfflineLogin.FormatUtc(confirmedUtc))
            grant("source") = New JValue(timeSource)
            grant("until_utc") = New JValue(untilText)
            grant("business") = New JValue(businessId.ToString("D", System.Globalization.CultureInfo.InvariantCulture))
            grant("database") = New JValue(database)
            grant("product") = New JValue(product.Trim())
            grant("machine") = New JValue(machineHash)
            ' Stored so that TryRead can compare it with a freshly computed key and reject a grant
            ' moved to another database's folder.
            grant("company_key") = New JValue(CompanyKey(database, businessId))
            grant("warning_days") = New JValue(CLng(warningDays))
            grant("block_days") = New JValue(CLng(blockDays))

            ' The grant is written before the seen file. Writing the seen file with the
            ' confirmation time resets the seen anchor to the new grant.
            WriteProtectedFile(Path.Combine(FolderFor(rootFolder, database), GrantFileName),
                               System.Text.Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(grant)))
            WriteSeen(rootFolder, database, CompanyKey(database, businessId), confirmedUtc)
            Return True
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any failure other than running out of memory, in checks or I/O, is reported as
            ' False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ties the seen time to one company key, so a seen file left over from a different grant is
    ''' ignored when read.
    ''' </summary>
    Private Shared Sub WriteSeen(rootFolder As String, database As String, seenCompanyKey As String, utc As DateTime)
        Dim json As New JObject()
        json("v") = New JValue(1L)
        json("company_key") = New JValue(seenCompanyKey)
        json("seen_utc") = New JValue(SilaOfflineLogin.FormatUtc(utc))
        WriteProtectedFile(Path.Combine(FolderFor(rootFolder, database), SeenFileName),
                           System.Text.Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(json)))
    End Sub

    ''' <summary>
    ''' Returns MinValue when the file is missing, the version differs, the company key differs, or
    ''' the file cannot be read. TryRead rejects a grant whose seen time is MinValue.
    ''' </summary>
    Private Shared Function ReadSeenUtc(rootFolder As String, database As String, grantCompanyKey As String) As DateTime
        Try
            Dim seenPath = Path.Combine(FolderFor(rootFolder, database), SeenFileName)
            If Not File.Exists(seenPath) Then Return DateTime.MinValue
            Dim json = LoadObject(StrictUtf8.GetString(ReadProtectedFile(seenPath)))
            If json.Value(Of Long)("v") <> 1 OrElse Not String.Equals(json.Value(Of String)("company_key"), grantCompanyKey, StringComparison.Ordinal) Then
                Return DateTime.MinValue
            End If
            Return SilaOfflineLogin.ParseUtc(If(json.Value(Of String)("seen_utc"), String.Empty))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return DateTime.MinValue
        End Try
    End Function

#End Region
#Region " Reading the grant "

    Public Shared Function TryRead(rootFolder As String, database As String) As SilaBranchLicenceGrant
        Try
            Dim grantPath = Path.Combine(FolderFor(rootFolder, database), GrantFileName)
            If Not File.Exists(grantPath) Then Return Nothing

            Dim document = LoadObject(StrictUtf8.GetString(ReadProtectedFile(grantPath)))
            ' A withdrawn grant written by InvalidateGrant fails the state check here.
            If document.Value(Of Long)("v") <> 1 OrElse
               document.Value(Of String)("state") <> "granted" Then Return Nothing

            Dim businessText = If(document.Value(Of String)("business"), String.Empty)
            Dim businessId As Guid
            ' Only the hyphenated "D" form is accepted, which matches what TryRecord writes.
            If Not Guid.TryParseExact(businessText, "D", businessId) Then Return Nothing

            Dim grant As New SilaBranchLicenceGrant With {
                .Route = If(document.Value(Of String)("route"), String.Empty),
                .ConfirmedUtc = SilaOfflineLogin.ParseUtc(If(document.Value(Of String)("confirmed_utc"), String.Empty)),
                .TimeSource = If(document.Value(Of String)("source"), String.Empty),
                .BusinessId = businessId,
                .Database = (If(document.Value(Of String)("database"), String.Empty)).Trim(),
                .RegistryScope = If(document.Value(Of String)("registry_scope"), String.Empty),
                .CloudAuthorityUtc = SilaOfflineLogin.ParseUtc(If(document.Value(Of String)("authority_utc"), String.Empty)),
                .Product = (If(document.Value(Of String)("product"), String.Empty)).Trim(),
                .Machine = If(document.Value(Of String)("machine"), String.Empty),
                .CompanyKey = If(document.Value(Of String)("company_key"), String.Empty),
                .WarningDays = CInt(document.Value(Of Long)("warning_days")),
                .BlockDays = CInt(document.Value(Of Long)("block_days")),
                .SeenUtc = ReadSeenUtc(rootFolder, database, If(document.Value(Of String)("company_key"), String.Empty))
            }
            ' A missing key makes the grant invalid. An empty value means no limit. Text that
            ' cannot be parsed (MinValue) also rejects the grant.
            Dim untilText = document.Value(Of String)("until_utc")
            If untilText Is Nothing Then Return Nothing
            If untilText.Length > 0 Then
                Dim untilUtc = SilaOfflineLogin.ParseUtc(untilText)
                If untilUtc = DateTime.MinValue Then Return Nothing
                grant.LicenceUntilUtc = untilUtc
            End If

            ' Every required field must be present, including a readable seen file that matches
            ' this grant's company key.
            If grant.ConfirmedUtc = DateTime.MinValue OrElse
               grant.Database.Length = 0 OrElse
               grant.Product.Length = 0 OrElse
               grant.Machine.Length = 0 OrElse
               grant.CompanyKey.Length = 0 OrElse
               grant.SeenUtc = DateTime.MinValue Then Return Nothing
            ' The stored database must match the requested one, ignoring case. The stored company
            ' key must also equal one rebuilt from the request and the stored business id. A grant
            ' copied from another folder, or one whose business id was edited, fails here.
            If Not String.Equals(grant.Database, database.Trim(), StringComparison.OrdinalIgnoreCase) OrElse
               Not String.Equals(grant.CompanyKey, CompanyKey(database, grant.BusinessId), StringComparison.Ordinal) Then Return Nothing
            If grant.Route <> "cloud" AndAlso grant.Route <> "legacy" Then Return Nothing
            If grant.BusinessId = Guid.Empty AndAlso (grant.Route <> "legacy" OrElse String.IsNullOrWhiteSpace(grant.RegistryScope)) Then Return Nothing
            Return grant
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

#End Region
#Region " Evaluation "

    ''' <summary>
    ''' Runs the standalone branch grant through the same reducer as a signed licence chain.
    ''' A root without a valid grant is reported as not verifiable.
    ''' </summary>
    Public Shared Function Evaluate(rootFolder As String,
                                    database As String,
                                    machineHash As String,
                                    utcNow As DateTime,
                                    cloneRule As Func(Of DateTime?, Boolean),
                                    Optional expectedRoute As String = Nothing,
                                    Optional expectedProduct As String = Nothing,
                                    Optional expectedBusiness As Guid? = Nothing,
                                    Optional registryScope As String = Nothing) As SilaOfflineLicenceDecision
        ' Each refusal below carries its own reason code and reports NotVerifiable.
        Dim grant = TryRead(rootFolder, database)
        If grant Is Nothing Then Return SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-missing", Nothing)
        ' The route, product and business checks run only when the caller supplies an expected
        ' value. Product is compared ignoring case.
        If expectedRoute IsNot Nothing AndAlso Not String.Equals(expectedRoute, grant.Route, StringComparison.Ordinal) Then Return SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-route", Nothing)
        If expectedProduct IsNot Nothing AndAlso Not String.Equals(expectedProduct, grant.Product, StringComparison.OrdinalIgnoreCase) Then Return SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-product", Nothing)
        If expectedBusiness.HasValue AndAlso expectedBusiness.Value <> grant.BusinessId Then Return SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-business", Nothing)
        ' The scope is compared only when both the caller and the grant have one. A grant without
        ' a scope passes any requested scope.
        If registryScope IsNot Nothing AndAlso grant.RegistryScope.Length > 0 AndAlso Not String.Equals(registryScope, grant.RegistryScope, StringComparison.Ordinal) Then Return SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-company", Nothing)
        ' A cloud grant is refused when its authority time is at or before the recorded denial.
        ' For example, authority 09:00 with denial 09:05 is refused, while a later grant with
        ' authority 09:10 passes.
        If grant.Route = "cloud" Then
            Try
                Dim denied = ReadCloudDenial(rootFolder, database, grant.BusinessId)
                If denied.HasValue AndAlso grant.CloudAuthorityUtc <= denied.Value Then Return SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-cloud-denied", Nothing)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                ' A denial file that exists but cannot be read or parsed refuses the grant instead
                ' of being ignored.
                Return SilaOfflineLicence.Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-cloud-denial-unreadable", Nothing)
            End Try
        End If

        ' The grant is recast as a one-entry company card with device key "branch" and entry
        ' sequence 0, so the shared reducer can judge it.
        Dim card As New SilaOfflineCompanyCard With {
            .CompanyKey = CompanyKey(grant.Database, grant.BusinessId)
        }
        card.Licence = New SilaOfflineLicenceFacts With {
            .Route = grant.Route,
            .BusinessId = grant.BusinessId,
            .Product = grant.Product
        }
        card.LicenceGrant = New SilaOfflineLicenceGrant With {
            .Route = grant.Route,
            .ConfirmedUtc = grant.ConfirmedUtc,
            .TimeSource = grant.TimeSource,
            .LicenceUntilUtc = grant.LicenceUntilUtc,
            .BusinessId = grant.BusinessId,
            .Machine = grant.Machine,
            .DeviceKey = "branch",
            .CompanyKey = CompanyKey(grant.Database, grant.BusinessId),
            .WarningDays = grant.WarningDays,
            .BlockDays = grant.BlockDays,
            .EntrySeq = 0L,
            .SeenUtc = grant.SeenUtc
        }
        ' The reducer's clock always returns the utcNow passed in. cloneRule is handed to the
        ' reducer unchanged.
        Dim licenceEnvironment As New SilaOfflineLicenceEnvironment With {
            .SilaProductName = grant.Product,
            .MachineHash = machineHash,
            .UtcNow = Function() utcNow,
            .SavedStatePrecedesCloneMark = cloneRule
        }
        Return SilaOfflineLicence.Evaluate(card, licenceEnvironment)
    End Function

#End Region
#Region " Maintenance "

    ''' <summary>
    ''' The moment the grace window closes.  Nothing at all when there is no grant.
    ''' </summary>
    Public Shared Function DeadlineOf(rootFolder As String, database As String) As DateTime?
        ' Returns the earlier of confirmation plus blockDays and the licence end date. For
        ' example, a grant confirmed at T with 30 block days and an end date of T+20 days gives
        ' T+20.
        Dim grant = TryRead(rootFolder, database)
        If grant Is Nothing Then Return Nothing
        Dim deadline = grant.ConfirmedUtc.AddDays(grant.BlockDays)
        If grant.LicenceUntilUtc.HasValue AndAlso grant.LicenceUntilUtc.Value < deadline Then deadline = grant.LicenceUntilUtc.Value
        Return deadline
    End Function

    ''' <summary>
    ''' Records a successful verification, advancing the seen-time anchor.  The anchor never
    ''' advances past the grace deadline, so a clock set far ahead cannot push the window out
    ''' indefinitely by passing through it.
    ''' </summary>
    Public Shared Sub MarkSeen(rootFolder As String, database As String, utcNow As DateTime)
        ' The clamp uses confirmation plus blockDays only, not the licence end date. For example,
        ' with a deadline of T+30 and now at T+400, T+30 is written.
        Try
            Dim grant = TryRead(rootFolder, database)
            If grant Is Nothing Then Return
            Dim nowUtc = Truncate(Silence(utcNow))
            Dim deadline = grant.ConfirmedUtc.AddDays(grant.BlockDays)
            If nowUtc > deadline Then nowUtc = deadline
            ' Writes only when the value moves forward, so an earlier clock never rewinds the
            ' anchor.
            If nowUtc > grant.SeenUtc Then WriteSeen(rootFolder, database, CompanyKey(grant.Database, grant.BusinessId), nowUtc)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    ''' <summary>
    ''' One denial file per business in the same folder. InvalidateGrant does not touch it.
    ''' </summary>
    Private Shared Function CloudDenialPath(root As String, database As String, business As Guid) As String
        Return Path.Combine(FolderFor(root, database), "cloud-denial-" & business.ToString("N") & ".vrf")
    End Function

    ''' <summary>
    ''' The file holds a single formatted UTC time. A missing file or folder returns Nothing. Any
    ''' other error, including an unparseable time, goes to the caller, and Evaluate turns it into a
    ''' refusal.
    ''' </summary>
    Private Shared Function ReadCloudDenial(root As String, database As String, business As Guid) As DateTime?
        Try
            Dim value = SilaOfflineLogin.ParseUtc(StrictUtf8.GetString(ReadProtectedFile(CloudDenialPath(root, database, business))))
            If value = DateTime.MinValue Then Throw New InvalidDataException("Invalid cloud decision.")
            Return value
        Catch ex As FileNotFoundException
            Return Nothing
        Catch ex As DirectoryNotFoundException
            Return Nothing
        End Try
    End Function

    Friend Shared Sub RecordCloudDenial(root As String, database As String, business As Guid, observedUtc As DateTime)
        ' A blank database or empty business id is ignored without raising an error.
        If String.IsNullOrWhiteSpace(database) OrElse business = Guid.Empty Then Return
        Dim denialPath = CloudDenialPath(root, database, business)
        EnsureSharedFolder(Path.GetDirectoryName(denialPath))
        ' The lock file is opened with no sharing and retried every 20 ms for up to 1.5 seconds.
        ' After that the IOException fails the filter and propagates to the caller.
        Dim timer = Stopwatch.StartNew()
        Dim gate As FileStream = Nothing
        Do
            Try
                gate = New FileStream(denialPath & ".lock", FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)
            Catch ex As IOException When timer.ElapsedMilliseconds < 1500
                Thread.Sleep(20)
            End Try
        Loop Until gate IsNot Nothing
        Using gate
            ' Reading, comparing and writing all happen while the lock is held, so concurrent
            ' callers cannot interleave.
            Dim existing = ReadCloudDenial(root, database, business)
            Dim value = Truncate(Silence(observedUtc))
            Dim grant = TryRead(root, database)
            ' Raised to the current grant's authority time when that is later. This ensures the
            ' grant now on disk is denied even if the observed time is older.
            If grant IsNot Nothing AndAlso grant.BusinessId = business AndAlso grant.CloudAuthorityUtc > value Then value = grant.CloudAuthorityUtc
            ' The stored time only moves forward. For example, an existing 10:00 denial is kept
            ' against a new 09:30 value but replaced by 10:30.
            If existing.HasValue AndAlso existing.Value >= value Then Return
            WriteProtectedFile(denialPath, System.Text.Encoding.UTF8.GetBytes(SilaOfflineLogin.FormatUtc(value)))
        End Using
    End Sub

    ''' <summary>Invalidates the current branch grant without deleting its anti-rollback anchor.</summary>
    Friend Shared Sub InvalidateGrant(root As String, database As String)
        If String.IsNullOrWhiteSpace(database) Then Return
        Dim grantPath = Path.Combine(FolderFor(root, database), GrantFileName)
        If Not File.Exists(grantPath) Then Return
        Try
            ' The grant is overwritten with a withdrawn marker that TryRead rejects. The seen file
            ' and denial files stay in place.
            Dim withdrawn As New JObject()
            withdrawn("v") = New JValue(1L)
            withdrawn("state") = New JValue("withdrawn")
            WriteProtectedFile(grantPath, System.Text.Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(withdrawn)))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' If the overwrite fails, the file is deleted instead. An error from the delete
            ' propagates.
            File.Delete(grantPath)
        End Try
    End Sub
#End Region
#Region " Protected file primitives "

    ''' <summary>
    ''' A Local value is converted to UTC. Unspecified and Utc values are only relabelled as UTC,
    ''' without shifting the clock.
    ''' </summary>
    Private Shared Function Silence(value As DateTime) As DateTime
        Return If(value.Kind = DateTimeKind.Local, value.ToUniversalTime(), DateTime.SpecifyKind(value, DateTimeKind.Utc))
    End Function

    Private Shared Function Truncate(value As DateTime) As DateTime
        ' Removes the ticks below one second. For example, 12:00:05.4 becomes 12:00:05.
        Return value.AddTicks(-(value.Ticks Mod TimeSpan.TicksPerSecond))
    End Function

    Private Shared Function LoadObject(text As String) As JObject
        Using reader As New JsonTextReader(New StringReader(text))
            ' Date parsing is off, so timestamps stay as strings and reach ParseUtc exactly as
            ' written. Nesting is limited to 6 levels.
            reader.DateParseHandling = DateParseHandling.None
            reader.MaxDepth = 6
            Dim value = JObject.Load(reader)
            ' Any token after the root object rejects the document.
            If reader.Read() Then Throw New InvalidDataException("trailing")
            Return value
        End Using
    End Function

    Private Shared Sub WriteProtectedFile(filePath As String, plain As Byte())
        Dim folder = Path.GetDirectoryName(filePath)
        ' A missing folder is created with shared access rules before the first write.
        If Not String.IsNullOrEmpty(folder) AndAlso Not Directory.Exists(folder) Then EnsureSharedFolder(folder)

        Dim cipher = VelratoOfflineCrypto.Protect(plain, True)
        Dim pending = filePath & ".new"
        ' The protected bytes go to a pending file first. The final file is then either replaced,
        ' with no backup and with metadata errors ignored, or created by a move.
        File.WriteAllBytes(pending, cipher)
        Try
            If File.Exists(filePath) Then
                File.Replace(pending, filePath, Nothing, True)
            Else
                File.Move(pending, filePath)
            End If
        Finally
            ' A pending file that was not moved is deleted on a best-effort basis, and any error
            ' from that delete is ignored.
            If File.Exists(pending) Then
                Try
                    File.Delete(pending)
                Catch ex As Exception
                End Try
            End If
        End Try
    End Sub

    Private Shared Function ReadProtectedFile(filePath As String) As Byte()
        ' Decrypts the whole file. Missing-file and I/O errors propagate to the caller.
        Return VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(filePath))
    End Function

#End Region

End Class
