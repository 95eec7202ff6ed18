' Runs a background loop that backs up each company database on the local SQL Server, zips it, and
' uploads it in chunks to a remote service over HTTP. Start captures an OffsiteContext once, then
' every 20 minutes asks IsDue, using the persisted OffsiteState, whether RunCycleAsync should run.
' RunNowAsync and RunForSupportAsync run the same cycle on demand with a fresh capture. The shared
' _busy flag stops cycles from overlapping across all entry points, and _lastState carries status
' text that LastState joins with the saved success time. Each cycle opens a session, then for each
' database it backs up, compresses, hashes, opens an upload, sends chunks and completes, always
' deleting its temporary files.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' يرفع نسخ شركات كل جهاز لطرف بعيد إلى السيرفر المركزي ليلًا، ليبقى بُعد
''' المسافة بين الموقعين محفوظ عند انقطاع النت أو الكهرباء.
''' </summary>
Public NotInheritable Class SilaOffsiteBackupWorker
    ''' <summary>منصة فحص لتمرير HTTP وهمية. تبقى Nothing في التشغيل الحقيقي ليبقى المسار السحابي كما هو.</summary>
    Friend Shared TestHandler As HttpMessageHandler
    ''' <summary>الحد الأعلى لعدد قواعد الشركات المرفوعة في الدورة الواحدة.</summary>
    Private Const MaxDatabases As Integer = 30
    ''' <summary>
    ''' Serializes Start and Stop so two concurrent starts cannot both create a loop.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object
    ''' <summary>
    ''' Source for the current loop's token; Stop cancels it.
    ''' </summary>
    Private Shared _cancellation As CancellationTokenSource
    ''' <summary>
    ''' The running loop; Start refuses to create a second one while this is not completed.
    ''' </summary>
    Private Shared _running As Task
    ''' <summary>
    ''' 0 when idle and 1 while a cycle runs, swapped atomically by RunCycleAsync so nightly, manual
    ''' and support runs never overlap.
    ''' </summary>
    Private Shared _busy As Integer
    ''' <summary>
    ''' Written from loop and cycle threads without the lock; read through LastState.
    ''' </summary>
    Private Shared _lastState As String = "لم يبدأ بعد"

    ''' <summary>
    ''' Pause between IsDue checks in the loop.
    ''' </summary>
    Private Shared ReadOnly CheckEvery As TimeSpan = TimeSpan.FromMinutes(20)
    ''' <summary>
    ''' Minimum gap IsDue enforces after any recorded attempt, successful or not.
    ''' </summary>
    Private Shared ReadOnly RetryAfter As TimeSpan = TimeSpan.FromMinutes(30)

    ''' <summary>نص الحالة كما سيُقرأ في شاشة التفعيل.</summary>
    Public Shared ReadOnly Property LastState As String
        Get
            ' Reloaded on every read so the text reflects what the latest cycle saved.
            Dim state = OffsiteState.Load()
            If state.LastSuccessUtc.HasValue Then
                ' The summary is the local success time, formatted invariantly, plus the database
                ' count, then the current status; _lastState is empty after a clean cycle, so only
                ' the summary shows.
                Return "آخر رفع إلى خادم سيلا: " &
                    state.LastSuccessUtc.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture) &
                    " — " & state.LastDatabases & " قواعد. " & _lastState
            End If

            Return _lastState
        End Get
    End Property

    ''' <summary>
    ''' Built once by Capture; the loop reuses the same instance for every cycle, so setting changes
    ''' take effect only after Stop and Start.
    ''' </summary>
    Private NotInheritable Class OffsiteContext
        Public Property ActivationCode As String
        Public Property Fingerprint As String
        Public Property LegacyFingerprint As String
        Public Property DeviceName As String
        Public Property ServiceUrl As String
        Public Property CentralConnection As String
        Public Property RegistryDatabase As String
        Public Property Folder As String
    End Class

    ''' <param name="reason">سبب عدم قدرة هذا الجهاز على الرفع، ليفهمه المدير بدل العدّاد الصامت.</param>
    Private Shared Function Capture(ByRef reason As String) As OffsiteContext
        ' Cleared first so a successful capture reports an empty reason.
        reason = String.Empty

        ' Checks run in order and the first failing one returns its reason with Nothing; any
        ' exception becomes a reason naming only the exception type.
        Try

            If SilaCloudRuntime.IsOnline Then
                reason = "الشركة أونلاين؛ نسخها الاحتياطي على الخادم مباشرة."
                Return Nothing
            End If
            If Not SilaCloudRuntime.SupportsOnline Then
                reason = "الرفع إلى خادم سيلا غير متاح لهذا الإصدار."
                Return Nothing
            End If

            Dim activationCode = If(GlobalVariables.ActivationKeyCode, String.Empty).Trim()
            ' Empty codes and codes starting with "CLOUD-" (any case) are rejected.
            If activationCode.Length = 0 OrElse
               activationCode.StartsWith("CLOUD-", StringComparison.OrdinalIgnoreCase) Then
                reason = "هذا الجهاز غير مفعّل بكود سيلا."
                Return Nothing
            End If

            Dim legacyFingerprint = SilaActivationRuntime.GetCurrentDeviceFingerprint()
            If String.IsNullOrWhiteSpace(legacyFingerprint) Then
                reason = "تعذر قراءة بصمة الجهاز."
                Return Nothing
            End If
            ' The fingerprint chosen by AcceptedOr goes out as DeviceFingerprint; the raw one is
            ' kept and sent alongside it as LegacyDeviceFingerprint.
            Dim fingerprint = SilaDeviceIdentity.AcceptedOr(legacyFingerprint.Trim())

            Dim serviceUrl = SilaCloudRuntime.ServiceUrl
            If String.IsNullOrWhiteSpace(serviceUrl) Then
                reason = "عنوان خادم سيلا غير مضبوط."
                Return Nothing
            End If

            Dim registry = Convert.ToString(VelratoConnectionSettings.Company_db)
            If String.IsNullOrWhiteSpace(registry) Then
                reason = "قاعدة الشركات غير معروفة."
                Return Nothing
            End If

            ' Connects to the registry database with a 15-second connect timeout; with no name_sa,
            ' Windows authentication is used instead of a SQL login.
            Dim builder As New SqlConnectionStringBuilder With {
                .DataSource = VelratoConnectionSettings.server_name,
                .InitialCatalog = registry,
                .ConnectTimeout = 15
            }
            If String.IsNullOrWhiteSpace(VelratoConnectionSettings.name_sa) Then
                builder.IntegratedSecurity = True
            Else
                builder.UserID = VelratoConnectionSettings.name_sa
                builder.Password = VelratoConnectionSettings.pas_sa
                builder.IntegratedSecurity = False
            End If

            Dim sharing = Convert.ToString(SharingPath)
            ' Every "\DATA" folder is removed, case-sensitively, to reach the install root.
            Dim rootFolder = If(String.IsNullOrWhiteSpace(sharing), Application.StartupPath, VelratoServiceConnectionConfig.WithoutDataFolder(sharing))

            ' Staging goes under BakUps\Offsite in the root, e.g. a sharing path C:\App\DATA gives
            ' C:\App\BakUps\Offsite; with no sharing path the startup folder is the root.
            Return New OffsiteContext() With {
                .ActivationCode = activationCode,
                .Fingerprint = fingerprint.Trim(),
                .LegacyFingerprint = legacyFingerprint.Trim(),
                .DeviceName = Environment.MachineName,
                .ServiceUrl = serviceUrl,
                .CentralConnection = builder.ConnectionString,
                .RegistryDatabase = registry,
                .Folder = Path.Combine(rootFolder, "BakUps", "Offsite")
            }
        Catch ex As Exception
            reason = "تعذر تجهيز الرفع: " & ex.GetType().Name
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does nothing while a loop is still running; when Capture fails, only the reason is stored
    ''' and no loop is started.
    ''' </summary>
    Public Shared Sub Start()
        SyncLock Gate
            If _running IsNot Nothing AndAlso Not _running.IsCompleted Then Return

            Dim reason As String = Nothing
            Dim context = Capture(reason)
            If context Is Nothing Then
                _lastState = reason
                Return
            End If

            _cancellation = New CancellationTokenSource()
            Dim token = _cancellation.Token
            _lastState = "بانتظار موعد الرفع الليلي"
            ' The loop waits 5 minutes before its first check; cancellation during that wait ends
            ' it quietly.
            _running = Task.Run(Async Function() As Task
                                    Try
                                        Await Task.Delay(TimeSpan.FromMinutes(5), token).ConfigureAwait(False)
                                    Catch ex As OperationCanceledException
                                        Return
                                    End Try

                                    Do While Not token.IsCancellationRequested
                                        Try
                                            If IsDue(OffsiteState.Load(), DateTime.Now) Then
                                                Await RunCycleAsync(context, token).ConfigureAwait(False)
                                            End If
                                        Catch ex As OperationCanceledException When token.IsCancellationRequested
                                            Exit Do
                                        Catch ex As Exception
                                            ' Overwrites whatever status the cycle set, leaving
                                            ' only the exception type.
                                            _lastState = "تعذر الرفع: " & ex.GetType().Name
                                        End Try

                                        Try
                                            Await Task.Delay(CheckEvery, token).ConfigureAwait(False)
                                        Catch ex As OperationCanceledException
                                            Exit Do
                                        End Try
                                    Loop
                                End Function)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Cancels the loop, which exits at its next delay or cancellation check; clearing _running
    ''' lets Start create a new loop at once, while _busy still keeps cycles of the old and new
    ''' loops apart.
    ''' </summary>
    Public Shared Sub [Stop]()
        SyncLock Gate
            _cancellation?.Cancel()
            _running = Nothing
        End SyncLock
    End Sub

    ''' <summary>يقرر هل الآن هو وقت محاولة الرفع، بمعزل عن الساعة ليُختبر بلا انتظار.</summary>
    Friend Shared Function IsDue(state As OffsiteState, now As DateTime) As Boolean
        ' Nothing runs again on the same local day as the last success.
        If state.LastSuccessUtc.HasValue Then
            If state.LastSuccessUtc.Value.ToLocalTime().Date = now.Date Then Return False
        End If

        ' After any attempt, wait RetryAfter, and stop after 3 attempts on the same local day; the
        ' count restarts at 1 on a new day in RunCycleAsync.
        If state.LastAttemptUtc.HasValue Then
            Dim last = state.LastAttemptUtc.Value.ToLocalTime()
            If now - last < RetryAfter Then Return False
            If last.Date = now.Date AndAlso state.AttemptsToday >= 3 Then Return False
        End If

        ' The night window is 20:00 to 05:59 local time.
        Dim nightWindow = now.Hour >= 20 OrElse now.Hour < 6
        ' Catch-up ignores the window: with a last success Monday 01:00 UTC and now Tuesday 14:00
        ' UTC, 37 hours have passed, so it is due in daytime; a machine that never succeeded is
        ' always due once spacing allows.
        Dim catchUp = Not state.LastSuccessUtc.HasValue OrElse
                      (now.ToUniversalTime() - state.LastSuccessUtc.Value) > TimeSpan.FromHours(36)

        Return nightWindow OrElse catchUp
    End Function

    ''' <summary>هل يستطيع هذا الجهاز الرفع أصلًا (مفعّل ويدعم خادم سيلا) ليتحدد ما يراه المدير.</summary>
    Public Shared Function CanUploadFromThisInstall() As Boolean
        ' Capture rereads all settings on every call; the reason is discarded.
        Dim reason As String = Nothing
        Return Capture(reason) IsNot Nothing
    End Function

    ''' <summary>دورة واحدة على حالة محددة — للفحص فقط لا لتشغيل الإنتاج.</summary>
    Friend Shared Function RunCycleForTestAsync(serviceUrl As String, activationCode As String, fingerprint As String,
                                                centralConnection As String, registry As String, folder As String) As Task
        ' No LegacyFingerprint is set, so the session request falls back to Fingerprint; with no
        ' supportResult this counts as a scheduled attempt and saves state.
        Return RunCycleAsync(New OffsiteContext() With {
            .ActivationCode = activationCode,
            .Fingerprint = fingerprint,
            .DeviceName = "QA",
            .ServiceUrl = serviceUrl,
            .CentralConnection = centralConnection,
            .RegistryDatabase = registry,
            .Folder = folder
        }, CancellationToken.None)
    End Function

    ''' <summary>
    ''' The registry database comes first, followed by distinct company databases that are named and
    ''' exist on the server; names equal ignoring case are kept once.
    ''' </summary>
    Private Shared Function ListDatabases(context As OffsiteContext) As List(Of String)
        Dim result As New List(Of String) From {context.RegistryDatabase}

        Using connection As New SqlConnection(context.CentralConnection)
            connection.Open()
            Using command As New SqlCommand("SELECT DISTINCT databasename FROM dbo.COMPANY WHERE ISNULL(databasename,N'')<>N'' AND DB_ID(databasename) IS NOT NULL", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' The query excludes NULL and empty names, so GetString does not meet a
                        ' NULL here.
                        Dim name = reader.GetString(0).Trim()
                        If name.Length > 0 AndAlso Not result.Contains(name, StringComparer.OrdinalIgnoreCase) Then
                            result.Add(name)
                        End If
                    End While
                End Using
            End Using
        End Using

        ' The cap includes the registry, so at most 29 company databases follow it; with 40
        ' listed, the last 11 are dropped in reader order.
        Return result.Take(MaxDatabases).ToList()
    End Function

    ''' <summary>
    ''' Any character other than a letter, digit, underscore or hyphen becomes an underscore, e.g.
    ''' "Acme Co.1" becomes "Acme_Co_1"; letters of any script are kept.
    ''' </summary>
    Private Shared Function SafeName(database As String) As String
        Return New String(database.Select(Function(c As Char) If(Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c, c, "_"c)).ToArray())
    End Function

    Private Shared Sub BackupDatabase(context As OffsiteContext, database As String, bakPath As String)
        ' Runs on master with the same credentials; the database name is bracket-quoted with "]"
        ' doubled, and the path goes in as a parameter.
        Dim builder As New SqlConnectionStringBuilder(context.CentralConnection) With {.InitialCatalog = "master"}
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            Dim safe = database.Replace("]", "]]")
            ' COPY_ONLY leaves the server's regular backup sequence untouched, INIT overwrites any
            ' file at the path, and CHECKSUM has the server verify pages while writing.
            Using command As New SqlCommand("BACKUP DATABASE [" & safe & "] TO DISK=@path WITH COPY_ONLY,INIT,CHECKSUM", connection)
                ' Zero means no command timeout; only the cancellation token around the Task.Run
                ' can stop waiting.
                command.CommandTimeout = 0
                command.Parameters.Add("@path", SqlDbType.NVarChar, 4000).Value = bakPath
                command.ExecuteNonQuery()
            End Using
        End Using

        ' The SQL Server process writes the file, so the folder must be the same path for it and
        ' for this process, or this check throws.
        If Not File.Exists(bakPath) Then Throw New IOException("Backup file was not written.")
    End Sub

    Private Shared Function PostJsonAsync(http As HttpClient, route As String, body As Object,
                                          sessionToken As String, token As CancellationToken) As Task(Of JObject)
        ' Serializes the anonymous object to UTF-8 JSON; a count of -1 makes PostAsync send the
        ' whole array.
        Return PostAsync(http, route, Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(body)), 0, -1, "application/json", sessionToken, token)
    End Function

    ''' <summary>
    ''' Pulls the "error" field from a failed response into the exception message; non-JSON or
    ''' missing fields give an empty string.
    ''' </summary>
    Private Shared Function ServerCode(text As String) As String
        Try
            Dim obj = JObject.Parse(text)
            Dim code = obj("error")
            Return If(code Is Nothing, String.Empty, code.ToString())
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Captures fresh settings and caps the run at 3 hours; without a supportResult it updates
    ''' attempts and the success time just like a nightly run.
    ''' </summary>
    Public Shared Async Function RunNowAsync() As Task(Of String)
        Dim reason As String = Nothing
        Dim context = Capture(reason)
        If context Is Nothing Then Return reason

        Using cycle As New CancellationTokenSource(TimeSpan.FromHours(3))
            ' Continues on the caller's context; non-cancellation errors are absorbed in the
            ' cycle, while a timeout rethrows to the caller.
            Await RunCycleAsync(context, cycle.Token).ConfigureAwait(True)
        End Using

        Return LastState
    End Function

    ''' <summary>
    ''' Uploads one database with force set and its own timeout, reporting through the result
    ''' without touching the saved schedule state.
    ''' </summary>
    Public Shared Async Function RunForSupportAsync(database As String, timeout As TimeSpan) As Task(Of SilaOffsiteSupportResult)

        Dim result As New SilaOffsiteSupportResult()
        Dim reason As String = Nothing
        Dim context = Capture(reason)

        If context Is Nothing Then
            result.StateText = reason
            Return result
        End If

        Using cycle As New CancellationTokenSource(timeout)
            Try
                ' Matched case-insensitively against the listed databases; a name not in the
                ' registry or company list ends with the not-found text.
                Dim selected As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {database}
                Await RunCycleAsync(context, cycle.Token, True, selected, result).ConfigureAwait(True)
            Catch ex As OperationCanceledException
                result.StateText = "انتهت مهلة رفع النسخة."
            Catch ex As Exception
                result.StateText = "تعذّر رفع النسخة: " & ex.GetType().Name
            End Try
        End Using

        ' Guarantees a non-empty message on failure.
        If result.StateText.Length = 0 AndAlso Not result.Success Then result.StateText = "تعذّر رفع النسخة."
        Return result
    End Function

    Private Shared Async Function RunCycleAsync(context As OffsiteContext, token As CancellationToken,
                                                Optional force As Boolean = False,
                                                Optional onlyDatabases As HashSet(Of String) = Nothing,
                                                Optional supportResult As SilaOffsiteSupportResult = Nothing) As Task
        ' A second caller returns at once without loading or saving state.
        If Interlocked.Exchange(_busy, 1) = 1 Then
            _lastState = "الرفع يعمل الآن."
            If supportResult IsNot Nothing Then supportResult.StateText = "الرفع يعمل الآن؛ أعد المحاولة بعد قليل."
            Return
        End If

        ' Loaded only after taking the busy flag, so one cycle at a time writes the state.
        Dim state = OffsiteState.Load()

        Try
            Try
                Dim nowAttempt = DateTime.UtcNow
                ' فقط المحاولات اليومية (لا المتأثرة بضغط العميل) — إن تم تمرير supportResult فحص يدوي.
                If supportResult Is Nothing Then
                    ' Counts scheduled attempts per local day: a last attempt earlier today with a
                    ' count of 2 gives 3, one from yesterday gives 1.
                    state.AttemptsToday = If(state.LastAttemptUtc.HasValue AndAlso state.LastAttemptUtc.Value.ToLocalTime().Date = DateTime.Now.Date, state.AttemptsToday + 1, 1)
                    state.LastAttemptUtc = nowAttempt
                    state.Save()
                End If

                _lastState = "جاري تجهيز النسخ…"

                ' ListDatabases is synchronous and runs on the thread pool.
                Dim databases As List(Of String) = Await Task.Run(Function() ListDatabases(context), token).ConfigureAwait(False)
                ' Filtering keeps the list order and uses the set's case-insensitive comparer.
                If onlyDatabases IsNot Nothing Then databases = databases.Where(Function(name) onlyDatabases.Contains(name)).ToList()
                If databases.Count = 0 Then
                    _lastState = "لا توجد قواعد شركات على هذا الجهاز."
                    If supportResult IsNot Nothing Then supportResult.StateText = "القاعدة المطلوبة غير موجودة على هذا الجهاز."
                    Return
                End If

                Directory.CreateDirectory(context.Folder)

                ' Redirects are disabled on the real handler; the client disposes the handler only
                ' when it made it, so TestHandler survives across cycles.
                Dim handler = If(TestHandler, CType(New HttpClientHandler() With {.AllowAutoRedirect = False}, HttpMessageHandler))
                Dim fallback = TestHandler Is Nothing
                ' The 120-second timeout applies to each request, so each chunk gets its own
                ' limit.
                Using http As New HttpClient(handler, fallback) With {.BaseAddress = SilaCloudPolicy.ServiceUri(context.ServiceUrl), .Timeout = TimeSpan.FromSeconds(120)}
                    http.DefaultRequestHeaders.Add("X-Sila-Product", "Sila")
                    ' The session reply sets the bearer token, chunk size and maximum archive size
                    ' for every later request.
                    Dim session = Await PostJsonAsync(http, "v1/offsite-backups/sessions", New With {.ActivationCode = context.ActivationCode, .DeviceFingerprint = context.Fingerprint, .LegacyDeviceFingerprint = If(context.LegacyFingerprint, context.Fingerprint), .DeviceName = context.DeviceName}, Nothing, token).ConfigureAwait(False)
                    Dim sessionToken = CStr(session("sessionToken"))
                    Dim chunkBytes = CInt(session("chunkBytes"))
                    Dim maxBytes = CLng(session("maxBytes"))
                    Dim uploaded As Integer = 0, skipped As Integer = 0
                    For Each database In databases
                        token.ThrowIfCancellationRequested()
                        _lastState = "جاري نسخ ورفع " & database & "…"
                        Dim outcome = Await UploadDatabaseAsync(http, context, sessionToken, chunkBytes, maxBytes, database, force, token).ConfigureAwait(False)
                        ' AlreadyToday and Skipped both count as skipped.
                        If outcome = OffsiteUploadOutcome.Uploaded Then uploaded += 1 Else skipped += 1
                        ' A support run succeeds on an upload or when the server already holds
                        ' today's copy; a size skip is not success.
                        If supportResult IsNot Nothing AndAlso outcome <> OffsiteUploadOutcome.Skipped Then
                            supportResult.Success = True
                            supportResult.AlreadyOnServerToday = (outcome = OffsiteUploadOutcome.AlreadyToday)
                        End If
                    Next

                    ' A scheduled cycle records success even when every database was skipped; the
                    ' count includes skipped ones.
                    If supportResult Is Nothing Then
                        state.LastSuccessUtc = DateTime.UtcNow
                        state.LastDatabases = uploaded + skipped
                        state.Save()
                    End If
                    ' Empty on a clean run so LastState shows only the success summary.
                    _lastState = If(skipped = 0, String.Empty, skipped & " قاعدة كانت مرفوعة اليوم أو أكبر من الحد.")
                    If supportResult IsNot Nothing Then supportResult.StateText = If(supportResult.Success, "رُفعت نسخة القاعدة إلى خادم سيلا.", "تعذّر رفع النسخة.")
                End Using
            Catch ex As OffsiteRefusedException
                _lastState = ex.Message
                If supportResult IsNot Nothing Then supportResult.StateText = ex.Message
            Catch ex As OperationCanceledException
                _lastState = "توقف الرفع."
                If supportResult IsNot Nothing Then supportResult.StateText = "انتهت مهلة رفع النسخة."
                ' Cancellation is rethrown so the nightly loop exits when stopped and RunNowAsync sees it. Any
                ' other error is swallowed here, so the loop simply retries once IsDue allows it.
                Throw
            Catch ex As Exception
                _lastState = "تعذر الرفع: " & ex.GetType().Name & "؛ يعاد بعد 30 دقيقة."
                If supportResult IsNot Nothing Then supportResult.StateText = "تعذّر رفع النسخة: " & ex.GetType().Name
            End Try
        Finally
            ' Releases the flag on every exit, including the early returns above.
            Interlocked.Exchange(_busy, 0)
        End Try
    End Function

    Private Enum OffsiteUploadOutcome
        Uploaded
        AlreadyToday
        Skipped
    End Enum

    Private Shared Async Function UploadDatabaseAsync(http As HttpClient, context As OffsiteContext, sessionToken As String, chunkBytes As Integer, maxBytes As Long, database As String, force As Boolean, token As CancellationToken) As Task(Of OffsiteUploadOutcome)
        ' Temporary names use local time to the second: SafeName_yyyyMMdd_HHmmss.bak, with a .zip
        ' of the same name beside it.
        Dim name = DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture)
        Dim bakPath = Path.Combine(context.Folder, SafeName(database) & "_" & name & ".bak")
        Dim zipPath = Path.ChangeExtension(bakPath, ".zip")

        Try
            Await Task.Run(Sub() BackupDatabase(context, database, bakPath), token).ConfigureAwait(False)
            ' The archive holds one entry named after the sanitized database.
            Await Task.Run(Sub()
                               Using archive As FileStream = File.Create(zipPath)
                                   Using zip As New ZipArchive(archive, ZipArchiveMode.Create)
                                       Dim entry = zip.CreateEntry(SafeName(database) & ".bak", CompressionLevel.Optimal)
                                       Using backup As FileStream = File.OpenRead(bakPath), destination As Stream = entry.Open()
                                           backup.CopyTo(destination)
                                       End Using
                                   End Using
                               End Using
                           End Sub, token).ConfigureAwait(False)

            ' The .bak is removed before upload to free disk space.
            File.Delete(bakPath)

            Dim length = New FileInfo(zipPath).Length
            ' Compressed size is checked against the server's limit; an oversized archive is
            ' skipped without any upload request.
            If length > maxBytes Then Return OffsiteUploadOutcome.Skipped

            Dim sha As String
            Using stream As FileStream = File.OpenRead(zipPath)
                Using hasher = SHA256.Create()
                    ' Uppercase hex with dashes removed: 64 characters.
                    sha = BitConverter.ToString(hasher.ComputeHash(stream)).Replace("-", "")
                End Using
            End Using

            Dim session = Await PostJsonAsync(http, "v1/offsite-backups/uploads", New With {.DatabaseName = database, .SizeBytes = length, .Sha256 = sha, .Force = force}, sessionToken, token).ConfigureAwait(False)
            ' When the server reports today's copy already held, no bytes are sent.
            If CStr(session("state")) = "AlreadyToday" Then Return OffsiteUploadOutcome.AlreadyToday

            Dim uploadId = CStr(session("uploadId"))
            ' The server's starting offset lets an interrupted upload resume instead of restarting
            ' from zero.
            Dim offset = CLng(session("offset"))

            ' One reused buffer sized by the server; chunkBytes must be positive.
            Dim buffer = New Byte(chunkBytes - 1) {}
            Using stream As FileStream = File.OpenRead(zipPath)
                ' The offset returned by the server sets the next start, so the server decides
                ' progress: with length 10,000,000 and chunkBytes 4,000,000, chunks of 4,000,000,
                ' 4,000,000 and 2,000,000 are sent.
                While offset < length
                    token.ThrowIfCancellationRequested()
                    stream.Position = offset
                    ' Read may return fewer bytes than asked; only what was read is sent.
                    Dim count = stream.Read(buffer, 0, CInt(Math.Min(CLng(chunkBytes), length - offset)))
                    Dim response = Await PostAsync(http, "v1/offsite-backups/uploads/" & uploadId & "/chunk?offset=" & offset.ToString(CultureInfo.InvariantCulture), buffer, 0, count, "application/octet-stream", sessionToken, token).ConfigureAwait(False)
                    offset = CLng(response("offset"))
                End While
            End Using

            Await PostJsonAsync(http, "v1/offsite-backups/uploads/" & uploadId & "/complete", New With {.Confirm = True}, sessionToken, token).ConfigureAwait(False)
            Return OffsiteUploadOutcome.Uploaded
        Finally
            ' Removes both temporary files on every path, including skips and errors; delete
            ' failures are ignored.
            For Each temporary In {bakPath, zipPath}
                Try
                    If File.Exists(temporary) Then File.Delete(temporary)
                Catch
                End Try
            Next
        End Try
    End Function

    Private Shared Async Function PostAsync(http As HttpClient, route As String, bytes As Byte(), index As Integer, count As Integer, contentType As String, sessionToken As String, token As CancellationToken) As Task(Of JObject)
        ' A negative count means the rest of the array from index.
        If count < 0 Then count = bytes.Length - index

        ' A fresh request message is built on each attempt because a sent message cannot be sent
        ' again.
        For attempt = 1 To 5
            Using message As New HttpRequestMessage(HttpMethod.Post, route)
                message.Content = New ByteArrayContent(bytes, index, count)
                message.Content.Headers.ContentType = New MediaTypeHeaderValue(contentType)
                If contentType = "application/json" Then message.Content.Headers.ContentType.CharSet = "utf-8"
                ' Only the session request goes without a bearer token.
                If sessionToken IsNot Nothing Then message.Headers.Authorization = New AuthenticationHeaderValue("Bearer", sessionToken)

                Using response = Await http.SendAsync(message, token).ConfigureAwait(False)
                    Dim text = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)

                    ' 429 responses wait 30, 60, 90 and 120 seconds before attempts 2 to 5; a
                    ' fifth 429 falls through to the failure exception.
                    If CInt(response.StatusCode) = 429 AndAlso attempt < 5 Then
                        Await Task.Delay(TimeSpan.FromSeconds(30 * attempt), token).ConfigureAwait(False)
                        Continue For
                    End If

                    ' 403 becomes OffsiteRefusedException, which RunCycleAsync shows to the user
                    ' rather than a type name.
                    If response.StatusCode = System.Net.HttpStatusCode.Forbidden Then
                        Throw New OffsiteRefusedException("خادم سيلا لم يقبل هذا الجهاز: التفعيل غير فعّال أو الاشتراك منتهٍ.")
                    End If

                    If Not response.IsSuccessStatusCode Then
                        ' Carries the numeric status and the server's error code for the status
                        ' text.
                        Throw New HttpRequestException("Offsite " & CInt(response.StatusCode).ToString(CultureInfo.InvariantCulture) & " " & ServerCode(text))
                    End If

                    ' A success body must be a JSON object; otherwise parsing throws and the cycle
                    ' reports a general error.
                    Return JObject.Parse(text)
                End Using
            End Using
        Next

        Throw New HttpRequestException("Offsite busy")
    End Function
End Class
