' Removes a branch's offline setup from one machine in two phases. Prepare fills a Context with
' the options, the loaded profile, the local SQL admin connection and the chosen copy database. It
' then turns each item it finds on disk, on the local SQL instance and in the company database
' into a numbered ResetStep whose Run delegate does the removal and returns an empty string or a
' problem text. Inventory stops there. Apply first copies stores, mirrors, machine files, the copy
' database and the company rows into the backup folder, then writes the tombstone, runs every step
' and records each item as removed or pending. IsBlocked lets callers ask whether a reset happened
' after a given time.
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
'''  Removes everything the branch-offline setup put on one machine.
'''  Every removed item is backed up first into a fresh backup folder,
'''  and a database that does not carry the branch copy marker is kept.
''' </summary>
Public NotInheritable Class SilaBranchReset

    ''' <summary>Written to the result log on a successful reset.</summary>
    Public Const DoneMark As String = "SILA_BRANCH_RESET_DONE"

    Public Const DryRunMark As String = "SILA_BRANCH_RESET_DRYRUN"

    ''' <summary>Arabic result line: the machine held nothing offline.</summary>
    Public Const NothingLine As String = "لا شيء من تجهيز العمل دون اتصال على هذا الجهاز."

    ''' <summary>Arabic result line: a backup step failed, nothing was removed.</summary>
    Public Const BackupFailedLine As String = "تعذر حفظ النسخة الاحتياطية، فلم يُزَل شيء. تأكد من المساحة وأعد المحاولة."

    ''' <summary>Arabic note prefix for soft items that may return.</summary>
    Public Const SoftNote As String = "بقي دون أثر: "

    Private Const LocalCopyTable As String = "dbo.TblSilaBranchLocalCopy"
    ''' <summary>
    ''' Matches exactly 32 lowercase hex characters, the form a staging folder name must have before
    ''' AddMachineFiles lists it. A name with uppercase letters or any other length is never
    ''' matched.
    ''' </summary>
    Private Shared ReadOnly Hex32 As New Regex("^[0-9a-f]{32}$", RegexOptions.Compiled)

    Private Sub New()
    End Sub

    ''' <summary>Per-company tombstone path.</summary>
    Public Shared Function TombstonePath(companyDatabase As String) As String
        ' One tombstone per company database, kept under the profile store root. For example,
        ' "Shop:North" gives the file "reset-Shop_North.tombstone" there, because SafeFileName
        ' replaces the colon.
        Return IO.Path.Combine(VelratoBranchProfileStore.Root, "reset-" & SafeFileName(companyDatabase) & ".tombstone")
    End Function

    ''' <summary>File-name form of a database name.</summary>
    Public Shared Function SafeFileName(name As String) As String
        ' A null name is treated as empty and the name is trimmed. Each character that the
        ' platform rejects in file names becomes "_"; every other character is kept as it is.
        Dim invalid = IO.Path.GetInvalidFileNameChars()
        Dim builder As New StringBuilder()
        For Each ch As Char In If(name, String.Empty).Trim()
            builder.Append(If(Array.IndexOf(invalid, ch) >= 0, "_"c, ch))
        Next
        Return builder.ToString()
    End Function

    ''' <summary>Writes the tombstone that stops seed adoption.</summary>
    Public Shared Sub WriteTombstone(companyDatabase As String, role As String)
        Dim path = TombstonePath(companyDatabase)
        VelratoBranchMachineStore.EnsureSharedFolder(IO.Path.GetDirectoryName(path))
        ' The file holds three lines, "utc=", "role=" and "database=", separated by LF and written
        ' as UTF-8 without a BOM. The utc value uses the round-trip "o" format, so TombstoneUtc
        ' can parse it back exactly.
        IO.File.WriteAllText(path, "utc=" & DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture) &
            vbLf & "role=" & role & vbLf & "database=" & companyDatabase & vbLf, New UTF8Encoding(False))
    End Sub

    ''' <summary>Tombstone time stored in the file.</summary>
    Public Shared Function TombstoneUtc(companyDatabase As String) As DateTime?
        ' Reads the first "utc=" line that parses. If no line parses, the file's last-write time
        ' stands in for it. If the file cannot be read, the result is Nothing, the same as when no
        ' tombstone exists.
        Try
            Dim path = TombstonePath(companyDatabase)
            If Not IO.File.Exists(path) Then Return Nothing
            For Each line In IO.File.ReadAllLines(path)
                Dim at As DateTime
                ' RoundtripKind keeps the offset or "Z" written by WriteTombstone, so
                ' ToUniversalTime below returns the instant that was written rather than shifting
                ' it by the local zone.
                If line.StartsWith("utc=", StringComparison.Ordinal) AndAlso
                   DateTime.TryParse(line.Substring(4).Trim(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind, at) Then
                    Return at.ToUniversalTime()
                End If
            Next
            ' This fallback keeps a tombstone without a readable time still blocking, dated by the
            ' file system.
            Return IO.File.GetLastWriteTimeUtc(path)
        Catch ex As IO.IOException
            Return Nothing
        Catch ex As UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    ''' <summary>True while the tombstone is no older than the given time.</summary>
    Public Shared Function IsBlocked(companyDatabase As String, referenceUtc As DateTime?) As Boolean
        ' A blank database name or a missing tombstone never blocks. When a tombstone exists and
        ' no reference time is given, the result is always blocked.
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return False
        Dim reset = TombstoneUtc(companyDatabase)
        If Not reset.HasValue Then Return False
        If Not referenceUtc.HasValue Then Return True
        Dim reference = referenceUtc.Value
        ' A Local time is converted to UTC; Utc and Unspecified times are taken as UTC without any
        ' shift. Without this step the comparison below would mix clock zones.
        reference = If(reference.Kind = DateTimeKind.Local, reference.ToUniversalTime(), DateTime.SpecifyKind(reference, DateTimeKind.Utc))
        ' For example, a tombstone written at 10:00 UTC blocks a reference of 09:59 or 10:00 UTC
        ' but not one of 10:01 UTC. A seed that is newer than the reset is therefore allowed.
        Return reset.Value >= reference
    End Function

    ''' <summary>Removes the tombstone once this branch sets up again.
    ''' Best effort: a tombstone file another process still holds simply
    ''' stays a while longer on this machine.</summary>
    Public Shared Sub ClearTombstone(companyDatabase As String)
        Try
            Dim path = TombstonePath(companyDatabase)
            If IO.File.Exists(path) Then IO.File.Delete(path)
        Catch ex As IO.IOException
            Trace.WriteLine("Branch reset tombstone: " & ex.GetType().Name)
        Catch ex As UnauthorizedAccessException
            Trace.WriteLine("Branch reset tombstone: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>Backup folder offered by default: public documents, so
    ''' the client can find it.</summary>
    Public Shared Function DefaultBackupFolder() As String
        Dim root = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        ' If the common documents folder is unavailable, the temp folder is used so a backup
        ' location still exists.
        If String.IsNullOrWhiteSpace(root) Then root = IO.Path.GetTempPath()
        ' The local-time stamp has one-second resolution. Each run normally gets a fresh folder,
        ' which is what lets CopyTree's file-count check assume an empty target.
        Return IO.Path.Combine(root, "Sila-Branch-Reset-" & DateTime.Now.ToString("yyyyMMdd-HHmmss", Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Q and Lit are used where names must be spliced into SQL text, because statements such as
    ''' DROP DATABASE, DROP LOGIN and BACKUP DATABASE take identifiers, not parameters.
    ''' </summary>
    Private Shared Function Q(name As String) As String
        Return VelratoBranchServerStore.Quote(name)
    End Function

    Private Shared Function Lit(value As String) As String
        Return VelratoBranchServerStore.Literal(value)
    End Function

    ''' <summary>
    ''' Produces a file-name fragment from a database name. Letters, digits, "_" and "-" are kept
    ''' and every other character becomes "_"; for example, "My Shop.db" gives "My_Shop_db".
    ''' FindRollbackFiles and BackupDatabase rely on this to build the same prefix and file name.
    ''' </summary>
    Private Shared Function SafeName(database As String) As String
        Return New String(If(database, String.Empty).ToCharArray().Select(
            Function(ch) If(Char.IsLetterOrDigit(ch) OrElse ch = "_"c OrElse ch = "-"c, ch, "_"c)).ToArray())
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 text with SHA-256 and Base64-encodes the 32-byte digest, which gives 44
    ''' characters. "/" and "+" are swapped for "_" and "-" so the key is valid in a path, and the
    ''' first 12 characters are kept. The same input always gives the same key, so a rebuilt path
    ''' matches the one another component created.
    ''' </summary>
    Private Shared Function Sha256Base64Key(text As String) As String
        Using sha = Security.Cryptography.SHA256.Create()
            Return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("/", "_").Replace("+", "-").Substring(0, 12)
        End Using
    End Function

    ''' <summary>
    ''' Lists what the reset would remove without removing anything.
    ''' </summary>
    Public Shared Function Inventory(options As VelratoBranchResetOptions) As List(Of VelratoBranchResetItem)
        ' Runs the full discovery with no log callback, so the SQL and company probes still
        ' execute but nothing is written anywhere. The steps are never run.
        Return Prepare(options, Nothing).Steps.Select(Function(s) s.Item).ToList()
    End Function

    Private Shared Function Prepare(options As VelratoBranchResetOptions, log As Action(Of String)) As Context
        ' An options object without a company database is rejected before any probing, because
        ' every path, key and registry lookup below is derived from that name.
        If options Is Nothing OrElse String.IsNullOrWhiteSpace(options.CompanyDatabase) Then
            Throw New ArgumentException("CompanyDatabase")
        End If

        Dim ctx As New Context() With {
            .Options = options,
            .Database = options.CompanyDatabase.Trim(),
            .Log = log
        }
        ' The backup folder is fixed here, before any step runs, so Inventory and Apply report the
        ' same location within one call.
        ctx.BackupFolder = If(String.IsNullOrWhiteSpace(options.BackupFolder), DefaultBackupFolder(), options.BackupFolder)
        Try
            ctx.Profile = VelratoBranchProfileStore.TryLoad(ctx.Database)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ctx.Profile = Nothing
        End Try
        ctx.Server = FirstText(options.LocalServer, If(ctx.Profile Is Nothing, String.Empty, ctx.Profile.Server))
        ' The copy database name comes from the LocalDatabase option, else the profile's database,
        ' else the company database name itself. PickCopyDatabase may replace it later with a
        ' candidate proven on the server.
        ctx.CopyDatabase = FirstText(options.LocalDatabase, If(ctx.Profile Is Nothing, String.Empty, ctx.Profile.Database), ctx.Database)
        ctx.BranchId = If(options.BranchId > 0, options.BranchId, If(ctx.Profile Is Nothing, 0, ctx.Profile.BranchID))
        ' SQL work is attempted only when an admin connection or local server was given, or when
        ' the profile marks this PC as the branch server. Otherwise the local instance is never
        ' contacted.
        ctx.SqlRequested = Not String.IsNullOrWhiteSpace(options.LocalAdminConnection) OrElse
                           Not String.IsNullOrWhiteSpace(options.LocalServer) OrElse
                           (ctx.Profile IsNot Nothing AndAlso ctx.Profile.IsServerPc)
        If ctx.SqlRequested Then ResolveAdmin(ctx)
        ' A copy database can be proven only with a working admin connection. Without one, the
        ' text choice from above stands.
        If ctx.SqlRequested AndAlso Not String.IsNullOrEmpty(ctx.AdminCs) Then PickCopyDatabase(ctx)

        ' The order matters. BuildStoreKeys needs the final CopyDatabase and fills StoreFolders,
        ' MirrorFolders and Tags, which AddMachineFiles reads. The order of the Add calls also
        ' fixes the order in which Apply runs the steps: company rows first, machine files next,
        ' local SQL last.
        BuildStoreKeys(ctx)
        AddCompanySide(ctx)
        AddMachineFiles(ctx)
        AddSql(ctx)
        ' Numbers run from 1 in step order and appear in the inventory and removal log lines, so
        ' both lists can be matched up.
        Dim number = 0
        For Each resetStep In ctx.Steps
            number += 1
            resetStep.Item.Number = number
        Next
        Return ctx
    End Function

    ''' <summary>
    ''' Picks the first candidate database that exists on the local
    ''' instance and carries the branch copy marker. Anything else is
    ''' kept however anyone named it.
    ''' </summary>
    Private Shared Sub PickCopyDatabase(ctx As Context)
        Dim candidates As New List(Of String)()
        For Each value In {ctx.Options.LocalDatabase, If(ctx.Profile Is Nothing, String.Empty, ctx.Profile.Database), ctx.Database}
            ' Candidates are trimmed and de-duplicated without regard to case. For example, a
            ' LocalDatabase of "Branch1" and a profile database of "branch1 " give a single
            ' candidate.
            If Not String.IsNullOrWhiteSpace(value) AndAlso Not candidates.Contains(value.Trim(), StringComparer.OrdinalIgnoreCase) Then
                candidates.Add(value.Trim())
            End If
        Next
        Try
            Using m As New Data.SqlClient.SqlConnection(ctx.AdminCs)
                m.Open()
                For Each name In candidates
                    ' A candidate is chosen only if it exists and passes IsBranchCopy. If none
                    ' qualifies, CopyDatabase keeps the value set in Prepare, and AddSql checks
                    ' that name again before offering to drop it.
                    If SilaBranchSeedService.Scalar(m, "SELECT DB_ID(@d)", "@d", name) IsNot Nothing AndAlso
                       IsBranchCopy(m, name) Then
                        ctx.CopyDatabase = name
                        Return
                    End If
                Next
            End Using
        Catch ex As Data.SqlClient.SqlException
            ' A failed probe is only logged; the reset continues with the text choice.
            ctx.Log?.Invoke("copy pick: " & ex.GetType().Name)
        Catch ex As InvalidOperationException
            ctx.Log?.Invoke("copy pick: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first argument that is not blank, trimmed. For example, FirstText("", "
    ''' PC1\SILABRANCH ", "db") returns "PC1\SILABRANCH"; if every argument is blank the result is
    ''' empty.
    ''' </summary>
    Private Shared Function FirstText(ParamArray values() As String) As String
        For Each value In values
            If Not String.IsNullOrWhiteSpace(value) Then Return value.Trim()
        Next
        Return String.Empty
    End Function

    Private Shared Sub ResolveAdmin(ctx As Context)
        Try
            If Not String.IsNullOrWhiteSpace(ctx.Options.LocalAdminConnection) Then
                ' An explicit admin connection is taken without a sysadmin test, after
                ' MasterConnection has derived its master form.
                ctx.AdminCs = SilaBranchSeedService.MasterConnection(ctx.Options.LocalAdminConnection)
                Return
            End If
            ' With no server known, the default local instance name ".\SILABRANCH" is tried.
            Dim server = If(String.IsNullOrWhiteSpace(ctx.Server), ".\SILABRANCH", ctx.Server)
            Dim builder As New Data.SqlClient.SqlConnectionStringBuilder() With {
                .DataSource = server,
                .InitialCatalog = "master",
                .IntegratedSecurity = True,
                .ConnectTimeout = 5,
                .Pooling = False,
                .TrustServerCertificate = True,
                .ApplicationName = "TelvaBex"
            }
            ' The integrated-security connection is kept only when IsSysadmin confirms it.
            ' Otherwise AdminCs stays empty, and AddSql adds just the advisory step.
            If VelratoBranchRemoteCopy.IsSysadmin(builder.ConnectionString) Then ctx.AdminCs = builder.ConnectionString
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any failure while resolving leaves AdminCs empty, with the same effect as lacking
            ' rights.
            ctx.AdminCs = String.Empty
        End Try
    End Sub

    Private Shared Sub BuildStoreKeys(ctx As Context)
        Dim machines As New List(Of String)()
        ' Builds every spelling under which the same local server may have been recorded: the
        ' normalized form, the raw form, and five local host aliases, each with and without
        ' "tcp:". With no server at all, no store keys or folders are found.
        If Not String.IsNullOrWhiteSpace(ctx.Server) Then
            machines.Add(VelratoOfflineStore.NormalizeLocalServer(ctx.Server))
            machines.Add(ctx.Server)
            Dim sep = ctx.Server.IndexOfAny(New Char() {"\"c, ","c})
            ' The instance or port suffix is kept with its separator. For "PC1\SILABRANCH" it is
            ' "\SILABRANCH", giving ".\SILABRANCH", "localhost\SILABRANCH" and so on; for
            ' "host,1433" it is ",1433".
            Dim instance = If(sep >= 0, ctx.Server.Substring(sep), String.Empty)
            For Each m In {".", "(local)", "localhost", Environment.MachineName, "127.0.0.1"}
                machines.Add(m & instance)
                machines.Add("tcp:" & m & instance)
            Next
        End If
        Dim databases As New List(Of String) From {ctx.CopyDatabase}
        ' The company database is tried as a second database name only when it differs from the
        ' copy name, so a store keyed by either name is found.
        If Not String.Equals(ctx.CopyDatabase, ctx.Database, StringComparison.OrdinalIgnoreCase) Then databases.Add(ctx.Database)

        Dim keys As New List(Of String)()
        For Each machine In machines.Distinct(StringComparer.OrdinalIgnoreCase)
            For Each db In databases
                ' One key is made for each distinct machine spelling and database pair. Keys are
                ' de-duplicated because different spellings may normalize to the same key.
                Dim key = SilaOfflineDesk.CompanyKeyFor(machine, db, "branch-outbox")
                If Not keys.Contains(key) Then keys.Add(key)
            Next
        Next
        For Each key In keys
            Dim folder = IO.Path.Combine(IO.Path.GetFullPath(VelratoBranchMachineStore.Root()), key)
            Dim legacyFolder = IO.Path.Combine(VelratoBranchMachineStore.LegacyRoot(), key)
            ' For each key, the current root, the legacy root and both of their
            ' ".moved-to-machine" variants are checked, and only folders that exist are kept.
            For Each candidate In {folder, legacyFolder, folder & ".moved-to-machine", legacyFolder & ".moved-to-machine"}
                If IO.Directory.Exists(candidate) AndAlso Not ctx.StoreFolders.Contains(candidate) Then ctx.StoreFolders.Add(candidate)
            Next
            ' The first 16 characters of each key become a tag used to name the store note files.
            ctx.Tags.Add(If(key.Length > 16, key.Substring(0, 16), key))
            ' Failures while listing mirror folders are ignored, so the other folders are still
            ' found.
            Try
                For Each mirror In VelratoBranchMachineStore.MirrorFolders(key)
                    If IO.Directory.Exists(mirror) AndAlso Not ctx.MirrorFolders.Contains(mirror) Then ctx.MirrorFolders.Add(mirror)
                Next
            Catch ex As IO.IOException
            Catch ex As UnauthorizedAccessException
            Catch ex As ArgumentException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The item carries the display data; Run returns an empty string when the removal succeeded,
    ''' otherwise a message that Apply records as the item's failure.
    ''' </summary>
    Private Shared Sub AddStep(ctx As Context, kind As String, title As String, detail As String, run As Func(Of String))
        ctx.Steps.Add(New ResetStep() With {
            .Item = New VelratoBranchResetItem() With {.Kind = kind, .Title = title, .Detail = detail},
            .Run = run
        })
    End Sub

    Private Shared Sub AddMachineFiles(ctx As Context)
        Dim dbName = ctx.Database
        ' After removing the company's entry, the profile cache is reset and the profile reloaded.
        ' A profile that still loads makes the step fail instead of being reported as removed.
        If ctx.Profile IsNot Nothing Then
            AddStep(ctx, "profile", "ملف النسخة المحلية لهذا الجهاز", VelratoBranchProfileStore.FilePath & " (" & dbName & ")",
                Function()
                    VelratoBranchProfileStore.Remove(dbName)
                    VelratoBranchProfileStore.ResetCache()
                    Return If(VelratoBranchProfileStore.TryLoad(dbName) IsNot Nothing, "ملف الجهاز ما زال فيه تسجيل هذه الشركة.", String.Empty)
                End Function)
        End If
        If VelratoBranchCloudDevice.TryLoad(dbName) IsNot Nothing Then
            ' SkipCloud is read here, while the inventory is built, and captured by the closure
            ' that runs later.
            Dim skipCloud = ctx.Options.SkipCloud
            AddStep(ctx, "cloud", "تسجيل هذا الجهاز في السحابة", VelratoBranchCloudDevice.FilePath & " (" & dbName & ")",
                Function()
                    ' Cloud cleanup is best effort; the local removal
                    ' happens either way. Skipped when SkipCloud is set.
                    Dim cloudNote As String = String.Empty
                    If Not skipCloud Then
                        Try
                            If Not VelratoBranchRemoteCopy.RemoveCloudDevice(dbName) Then
                                cloudNote = "لم تؤكد السحابة إلغاء تسجيل الجهاز؛ أُزيل من هذا الجهاز وحده."
                            End If
                        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                            cloudNote = "لم تؤكد السحابة إلغاء تسجيل الجهاز؛ أُزيل من هذا الجهاز وحده."
                        End Try
                    End If
                    VelratoBranchCloudDevice.Remove(dbName)
                    ' The local entry is removed whatever the cloud answered. A leftover local
                    ' entry is a hard failure, while the cloud note starts with the "لم تؤكد"
                    ' prefix that Apply still counts as removed.
                    Return If(VelratoBranchCloudDevice.TryLoad(dbName) IsNot Nothing, "ملف السحابة ما زال فيه تسجيل هذه الشركة.", cloudNote)
                End Function)
        End If
        ' The service status file is a soft item: a failed delete is reported with SoftNote, and
        ' Apply counts it as removed.
        AddSoftFile(ctx, "service", "حالة «خدمات سيلا» لهذه الشركة", VelratoServicePaths.CompanyStatusFile(dbName))
        Dim companyKey = VelratoServicePaths.CompanyKey(dbName)
        Try
            If IO.Directory.Exists(VelratoServicePaths.LogFolder) Then
                ' Each service log for this company, matched by the "company-" prefix and the
                ' company key, becomes its own soft step. A listing error only skips these logs.
                For Each file In IO.Directory.GetFiles(VelratoServicePaths.LogFolder, "company-" & companyKey & "*")
                    AddSoftFile(ctx, "service", "سجل «خدمات سيلا» لهذه الشركة", file)
                Next
            End If
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try

        For Each folder In ctx.StoreFolders
            ' Each store folder is removed through RemoveStore, which needs the store mutex before
            ' it deletes anything.
            AddStep(ctx, "store", "مخزن مستندات الفرع (صندوق الإرسال)", folder,
                Function() RemoveStore(folder))
        Next
        For Each mirror In ctx.MirrorFolders
            AddFolder(ctx, "mirror", "النسخة الثانية لمخزن الفرع", mirror)
        Next

        Dim note = VelratoBranchMachineStore.NoteFolder()
        For Each tag In ctx.Tags.Distinct()
            ' Five possible note files exist per tag. AddFile lists only those that exist when the
            ' inventory is built.
            For Each name In {"outbox-fullcheck-" & tag & ".txt", "outbox-verified-" & tag & ".txt", "outbox-restored-" & tag & ".note", "outbox-mirror-warn-" & tag & ".txt", "outbox-mirror-gap-" & tag & ".txt"}
                AddFile(ctx, "note", "ملاحظة المخزن", IO.Path.Combine(note, name))
            Next
        Next
        Dim mirrorPath = IO.Path.Combine(note, "outbox-mirror.path")
        ' The mirror path note is shared by every store under the machine root. It is removed only
        ' when no other store folder is left there.
        If IO.File.Exists(mirrorPath) AndAlso Not OtherStoresRemain(ctx) Then AddFile(ctx, "note", "مسار القرص الثاني للنسخ", mirrorPath)

        If Not String.IsNullOrWhiteSpace(ctx.CopyDatabase) Then
            ' The refresh flag name is the hash of the lowercased "company|copy" pair. The same
            ' case-insensitive pair therefore always maps to the same file.
            Dim flag = IO.Path.Combine(VelratoBranchMachineStore.Root(), "refresh-now-" & Sha256Base64Key(dbName.ToLowerInvariant() & "|" & ctx.CopyDatabase.ToLowerInvariant()) & ".flag")
            AddFile(ctx, "flag", "طلب «حدّث الآن»", flag)
        End If

        ' Pull work folders exist only per branch, so with no known branch ID none are looked for.
        If ctx.BranchId > 0 Then
            Dim pullBase = If(String.IsNullOrWhiteSpace(VelratoBranchRemoteCopy.WorkFolderOverride), IO.Path.Combine(VelratoBranchMachineStore.BaseFolder(), "Pull"), VelratoBranchRemoteCopy.WorkFolderOverride)
            For Each worker In PullUsers()
                ' One folder key per candidate user, hashed from the lowercased
                ' "company|branch|user". Each user that may have run a pull gets its own folder,
                ' which is listed only if it exists.
                Dim sid = Sha256Base64Key(dbName.ToLowerInvariant() & "|" & ctx.BranchId.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & worker.ToLowerInvariant())
                AddFolder(ctx, "pull", "مجلد عمل التحديث", IO.Path.Combine(pullBase, sid))
            Next
        End If

        Dim key = VelratoBranchLicence.FolderKey(dbName)
        ' The current licence folder and the legacy per-user one share the same key; each is
        ' listed only if it exists.
        AddFolder(ctx, "licence", "إذن الترخيص للعمل دون اتصال", IO.Path.Combine(VelratoBranchLicence.DefaultRoot(), key))
        AddFolder(ctx, "licence", "إذن الترخيص القديم (لمستخدم ويندوز)", IO.Path.Combine(VelratoBranchLicence.LegacyRoot(), key))
        Try
            Dim stagingRoot = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "BranchSeedStaging")
            If IO.Directory.Exists(stagingRoot) Then
                For Each folder In IO.Directory.GetDirectories(stagingRoot)
                    ' Only folders whose name has the 32-character hex form are considered, so
                    ' other folders under the staging root are left alone.
                    If Hex32.IsMatch(IO.Path.GetFileName(folder)) Then
                        Dim age = DateTime.UtcNow - IO.Directory.GetLastWriteTimeUtc(folder)
                        ' Only folders untouched for more than ten minutes are listed. One last
                        ' written four minutes ago is skipped, and it may still be in use by a
                        ' running copy.
                        If age.TotalMinutes > 10 Then AddFolder(ctx, "staging", "مجلد مؤقت لنسخة لم تكتمل", folder)
                    End If
                Next
            End If
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the machine root holds any folder that is not one of this reset's store
    ''' folders. Full paths are compared without regard to case, so differently written paths to the
    ''' same folder still match.
    ''' </summary>
    Private Shared Function OtherStoresRemain(ctx As Context) As Boolean
        Try
            Dim root = VelratoBranchMachineStore.Root()
            If Not IO.Directory.Exists(root) Then Return False
            For Each folder In IO.Directory.GetDirectories(root)
                If Not ctx.StoreFolders.Any(Function(s) String.Equals(IO.Path.GetFullPath(s), IO.Path.GetFullPath(folder), StringComparison.OrdinalIgnoreCase)) Then
                    Return True
                End If
            Next
        Catch ex As IO.IOException
            ' When the root cannot be read, the code assumes other stores remain, so the shared
            ' mirror path note is kept.
            Return True
        Catch ex As UnauthorizedAccessException
            Return True
        End Try
        Return False
    End Function

    Private Shared Function PullUsers() As List(Of String)
        ' The candidate users are the current user, the SYSTEM account and the machine account,
        ' plus the name of every profile folder found below.
        Dim users As New List(Of String) From {
            Environment.UserDomainName & "\" & Environment.UserName,
            "NT AUTHORITY\SYSTEM",
            Environment.MachineName & "\" & Environment.MachineName & "$"
        }
        Try
            ' The Users folder on the drive that holds the current user's profile is listed. Each
            ' folder name becomes a "MACHINE\name" candidate; a listing error leaves just the
            ' three fixed users.
            Dim root = IO.Path.Combine(IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)), "Users")
            If IO.Directory.Exists(root) Then
                For Each dir As String In IO.Directory.GetDirectories(root)
                    users.Add(Environment.MachineName & "\" & IO.Path.GetFileName(dir))
                Next
            End If
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
        Return users.Distinct(StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    Private Shared Sub AddFile(ctx As Context, kind As String, title As String, path As String)
        ' A file that does not exist during the inventory is never listed, so it produces no step
        ' and cannot show up as pending.
        If IO.File.Exists(path) Then AddStep(ctx, kind, title, path,
            Function() DeleteFile(path))
    End Sub

    ''' <summary>A file another program may rewrite while it runs - the
    ''' service log is the case - is listed but kept when removing it
    ''' fails: it disturbs nothing, while failing to delete it would
    ''' keep calling the operation itself incomplete.</summary>
    Private Shared Sub AddSoftFile(ctx As Context, kind As String, title As String, path As String)
        If IO.File.Exists(path) Then AddStep(ctx, kind, title, path,
            Function() If(DeleteFile(path).Length = 0, String.Empty, SoftNote & "«خدمات سيلا» تستعمل الملف الآن، ولا أثر له على التجهيز الجديد."))
    End Sub

    Private Shared Sub AddFolder(ctx As Context, kind As String, title As String, path As String)
        If IO.Directory.Exists(path) Then AddStep(ctx, kind, title, path,
            Function() DeleteFolder(path))
    End Sub

    Private Shared Function DeleteFile(path As String) As String
        Try
            ' Attributes are reset first, so a read-only file can still be deleted.
            IO.File.SetAttributes(path, IO.FileAttributes.Normal)
            IO.File.Delete(path)
        Catch ex As IO.IOException
            Return "تعذر حذف الملف: " & ex.GetType().Name
        Catch ex As UnauthorizedAccessException
            Return "تعذر حذف الملف: " & ex.GetType().Name
        End Try
        ' The delete is verified afterwards. A file that is still there is reported even when no
        ' exception was thrown.
        Return If(IO.File.Exists(path), "الملف ما زال موجودًا.", String.Empty)
    End Function

    Private Shared Function DeleteFolder(path As String) As String
        ' Up to three tries, each clearing file attributes and then deleting recursively. After an
        ' I/O or access error it waits 300 ms, so a briefly held file can be released; a later try
        ' that finds the folder gone returns success.
        For attempt = 1 To 3
            Try
                If Not IO.Directory.Exists(path) Then Return String.Empty
                ' Every file's read-only flag is cleared first, because a recursive delete fails
                ' on read-only files. A file whose attributes cannot be changed is skipped here,
                ' and the delete below reports the problem.
                For Each f In IO.Directory.GetFiles(path, "*", IO.SearchOption.AllDirectories)
                    Try
                        IO.File.SetAttributes(f, IO.FileAttributes.Normal)
                    Catch ex As IO.IOException
                    Catch ex As UnauthorizedAccessException
                    End Try
                Next
                IO.Directory.Delete(path, True)
            Catch ex As IO.IOException
                Threading.Thread.Sleep(300)
            Catch ex As UnauthorizedAccessException
                Threading.Thread.Sleep(300)
            End Try
        Next
        ' The final check decides the result: an empty string when the folder is gone, the Arabic
        ' in-use message otherwise.
        Return If(IO.Directory.Exists(path), "المجلد ما زال موجودًا (ربما يستعمله برنامج آخر).", String.Empty)
    End Function

    Private Shared Function RemoveStore(folder As String) As String
        ' The store mutex is held while the folder is removed.
        Dim h As SilaOfflineMutexHolder = Nothing
        Try
            ' The mutex name is derived from the folder's full path, so it is the same lock other
            ' code takes for that store. A failure to acquire counts as not acquired.
            h = SilaOfflineMutexHolder.TryAcquire(VelratoOfflineStore.StoreMutexName(IO.Path.GetFullPath(folder)), 3000, True)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            h = Nothing
        End Try
        ' While the store is busy the folder is left untouched and the step stays pending, with a
        ' request to close the program and the service and run again.
        If h Is Nothing Then Return "مخزن الفرع مشغول الآن؛ أغلق البرنامج و«خدمات سيلا» ثم أعد التنظيف."
        Try
            Return DeleteFolder(folder)
        Finally
            ' The mutex is released even when the delete throws.
            h.Dispose()
        End Try
    End Function

    Private Shared Sub AddSql(ctx As Context)
        If Not ctx.SqlRequested Then Return
        ' With no admin rights, a single advisory step is added. Its Run always returns a message,
        ' so the item always ends pending and Apply reports the reset as incomplete.
        If String.IsNullOrEmpty(ctx.AdminCs) Then
            AddStep(ctx, "sqlnote", "قاعدة النسخة المحلية على SQL",
                If(String.IsNullOrWhiteSpace(ctx.Server), ".\SILABRANCH", ctx.Server) & " / " & ctx.CopyDatabase,
                Function() "حذف قاعدة النسخة المحلية يحتاج حساب مسؤول على SQL؛ شغّل أداة التنظيف بحساب مسؤول.")
            Return
        End If
        Dim copy = ctx.CopyDatabase
        ' A copy still being seeded is kept under the copy name plus "_SilaBranchIncoming".
        Dim incoming = copy & "_SilaBranchIncoming"
        Try
            Using m As New Data.SqlClient.SqlConnection(ctx.AdminCs)
                m.Open()
                Dim exists = SilaBranchSeedService.Scalar(m, "SELECT DB_ID(@d)", "@d", copy) IsNot Nothing
                ' A name with the right look is not enough: the
                ' branch-facing copy is proven on the database itself
                ' before anything is dropped.
                If exists AndAlso Not IsBranchCopy(m, copy) Then
                    ' Logged only; the copy database is then treated as absent for dropping,
                    ' backup and the login check.
                    ctx.Log?.Invoke("database " & copy & " kept: not a branch copy")
                    exists = False
                End If
                Dim incomingExists = SilaBranchSeedService.Scalar(m, "SELECT DB_ID(@d)", "@d", incoming) IsNot Nothing
                If exists Then
                    ctx.HasCopyDb = True
                    ' ReadCopyState must run before the rollback search and the login choice
                    ' below, because it fills RollbackPaths and LoginName from the copy itself.
                    ReadCopyState(ctx, copy)
                    AddStep(ctx, "sqldb", "قاعدة النسخة المحلية للفرع", ctx.Server & " / " & copy, Function() DropDb(ctx, copy))
                End If
                ' The incoming database gets its own drop step whenever it exists.
                If incomingExists Then AddStep(ctx, "sqldb", "قاعدة نسخة لم تكتمل", ctx.Server & " / " & incoming, Function() DropDb(ctx, incoming))

                ' Each rollback backup found on the server becomes a step that deletes it through
                ' SQL.
                For Each rollbackPath In FindRollbackFiles(m, ctx, copy)
                    AddStep(ctx, "sqlbak", "نسخة التراجع القديمة للفرع", rollbackPath, Function() DeleteServerFile(ctx, rollbackPath))
                Next

                ' The login the copy reports about itself, else the
                ' profile's, else the default one.
                Dim login = If(String.IsNullOrWhiteSpace(ctx.LoginName), If(ctx.Profile Is Nothing OrElse String.IsNullOrWhiteSpace(ctx.Profile.Login), "SilaBranch", ctx.Profile.Login), ctx.LoginName)
                ' The login is offered for removal only when it exists, the copy database exists,
                ' and LoginUsage reports that no other online user database maps it. A result of
                ' -1, meaning unknown, keeps it off the list.
                If SilaBranchSeedService.Scalar(m, "SELECT SUSER_ID(@l)", "@l", login) IsNot Nothing Then
                    If exists AndAlso LoginUsage(m, login, copy) = 0 Then
                        AddStep(ctx, "sqllogin", "دخول SQL الخاص بأجهزة الفرع", login, Function() DropLogin(ctx, login, copy))
                    End If
                End If
            End Using
        Catch ex As Data.SqlClient.SqlException
            ' Any SQL or connection failure during this inventory is logged; the SQL steps added
            ' before it are kept.
            ctx.Log?.Invoke("sql inventory: " & ex.GetType().Name)
        Catch ex As InvalidOperationException
            ctx.Log?.Invoke("sql inventory: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' The branch-copy rules applied to the database itself: it
    ''' carries the branch server registry of a copy. Without it the
    ''' name proves nothing, and dropping is refused.
    ''' </summary>
    Private Shared Function IsBranchCopy(m As Data.SqlClient.SqlConnection, database As String) As Boolean
        Try
            ' QUOTENAME forms the three-part name "[db].dbo.TblSilaBranchServer", and OBJECT_ID
            ' with type U is non-null only when that user table exists in the named database. An
            ' SQL error counts as not a copy.
            Return SilaBranchSeedService.Scalar(m, "SELECT OBJECT_ID(QUOTENAME(@n)+N'.dbo.TblSilaBranchServer',N'U')", "@n", database) IsNot Nothing
        Catch ex As Data.SqlClient.SqlException
            Return False
        End Try
    End Function

    Private Shared Sub ReadCopyState(ctx As Context, copyDb As String)
        Try
            ' Opens the copy database itself to read its stored state. Every SQL or connection
            ' error is swallowed, which leaves no rollback paths and no login name.
            Using c As New Data.SqlClient.SqlConnection(SilaBranchSeedService.DatabaseConnection(ctx.AdminCs, copyDb))
                c.Open()
                Dim state = VelratoBranchServerStore.TryReadState(c, Nothing)
                If state IsNot Nothing Then
                    If Not String.IsNullOrWhiteSpace(state.RollbackBackupPath) Then ctx.RollbackPaths.Add(state.RollbackBackupPath)
                    If Not String.IsNullOrWhiteSpace(state.LoginName) Then ctx.LoginName = state.LoginName
                End If
            End Using
        Catch ex As Data.SqlClient.SqlException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Shared Function FindRollbackFiles(m As Data.SqlClient.SqlConnection, ctx As Context, copyDb As String) As List(Of String)
        Dim result As New List(Of String)()
        For Each path In ctx.RollbackPaths
            ' A recorded rollback path is kept only if its file name contains
            ' "_SilaBranchRollback_" and the server reports that the file exists.
            If IO.Path.GetFileName(path).IndexOf("_SilaBranchRollback_", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso
               ServerFileExists(m, path) AndAlso Not result.Contains(path) Then
                result.Add(path)
            End If
        Next
        Try
            ' The instance's default backup folder is also scanned, so rollback files not recorded
            ' in the state are found too.
            Dim rootFolder = InstanceBackupFolder(m)
            If rootFolder.Length > 0 Then
                Dim prefix = SafeName(copyDb) & "_SilaBranchRollback_"
                ' xp_dirtree with depth 1 and the file flag set returns one row per entry in the
                ' folder: its name, depth and whether it is a file.
                Dim dirs = SilaBranchSeedService.Table(m, "EXEC master.sys.xp_dirtree @p,1,1", "@p", rootFolder)
                For Each row As DataRow In dirs.Rows
                    Dim leaf = Convert.ToString(row(0), Globalization.CultureInfo.InvariantCulture)
                    ' Only files named with the copy's SafeName prefix and ending in .bak count.
                    ' For the copy "Shop Main", for example, the prefix is
                    ' "Shop_Main_SilaBranchRollback_".
                    If Convert.ToInt32(row(2), Globalization.CultureInfo.InvariantCulture) = 1 AndAlso
                       leaf.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) AndAlso leaf.EndsWith(".bak", StringComparison.OrdinalIgnoreCase) Then
                        Dim full = rootFolder.TrimEnd("\"c) & "\" & leaf
                        If Not result.Any(Function(f) String.Equals(f, full, StringComparison.OrdinalIgnoreCase)) Then result.Add(full)
                    End If
                Next
            End If
        Catch ex As Data.SqlClient.SqlException
        End Try
        Return result
    End Function

    Private Shared Function InstanceBackupFolder(m As Data.SqlClient.SqlConnection) As String
        Try
            ' Reads the instance's BackupDirectory setting from its registry key. The trailing
            ' backslash is trimmed so callers can append "\" and a file name; an error or a
            ' missing value gives an empty string.
            Dim t = SilaBranchSeedService.Table(m, "DECLARE @d nvarchar(4000); EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',N'Software\Microsoft\MSSQLServer\MSSQLServer',N'BackupDirectory',@d OUTPUT; SELECT @d;")
            If t.Rows.Count = 1 AndAlso Not t.Rows(0).IsNull(0) Then Return Convert.ToString(t.Rows(0)(0), Globalization.CultureInfo.InvariantCulture).TrimEnd("\"c)
        Catch ex As Data.SqlClient.SqlException
        End Try
        Return String.Empty
    End Function

    Private Shared Function ServerFileExists(m As Data.SqlClient.SqlConnection, path As String) As Boolean
        Try
            Dim t = SilaBranchSeedService.Table(m, "EXEC master.dbo.xp_fileexist @p", "@p", path)
            ' The first column of xp_fileexist's result is 1 when the path is an existing file.
            Return t.Rows.Count > 0 AndAlso Convert.ToInt32(t.Rows(0)(0), Globalization.CultureInfo.InvariantCulture) = 1
        Catch ex As Data.SqlClient.SqlException
            Return False
        End Try
    End Function

    Private Shared Function LoginUsage(m As Data.SqlClient.SqlConnection, login As String, exceptDatabase As String) As Integer
        ' Returns 1 when another database maps the login and 0 when none does. After four SQL
        ' failures 500 ms apart it returns -1, which callers treat as unknown and never as unused.
        For attempt = 1 To 4
            Try
                ' Builds one "SELECT 1 ... UNION ALL" branch for each online user database
                ' (database_id above 4 leaves out the system databases) other than the excluded
                ' one, joining its users to the server login by SID. The closing "WHERE 1=0"
                ' select ends the last UNION ALL and keeps the query valid when no database
                ' qualifies. A returned row means the login is still in use.
                Return If(SilaBranchSeedService.Scalar(m, "DECLARE @sql nvarchar(max)=N''; SELECT @sql=@sql+N'SELECT 1 AS F FROM '+QUOTENAME(name)+N'.sys.database_principals p JOIN sys.server_principals s ON s.sid=p.sid WHERE s.name=@l UNION ALL ' FROM sys.databases WHERE database_id>4 AND state_desc=N'ONLINE' AND name<>@d; SET @sql=N'SELECT TOP(1) F FROM ('+@sql+N'SELECT CONVERT(int,NULL) AS F WHERE 1=0) x'; EXEC sys.sp_executesql @sql,N'@l nvarchar(128)',@l=@l;",
                    "@l", login, "@d", exceptDatabase) IsNot Nothing, 1, 0)
            Catch ex As Data.SqlClient.SqlException
                Threading.Thread.Sleep(500)
            End Try
        Next
        Return -1
    End Function

    Private Shared Function DropDb(ctx As Context, name As String) As String
        Try
            Using m As New Data.SqlClient.SqlConnection(ctx.AdminCs)
                m.Open()
                ' The database is set to single user with immediate rollback, which disconnects
                ' other sessions, but only while it is ONLINE; then it is dropped. The IF guard
                ' makes a second run harmless when the database is already gone.
                SilaBranchSeedService.Exec(m, "IF DB_ID(" & Lit(name) & ") IS NOT NULL BEGIN IF EXISTS(SELECT 1 FROM sys.databases WHERE name=" & Lit(name) & " AND state_desc=N'ONLINE') ALTER DATABASE " & Q(name) & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE; DROP DATABASE " & Q(name) & "; END")
                If SilaBranchSeedService.Scalar(m, "SELECT DB_ID(@d)", "@d", name) IsNot Nothing Then Return "القاعدة ما زالت موجودة."
            End Using
        Catch ex As Data.SqlClient.SqlException
            Return "تعذر حذف القاعدة: " & SilaBranchSeedService.SqlNumbers(ex)
        End Try
        ' After a successful drop, all connection pools are cleared so pooled connections to the
        ' dropped database are discarded.
        Data.SqlClient.SqlConnection.ClearAllPools()
        Return String.Empty
    End Function

    Private Shared Function DeleteServerFile(ctx As Context, path As String) As String
        Try
            Using m As New Data.SqlClient.SqlConnection(ctx.AdminCs)
                m.Open()
                ' With type 0, xp_delete_file deletes a backup file on the server's own file
                ' system. The file's presence is checked again afterwards.
                SilaBranchSeedService.Exec(m, "EXEC master.dbo.xp_delete_file 0, @p", "@p", path)
                If ServerFileExists(m, path) Then Return "الملف ما زال موجودًا."
            End Using
        Catch ex As Data.SqlClient.SqlException
            Return "تعذر حذف الملف: " & SilaBranchSeedService.SqlNumbers(ex)
        End Try
        Return String.Empty
    End Function

    Private Shared Function DropLogin(ctx As Context, login As String, exceptDatabase As String) As String
        Try
            Using m As New Data.SqlClient.SqlConnection(ctx.AdminCs)
                m.Open()
                ' Usage is checked again at removal time, because another database may have
                ' started using the login since the inventory.
                Dim usage = LoginUsage(m, login, exceptDatabase)
                ' A login still in use is kept and only logged. The empty return makes Apply
                ' record the item as removed.
                If usage = 1 Then
                    ctx.Log?.Invoke("login " & login & " kept: another database uses it")
                    Return String.Empty
                End If
                ' An unknown usage leaves the login in place and the item pending, asking for a
                ' later run.
                If usage < 0 Then Return "تعذر التأكد من أن قاعدة أخرى لا تستعمل هذا الدخول؛ أعد التنظيف بعد قليل."
                SilaBranchSeedService.Exec(m, "IF SUSER_ID(" & Lit(login) & ") IS NOT NULL DROP LOGIN " & Q(login))
                If SilaBranchSeedService.Scalar(m, "SELECT SUSER_ID(@l)", "@l", login) IsNot Nothing Then Return "الدخول ما زال موجودًا."
            End Using
        Catch ex As Data.SqlClient.SqlException
            Return "تعذر حذف الدخول: " & SilaBranchSeedService.SqlNumbers(ex)
        End Try
        Return String.Empty
    End Function

    Private Shared Sub AddCompanySide(ctx As Context)
        ' Without a company connection, none of the company-side rows, secrets or link logins are
        ' looked at.
        If String.IsNullOrWhiteSpace(ctx.Options.CompanyConnection) Then Return
        Dim branch = ctx.Options.BranchId
        ' A branch of 0 means every branch: each query uses "@b=0 OR BranchID=@b".
        If branch <= 0 Then branch = If(ctx.Profile Is Nothing, 0, ctx.Profile.BranchID)
        Dim cs = ctx.Options.CompanyConnection
        Try
            Using c As New Data.SqlClient.SqlConnection(cs)
                c.Open()
                ' Each count query first checks that its table exists, so an older company
                ' database without that table counts 0.
                Dim local = CountRows(c, "IF OBJECT_ID(N'dbo.TblSilaBranchLocalCopy',N'U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.TblSilaBranchLocalCopy WHERE (@b=0 OR BranchID=@b)", branch)
                If local > 0 Then AddStep(ctx, "company", "تسجيل النسخة المحلية في الشركة (" & local.ToString(Globalization.CultureInfo.InvariantCulture) & ")", "TblSilaBranchLocalCopy", Function() RemoveCompanyRegistry(ctx, cs, branch))
                ' The seed link rows are counted and deleted for every branch. @b is bound but
                ' this query does not use it.
                If CountRows(c, "IF OBJECT_ID(N'dbo.TblSilaBranchSeedLink',N'U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.TblSilaBranchSeedLink", branch) > 0 Then AddStep(ctx, "company", "رابط نسخة لم يكتمل في الشركة", "TblSilaBranchSeedLink", Function() RunCompany(cs, "DELETE dbo.TblSilaBranchSeedLink;"))
                Dim logins = LinkLogins(c, ctx.Database, branch)
                ' Secrets are counted only for the link logins found. The login names are spliced
                ' in as literals, and the delete step below uses the same list.
                Dim secrets = If(logins.Count > 0, CountRows(c, "IF OBJECT_ID(N'dbo.TblSilaBranchLinkSecret',N'U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.TblSilaBranchLinkSecret WHERE LoginName IN (" & String.Join(",", logins.Select(Function(l) Lit(l))) & ")", branch), 0)
                If secrets > 0 Then AddStep(ctx, "company", "كلمة دخول الفرع المحفوظة في الشركة", "TblSilaBranchLinkSecret", Function() RunCompany(cs, "DELETE dbo.TblSilaBranchLinkSecret WHERE LoginName IN (" & String.Join(",", logins.Select(Function(l) Lit(l))) & ");"))
                ' Each matching link login gets its own step, so one login that cannot be dropped
                ' does not hold back the others.
                For Each value In logins
                    AddStep(ctx, "companylogin", "دخول SQL الخاص بربط الفرع بالشركة", value, Function() DropCompanyLogin(cs, value))
                Next

                ' Company-made backups for this branch are listed only
                ' when the tool is sysadmin on that instance.
                AddCompanyCopyBackups(ctx, cs, c, branch)
            End Using
        Catch ex As Data.SqlClient.SqlException
            ctx.Log?.Invoke("company inventory: " & ex.GetType().Name)
        Catch ex As InvalidOperationException
            ctx.Log?.Invoke("company inventory: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>Lists the company-made backup files of the registered
    ''' local copies. Without sysadmin rights on the company instance
    ''' nothing is listed.</summary>
    Private Shared Sub AddCompanyCopyBackups(ctx As Context, cs As String, c As Data.SqlClient.SqlConnection, branch As Integer)
        Try
            Dim ids As New List(Of Integer)()
            ' A known branch is used directly; otherwise every branch ID in the registry table is
            ' collected.
            If branch > 0 Then
                ids.Add(branch)
            Else
                ' Without the table, "SELECT 0 WHERE 1=0" returns an empty result, which leaves
                ' the ID list empty.
                Using cmd As New Data.SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.TblSilaBranchLocalCopy',N'U') IS NULL SELECT 0 WHERE 1=0 ELSE SELECT BranchID FROM dbo.TblSilaBranchLocalCopy", c) With {.CommandTimeout = 30}
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            ids.Add(r.GetInt32(0))
                        End While
                    End Using
                End Using
            End If
            If ids.Count = 0 Then Return
            Dim master = SilaBranchSeedService.MasterConnection(cs)
            ' Listing and deleting server files needs sysadmin on the company instance. Without
            ' it, the method returns without adding anything.
            If Not VelratoBranchRemoteCopy.IsSysadmin(master) Then Return
            Using m As New Data.SqlClient.SqlConnection(master)
                m.Open()
                Dim folder = InstanceBackupFolder(m)
                If folder.Length = 0 Then Return
                Dim dirs = SilaBranchSeedService.Table(m, "EXEC master.sys.xp_dirtree @p,1,1", "@p", folder)
                For Each row As DataRow In dirs.Rows
                    Dim leaf = Convert.ToString(row(0), Globalization.CultureInfo.InvariantCulture)
                    ' Rows that are not files, such as subfolders, are skipped.
                    If Convert.ToInt32(row(2), Globalization.CultureInfo.InvariantCulture) <> 1 Then Continue For
                    For Each id In ids
                        ' The anchored pattern ties a file to one branch. For ID 7,
                        ' "SilaBranchCopy_7.bak" and "SilaBranchCopy_7_s1of3.bak" match, while
                        ' "SilaBranchCopy_17.bak" does not.
                        If Regex.IsMatch(leaf, "^SilaBranchCopy_" & id.ToString(Globalization.CultureInfo.InvariantCulture) & "(_s\d+of\d+)?\.bak$", RegexOptions.IgnoreCase) Then
                            Dim full = folder & "\" & leaf
                            Dim admin = master
                            ' The files sit on the company instance, so the step gets its own
                            ' minimal Context whose only value is the company master connection;
                            ' DeleteServerFile reads nothing else.
                            AddStep(ctx, "sqlbak", "نسخة الشركة المصنوعة للفرع", full, Function() DeleteServerFile(New Context() With {.AdminCs = admin}, full))
                        End If
                    Next
                Next
            End Using
        Catch ex As Data.SqlClient.SqlException
            ctx.Log?.Invoke("company copy backups: " & ex.GetType().Name)
        Catch ex As InvalidOperationException
            ctx.Log?.Invoke("company copy backups: " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function CountRows(c As Data.SqlClient.SqlConnection, sql As String, branch As Integer) As Integer
        Using cmd As New Data.SqlClient.SqlCommand(sql, c) With {.CommandTimeout = 30}
            cmd.Parameters.Add("@b", SqlDbType.Int).Value = branch
            Return Convert.ToInt32(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Shared Function LinkLogins(c As Data.SqlClient.SqlConnection, companyDatabase As String, branch As Integer) As List(Of String)
        Dim result As New List(Of String)()
        ' The suffix is the part of the branch-0 link login name from its last underscore on.
        ' Every login ending with it belongs to this company database, whatever its branch.
        Dim suffix = SilaBranchSeedService.LinkLoginName(companyDatabase, 0)
        suffix = suffix.Substring(suffix.LastIndexOf("_"c))
        ' "[_]" makes the underscore literal in LIKE, where it would otherwise match any
        ' character. type='S' limits the list to SQL logins.
        Using cmd As New Data.SqlClient.SqlCommand("SELECT name FROM sys.server_principals WHERE name LIKE N'SilaBranchLink[_]%' AND type='S'", c) With {.CommandTimeout = 30}
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim login = r.GetString(0)
                    ' With a branch given, only that branch's exact link login name is kept.
                    If login.EndsWith(suffix, StringComparison.OrdinalIgnoreCase) AndAlso
                       (branch <= 0 OrElse String.Equals(login, SilaBranchSeedService.LinkLoginName(companyDatabase, branch), StringComparison.OrdinalIgnoreCase)) Then result.Add(login)
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Runs one company-side statement on a fresh connection. An SQL error becomes a message
    ''' carrying the error numbers.
    ''' </summary>
    Private Shared Function RunCompany(cs As String, sql As String) As String
        Try
            Using c As New Data.SqlClient.SqlConnection(cs)
                c.Open()
                Using cmd As New Data.SqlClient.SqlCommand(sql, c) With {.CommandTimeout = 60}
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Data.SqlClient.SqlException
            Return "تعذر على الشركة: " & SilaBranchSeedService.SqlNumbers(ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Retires the desktop devices registered for the copy's machines,
    ''' then removes the company rows that register the local copy.
    ''' </summary>
    Private Shared Function RemoveCompanyRegistry(ctx As Context, cs As String, branch As Integer) As String
        Try
            Using c As New Data.SqlClient.SqlConnection(cs)
                c.Open()
                Dim machines As New List(Of String)()
                ' The SELECT is wrapped in sp_executesql so it compiles only when the MachineKey
                ' column exists. A direct SELECT would fail at compile time on an older table
                ' without the column.
                Using probe As New Data.SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.TblSilaBranchLocalCopy',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSilaBranchLocalCopy',N'MachineKey') IS NOT NULL EXEC sys.sp_executesql N'SELECT MachineKey FROM dbo.TblSilaBranchLocalCopy WHERE MachineKey IS NOT NULL AND (@b=0 OR BranchID=@b)',N'@b int',@b=@branch", c) With {.CommandTimeout = 30}
                    probe.Parameters.Add("@branch", SqlDbType.Int).Value = branch
                    Using r = probe.ExecuteReader()
                        While r.Read()
                            If Not r.IsDBNull(0) AndAlso r.GetString(0).Length > 0 Then machines.Add(r.GetString(0))
                        End While
                    End Using
                End Using
                ' Retirement is best effort; the registry removal must
                ' happen either way.
                For Each machine In machines
                    Try
                        ' For each machine, a cursor stops every running desktop device registered
                        ' to it, calling the stop procedure once per device key. Both objects are
                        ' checked first, so a company database without them runs nothing.
                        Using cmd As New Data.SqlClient.SqlCommand("IF OBJECT_ID(N'sila_web.PosDevice',N'U') IS NOT NULL AND OBJECT_ID(N'sila_web.v1_desktop_device_stop',N'P') IS NOT NULL BEGIN DECLARE @k uniqueidentifier; DECLARE cur CURSOR LOCAL FAST_FORWARD FOR SELECT DeviceKey FROM sila_web.PosDevice WHERE Kind='desktop' AND Machine=@m AND ISNULL(Stopped,0)=0; OPEN cur; FETCH NEXT FROM cur INTO @k; WHILE @@FETCH_STATUS=0 BEGIN EXEC sila_web.v1_desktop_device_stop @k,1,0; FETCH NEXT FROM cur INTO @k; END; CLOSE cur; DEALLOCATE cur; END", c) With {.CommandTimeout = 60}
                            cmd.Parameters.Add("@m", SqlDbType.NVarChar, 128).Value = machine
                            cmd.ExecuteNonQuery()
                        End Using
                    Catch ex As Data.SqlClient.SqlException
                        ' A failure is logged for that machine only, and the loop goes on to the
                        ' next one.
                        ctx.Log?.Invoke("device retire: " & SilaBranchSeedService.SqlNumbers(ex))
                    End Try
                Next

                ' The registry rows are deleted with the same branch filter that was used to count
                ' them.
                Dim sql = "IF OBJECT_ID(N'dbo.TblSilaBranchLocalCopy',N'U') IS NOT NULL DELETE dbo.TblSilaBranchLocalCopy WHERE (@b=0 OR BranchID=@b)"
                Using cmd As New Data.SqlClient.SqlCommand(sql, c) With {.CommandTimeout = 30}
                    cmd.Parameters.Add("@b", SqlDbType.Int).Value = branch
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Data.SqlClient.SqlException
            Return "تعذر على الشركة: " & SilaBranchSeedService.SqlNumbers(ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Drops the link login's user in the company database and then the
    ''' login itself; a login that cannot be dropped is disabled.
    ''' </summary>
    Private Shared Function DropCompanyLogin(cs As String, login As String) As String
        Try
            Using c As New Data.SqlClient.SqlConnection(cs)
                c.Open()
                ' The user is dropped in the connection's own database; DROP USER takes no
                ' variable, so the name is quoted with QUOTENAME into dynamic SQL.
                Dim userSql = "IF DATABASE_PRINCIPAL_ID(@l) IS NOT NULL DECLARE @s nvarchar(400)=N'DROP USER '+QUOTENAME(@l); EXEC(@s);"
                Using cmd As New Data.SqlClient.SqlCommand(userSql, c) With {.CommandTimeout = 60}
                    cmd.Parameters.Add("@l", SqlDbType.NVarChar, 128).Value = login
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' Logins exist at server level, so the same credentials are reused against master,
            ' with pooling off.
            Dim builder As New Data.SqlClient.SqlConnectionStringBuilder(cs) With {.InitialCatalog = "master", .Pooling = False}
            Using c As New Data.SqlClient.SqlConnection(builder.ConnectionString)
                c.Open()
                Dim loginSql = "IF SUSER_ID(@l) IS NOT NULL DECLARE @s nvarchar(400)=N'DROP LOGIN '+QUOTENAME(@l); EXEC(@s);"
                Using cmd As New Data.SqlClient.SqlCommand(loginSql, c) With {.CommandTimeout = 60}
                    cmd.Parameters.Add("@l", SqlDbType.NVarChar, 128).Value = login
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Data.SqlClient.SqlException
            ' Any SQL error above leads here. The login is given a fresh random password and
            ' disabled, so the saved link password stops working even though the login remains.
            Dim detail = SilaBranchSeedService.SqlNumbers(ex)
            ' A login in use cannot be dropped; it gets a new password
            ' and is disabled instead.
            Try
                Dim builder As New Data.SqlClient.SqlConnectionStringBuilder(cs) With {.InitialCatalog = "master", .Pooling = False}
                Using c As New Data.SqlClient.SqlConnection(builder.ConnectionString)
                    c.Open()
                    ' QUOTENAME with a single quote turns the password into a SQL string literal.
                    ' CHECK_POLICY=OFF keeps the server's password policy from rejecting the
                    ' generated password.
                    Dim disableSql = "IF SUSER_ID(@l) IS NOT NULL BEGIN DECLARE @s nvarchar(600)=N'ALTER LOGIN '+QUOTENAME(@l)+N' WITH PASSWORD='+QUOTENAME(@p,'''')+N',CHECK_POLICY=OFF; ALTER LOGIN '+QUOTENAME(@l)+N' DISABLE;'; EXEC(@s); END"
                    Using cmd As New Data.SqlClient.SqlCommand(disableSql, c) With {.CommandTimeout = 60}
                        cmd.Parameters.Add("@l", SqlDbType.NVarChar, 128).Value = login
                        cmd.Parameters.Add("@p", SqlDbType.NVarChar, 128).Value = VelratoBranchServerMachine.NewPassword(24)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                ' The result starts with SoftNote, so Apply counts the login as removed; the
                ' original error numbers are kept in the text.
                Return SoftNote & "دخول الربط مستعمل الآن، فأُوقف (" & detail & ")."
            Catch ex2 As Data.SqlClient.SqlException
                ' When both the drop and the disable fail, both sets of error numbers are returned
                ' and the item stays pending.
                Return "تعذر حذف دخول الربط: " & detail & " / " & SilaBranchSeedService.SqlNumbers(ex2)
            End Try
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Built once by Prepare and shared by every discovery method and every Run closure. Apply
    ''' replaces Log before running steps, so closures that log write into the reset log.
    ''' </summary>
    Private NotInheritable Class Context
        Public Options As VelratoBranchResetOptions
        Public Database As String = String.Empty
        Public Profile As SilaBranchLocalProfile
        Public Server As String = String.Empty
        ''' <summary>
        ''' Starts as the text choice from Prepare and may be replaced by PickCopyDatabase. It names
        ''' the database that is backed up and dropped.
        ''' </summary>
        Public CopyDatabase As String = String.Empty
        Public BranchId As Integer
        ''' <summary>
        ''' Empty when no admin rights were found; AddSql and Backup check this before any SQL work
        ''' on the local instance.
        ''' </summary>
        Public AdminCs As String = String.Empty
        Public SqlRequested As Boolean
        Public StoreFolders As New List(Of String)()
        Public MirrorFolders As New List(Of String)()
        Public Tags As New List(Of String)()
        Public BackupFolder As String = String.Empty
        Public Steps As New List(Of ResetStep)()
        Public Log As Action(Of String)
        Public RollbackPaths As New List(Of String)()
        Public LoginName As String = String.Empty
        ''' <summary>
        ''' Set only when the copy database exists and carries the copy marker; Backup makes a
        ''' database backup only in that case.
        ''' </summary>
        Public HasCopyDb As Boolean
    End Class

    ''' <summary>
    ''' Pairs the item reported to callers with the delegate that removes it.
    ''' </summary>
    Private NotInheritable Class ResetStep
        Public Item As VelratoBranchResetItem
        Public Run As Func(Of String)
    End Class

    ''' <summary>
    ''' Copies everything removed into the backup folder, then removes it,
    ''' writing one log line per item; a success ends with the
    ''' "SILA_BRANCH_RESET_DONE <n> items" line.
    ''' </summary>
    Public Shared Function Apply(options As VelratoBranchResetOptions, Optional log As Action(Of String) = Nothing) As VelratoBranchResetResult
        Dim result As New VelratoBranchResetResult()
        Dim ctx As Context = Nothing
        Try
            ctx = Prepare(options, log)
            result.BackupFolder = ctx.BackupFolder
            result.Items = ctx.Steps.Select(Function(s) s.Item).ToList()
            ' When nothing was found, no backup folder is created and the result is a success with
            ' the NothingLine text.
            If ctx.Steps.Count = 0 Then
                result.Ok = True
                result.Line = NothingLine
                Return result
            End If

            IO.Directory.CreateDirectory(ctx.BackupFolder)
            ' The reset log is kept beside the backups, so the record travels with them.
            Dim logFile = IO.Path.Combine(ctx.BackupFolder, "reset-log.txt")
            Dim write As Action(Of String) =
                Sub(text)
                    Try
                        ' Each line is stamped with UTC time. A log file that cannot be written is
                        ' ignored, and the caller's callback still receives the line.
                        IO.File.AppendAllText(logFile, DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture) & "  " & text & Environment.NewLine, Encoding.UTF8)
                    Catch ex As IO.IOException
                    Catch ex As UnauthorizedAccessException
                    End Try
                    If log IsNot Nothing Then log(text)
                End Sub
            ' From here on, any step closure that logs (DropLogin, RemoveCompanyRegistry) writes
            ' into this file as well.
            ctx.Log = write
            write("reset of " & ctx.Database & "; " & ctx.Steps.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " item(s)")
            For Each s In ctx.Steps
                write("inventory " & s.Item.Number.ToString(Globalization.CultureInfo.InvariantCulture) & " " & s.Item.Kind & " " & s.Item.Detail)
            Next

            ' No step runs unless the whole backup succeeded. On failure nothing is removed and no
            ' tombstone is written.
            Dim backupProblem = Backup(ctx, write)
            If backupProblem.Length > 0 Then
                write("BACKUP FAILED: " & backupProblem & " - nothing removed")
                result.Ok = False
                result.Failure = backupProblem
                result.Line = BackupFailedLine
                Return result
            End If

            ' The tombstone is written once the backup is complete,
            ' before anything is removed.
            WriteTombstone(ctx.Database, "Branch")
            write("tombstone written")

            For Each s In ctx.Steps
                Dim problem As String
                Try
                    ' Each step runs in order. A thrown exception is reduced to its type name and
                    ' marks the item pending; the remaining steps still run.
                    problem = s.Run()
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    problem = ex.GetType().Name
                End Try
                ' An item counts as removed on an empty result, on the cloud-only note starting
                ' "لم تؤكد", or on a SoftNote result; anything else leaves it pending.
                s.Item.Removed = String.IsNullOrEmpty(problem) OrElse problem.StartsWith("لم تؤكد", StringComparison.Ordinal) OrElse problem.StartsWith(SoftNote, StringComparison.Ordinal)
                s.Item.Failure = If(problem, String.Empty)
                write((If(s.Item.Removed, "removed ", "PENDING ")) & s.Item.Number.ToString(Globalization.CultureInfo.InvariantCulture) & " " & s.Item.Kind & " " & s.Item.Detail & If(String.IsNullOrEmpty(problem), String.Empty, "  [" & problem & "]"))
            Next
            ' Written again after the last step, so the tombstone's time is no earlier than the
            ' end of the removals.
            WriteTombstone(ctx.Database, "Branch")

            Dim pending = result.PendingItems.Count
            ' The result is Ok only when no item is pending. The closing line then reports either
            ' full success or the count still waiting for another run.
            result.Ok = pending = 0
            result.Line = If(pending = 0,
                "نُظّف تجهيز العمل دون اتصال من هذا الجهاز. النسخة الاحتياطية في: " & ctx.BackupFolder,
                "نُظّف أكثر التجهيز، وبقي " & pending.ToString(Globalization.CultureInfo.InvariantCulture) & " من الأمور تحتاج إغلاق البرنامج وإعادة التنظيف. النسخة الاحتياطية في: " & ctx.BackupFolder)
            ' The DoneMark line is written whether or not items remain pending, together with the
            ' removed count.
            write(DoneMark & " " & result.RemovedCount.ToString(Globalization.CultureInfo.InvariantCulture) & " items")
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any exception outside the steps lands here, including one thrown by Prepare, in
            ' which case ctx is still Nothing and no log line is attempted.
            result.Ok = False
            result.Failure = ex.GetType().Name & ": " & ex.Message
            result.Line = "تعذر تنظيف هذا الجهاز. لم يُحذف شيء قبل حفظ النسخة الاحتياطية."
            Try
                If ctx IsNot Nothing Then IO.File.AppendAllText(IO.Path.Combine(ctx.BackupFolder, "reset-log.txt"), "ERROR " & ex.GetType().Name & Environment.NewLine, Encoding.UTF8)
            Catch ex2 As IO.IOException
            Catch ex2 As UnauthorizedAccessException
            End Try
        End Try
        Return result
    End Function

    ''' <summary>Copies everything before anything is removed.</summary>
    Private Shared Function Backup(ctx As Context, write As Action(Of String)) As String
        Try
            ' Stops at the first failure and returns its text, which Apply treats as a reason to
            ' remove nothing.
            IO.Directory.CreateDirectory(ctx.BackupFolder)
            Dim machineFolder = IO.Path.Combine(ctx.BackupFolder, "machine")
            ' The profile file and the cloud device file are copied whole, with the entries of any
            ' other companies they hold.
            For Each file In {VelratoBranchProfileStore.FilePath, VelratoBranchCloudDevice.FilePath}
                If IO.File.Exists(file) Then
                    IO.Directory.CreateDirectory(machineFolder)
                    IO.File.Copy(file, IO.Path.Combine(machineFolder, IO.Path.GetFileName(file)), True)
                    write("backup " & IO.Path.GetFileName(file))
                End If
            Next
            Dim storeNumber = 0
            For Each folder In ctx.StoreFolders
                storeNumber += 1
                ' Each store is copied into store\<n>\<folder name>, so a current and a legacy
                ' store with the same leaf name do not merge.
                Dim target = IO.Path.Combine(ctx.BackupFolder, "store", storeNumber.ToString(Globalization.CultureInfo.InvariantCulture), IO.Path.GetFileName(folder.TrimEnd("\"c)))
                ' Each store is copied and checked by CopyTree; one mismatch fails the whole
                ' backup.
                Dim problem = CopyTree(folder, target)
                If problem.Length > 0 Then Return "store copy: " & problem
                write("backup store " & IO.Path.GetFileName(folder.TrimEnd("\"c)))
            Next
            Dim mirrorNumber = 0
            For Each folder In ctx.MirrorFolders
                mirrorNumber += 1
                ' Mirrors go to "mirror1", "mirror2" and so on, each holding the mirror's own
                ' folder name.
                Dim target = IO.Path.Combine(ctx.BackupFolder, "mirror" & mirrorNumber.ToString(Globalization.CultureInfo.InvariantCulture), IO.Path.GetFileName(folder.TrimEnd("\"c)))
                Dim problem = CopyTree(folder, target)
                If problem.Length > 0 Then Return "mirror copy: " & problem
                write("backup mirror " & IO.Path.GetFileName(folder.TrimEnd("\"c)))
            Next
            ' The copy database is backed up only when it was proven and admin rights exist, which
            ' matches the cases where a drop step exists.
            If Not String.IsNullOrEmpty(ctx.AdminCs) AndAlso ctx.HasCopyDb Then
                Dim problem = BackupDatabase(ctx, write)
                If problem.Length > 0 Then Return problem
            End If
            ' Company rows are exported only when a company-kind step was listed and the company
            ' connection is still set.
            If ctx.Steps.Any(Function(s) s.Item.Kind = "company") AndAlso Not String.IsNullOrWhiteSpace(ctx.Options.CompanyConnection) Then
                Dim problem = BackupCompanyRows(ctx, write)
                If problem.Length > 0 Then Return problem
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return ex.GetType().Name & ": " & ex.Message
        End Try
        Return String.Empty
    End Function

    Private Shared Function BackupDatabase(ctx As Context, write As Action(Of String)) As String
        Dim copy = ctx.CopyDatabase
        Try
            Using m As New Data.SqlClient.SqlConnection(ctx.AdminCs)
                m.Open()
                ' The backup is written to a folder that the server can write to; the finally
                ' block below removes it even when a step fails.
                Dim folder = SilaBranchSeedService.CreateServiceFolder(m, "BranchResetBackup")
                Try
                    Dim backupFile = IO.Path.Combine(folder, "copy.bak")
                    ' COPY_ONLY leaves the database's regular backup sequence untouched. INIT and
                    ' FORMAT overwrite any earlier content in the file, and CHECKSUM lets
                    ' VERIFYONLY check the pages.
                    SilaBranchSeedService.Exec(m, "BACKUP DATABASE " & Q(copy) & " TO DISK=" & Lit(backupFile) & " WITH COPY_ONLY,INIT,FORMAT,CHECKSUM")
                    SilaBranchSeedService.Exec(m, "RESTORE VERIFYONLY FROM DISK=" & Lit(backupFile) & " WITH CHECKSUM")
                    Dim target = IO.Path.Combine(ctx.BackupFolder, SafeName(copy) & ".bak")
                    ' The server-written file is then copied by this process, so the service
                    ' folder path must be reachable here as well.
                    IO.File.Copy(backupFile, target, True)
                    ' The copy must be the same size as the verified file and not empty; otherwise
                    ' the backup is reported as failed.
                    If New IO.FileInfo(target).Length <> New IO.FileInfo(backupFile).Length OrElse
                       New IO.FileInfo(target).Length = 0 Then
                        Return "the copied backup differs from the verified one"
                    End If
                    write("backup database " & copy & " verified (" & New IO.FileInfo(target).Length.ToString(Globalization.CultureInfo.InvariantCulture) & " bytes)")
                Finally
                    SilaBranchSeedService.RemoveServiceFolder(folder)
                End Try
            End Using
            Using admin As New Data.SqlClient.SqlConnection(SilaBranchSeedService.DatabaseConnection(ctx.AdminCs, copy))
                admin.Open()
                ' Outbox rows not yet sent are also saved as a CSV file, so their content can be
                ' read without restoring the database. No CSV is written when the export returns
                ' Nothing.
                Dim rows = SilaBranchOutbox.UnsentRowsForExport(admin)
                If rows IsNot Nothing Then
                    WriteCsv(rows, IO.Path.Combine(ctx.BackupFolder, "unsent-outbox.csv"))
                    write("backup unsent outbox rows: " & rows.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture))
                End If
            End Using
        Catch ex As Data.SqlClient.SqlException
            Return "database backup: " & SilaBranchSeedService.SqlNumbers(ex)
        Catch ex As IO.IOException
            Return "database backup: " & ex.GetType().Name
        Catch ex As UnauthorizedAccessException
            Return "database backup: " & ex.GetType().Name
        End Try
        Return String.Empty
    End Function

    Private Shared Function BackupCompanyRows(ctx As Context, write As Action(Of String)) As String
        Try
            Using c As New Data.SqlClient.SqlConnection(ctx.Options.CompanyConnection)
                c.Open()
                ' Without the registry table there is nothing to export, and the backup step
                ' counts as done.
                If SilaBranchSeedService.Scalar(c, "SELECT OBJECT_ID(N'dbo.TblSilaBranchLocalCopy',N'U')") Is Nothing Then Return String.Empty
                ' Every registry row is exported, for all branches, ordered by branch.
                Dim rows = SilaBranchSeedService.Table(c, "SELECT BranchID,ServerName,DatabaseName,MachineName,LoginName,RegisteredUtc,LastRefreshUtc,ProgramVersion FROM dbo.TblSilaBranchLocalCopy ORDER BY BranchID")
                WriteCsv(rows, IO.Path.Combine(ctx.BackupFolder, "company-registry.csv"))
                write("backup company registry rows: " & rows.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture))
            End Using
        Catch ex As Data.SqlClient.SqlException
            Return "company backup: " & SilaBranchSeedService.SqlNumbers(ex)
        Catch ex As IO.IOException
            Return "company backup: " & ex.GetType().Name
        Catch ex As UnauthorizedAccessException
            Return "company backup: " & ex.GetType().Name
        End Try
        Return String.Empty
    End Function

    Private Shared Sub WriteCsv(table As DataTable, path As String)
        Dim builder As New StringBuilder()
        ' The header row lists the column names as they are, without quoting.
        builder.AppendLine(String.Join(",", table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
        For Each row As DataRow In table.Rows
            builder.AppendLine(String.Join(",", row.ItemArray.Select(Function(v) CsvCell(v))))
        Next
        ' UTF-8 with a BOM, so Arabic text in the cells is read correctly by tools that look for
        ' the mark.
        IO.File.WriteAllText(path, builder.ToString(), New UTF8Encoding(True))
    End Sub

    Private Shared Function CsvCell(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return String.Empty
        Dim text = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        ' A cell is quoted only if it holds a comma, a quote or a line break, and inner quotes are
        ' doubled. For example, He said "hi", ok becomes "He said ""hi"", ok".
        If text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            text = """" & text.Replace("""", """""") & """"
        End If
        Return text
    End Function

    Private Shared Function CopyTree(source As String, target As String) As String
        Try
            ' Copies every file, keeping its relative path, and adds up the sizes of the copies. A
            ' source with no files gives an empty target and succeeds.
            Dim files = IO.Directory.GetFiles(source, "*", IO.SearchOption.AllDirectories)
            Dim bytes As Long = 0
            Dim root = IO.Path.GetFullPath(source).TrimEnd("\"c) & "\"
            For Each path In files
                ' The relative path is cut from the full path after the source root plus a single
                ' backslash. For example, "C:\S\a\b.txt" under root "C:\S\" gives "a\b.txt".
                Dim relative = IO.Path.GetFullPath(path).Substring(root.Length)
                Dim copy = IO.Path.Combine(target, relative)
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(copy))
                IO.File.Copy(path, copy, True)
                bytes += New IO.FileInfo(copy).Length
            Next
            Dim copied = If(IO.Directory.Exists(target), IO.Directory.GetFiles(target, "*", IO.SearchOption.AllDirectories), New String() {})
            ' The target must end up holding exactly as many files as the source, so any file
            ' already in the target also makes the check fail.
            If copied.Length <> files.Length Then Return "file count differs"
            ' The copied bytes must equal the source's total size, which catches a truncated copy
            ' that an exception did not report.
            If files.Sum(Function(p) New IO.FileInfo(p).Length) <> bytes Then Return "byte count differs"
        Catch ex As IO.IOException
            Return ex.GetType().Name
        Catch ex As UnauthorizedAccessException
            Return ex.GetType().Name
        End Try
        Return String.Empty
    End Function

End Class
