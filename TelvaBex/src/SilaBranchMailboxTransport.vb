' Runs one branch exchange with the company's cloud mailbox. Run checks the mailbox settings and
' hands off to RunPass, which opens the local offline store, seals new outbox work, uploads
' pending states (UploadPending), applies head office's answers (ApplyAnswers) and re-queues
' documents head office lost (RequeueLost); when a refresh is requested and nothing is still
' waiting in the cloud, it restores a company snapshot (RefreshFromSnapshot). A small JSON record
' in the store's mailbox folder is read once per pass and written back after each change; it
' carries the mailed ranges, recent uploads, re-queued sequences and any export still in progress.
' Network calls block through Wait and are turned into status texts by Mapped. A shared per-store
' timestamp throttles requests for fresh data.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>The branch's exchange with its company over Sila Cloud. It sends the sealed offline
''' work to head office and applies head office's answers. It re-queues work the company reports
''' as lost. When asked, it restores the latest company snapshot over the branch database on the
''' branch server. Mailed ranges and the file in progress are kept in a small record in the local
''' store's folder.</summary>
Public NotInheritable Class SilaBranchMailboxTransport
#Region "Behaviour"
    ''' <summary>
    ''' Cashier-facing lines that RunPass and RefreshFromSnapshot copy into the result's Line;
    ''' callers get them through VelratoBranchMailboxResult rather than building their own text.
    ''' </summary>
    Public Const SentLine As String =
        "أُرسل عملك إلى سحابة سيلا، وينتظر جهاز الشركة."
    Public Const AnsweredLine As String =
        "وصل جواب الشركة عن عملك عبر سحابة سيلا."
    Public Const NothingNewLine As String =
        "لا مستندات جديدة للإرسال عبر سحابة سيلا."
    Public Const RefreshedPrefix As String = "تمت المزامنة عبر سحابة سيلا: "
    Public Const OlderThanWorkLine As String =
        "أُرسل عملك إلى سحابة سيلا، وتتحدث بياناتك بعد أن يعالجه جهاز الشركة."
    Public Const NoNewerDataLine As String =
        "وصل جواب الشركة عن عملك. سيجهّز جهاز الشركة بياناته الحديثة؛ اضغط «مزامنة» بعد دقيقة أو دقيقتين."
    Public Const FailedLine As String =
        "تعذر إكمال المزامنة عبر سحابة سيلا الآن. اعمل كالمعتاد وأعد المزامنة لاحقًا."
    Private Const AnsweredLead As String = "وصل جواب الشركة عن عملك، و"
#End Region
#Region "Test switches"
    ''' <summary>Test-only override of the service address.</summary>
    Friend Shared ServiceUrlOverride As Func(Of String)
#End Region
#Region "Record file"
    ''' <summary>
    ''' The record lives at &lt;store folder&gt;\mailbox\sent.json, and UploadPending also exports
    ''' its work files into that same mailbox folder.
    ''' </summary>
    Private Const RecordFolder As String = "mailbox"
    Private Const RecordFileName As String = "sent.json"
    ''' <summary>
    ''' Caps that keep the record small: AddRange folds the oldest mailed ranges together beyond
    ''' 400, UploadPending drops the oldest items beyond 30, and RequeueLost drops the oldest
    ''' re-queued sequences beyond 2000.
    ''' </summary>
    Private Const MaxRanges As Integer = 400
    Private Const MaxItems As Integer = 30
    Private Const MaxRequeued As Integer = 2000
    ''' <summary>
    ''' Minimum gap, in minutes, between two requests for fresh data from the same store, enforced
    ''' by AskForFreshData against LastAsk.
    ''' </summary>
    Private Const AskEveryMinutes As Integer = 15
#End Region
#Region "Test switches (clocks)"
    ''' <summary>Test-only override of the clock the "ask for fresh data" interval keys on.</summary>
    Friend Shared ClockUtc As Func(Of DateTime)
#End Region
    ''' <summary>
    ''' Invariant culture, so sequence numbers written into SQL text and details never pick up local
    ''' digit grouping or digits.
    ''' </summary>
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>The moment each local store last asked for fresh data, keyed by the store's
    ''' folder, so the request goes out at most once every AskEveryMinutes minutes.</summary>
    Private Shared ReadOnly LastAsk As New Dictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Private constructor: the class only exposes shared members and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The current UTC time for the ask throttle; the ClockUtc hook, when set, replaces the system
    ''' clock so tests can move time forward.
    ''' </summary>
    Private Shared Function NowUtc() As DateTime
        Dim cap = ClockUtc
        If cap IsNot Nothing Then Return cap()
        Return DateTime.UtcNow
    End Function
#Region "Events"
    ''' <summary>Raised after answers from head office were applied, on the worker's thread;
    ''' the listener marshals.</summary>
    Public Shared Event AnswersApplied As EventHandler

    ''' <summary>
    ''' Raises AnswersApplied and traces any listener failure other than out-of-memory, so a faulty
    ''' listener cannot fail the exchange that already applied the answers.
    ''' </summary>
    Private Shared Sub NoteAnswersApplied()
        Try
            RaiseEvent AnswersApplied(Nothing, EventArgs.Empty)
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_NOTIFY " & ex.GetType().Name)
        End Try
    End Sub
#End Region
    ''' <summary>Forgets every store's asking time, so the next exchange may ask for fresh data
    ''' at once.</summary>
    Friend Shared Sub ForgetAsks()
        ' The lock guards LastAsk against AskForFreshData running on another thread at the same
        ' time.
        SyncLock LastAsk
            LastAsk.Clear()
        End SyncLock
    End Sub
    ''' <summary>Carries one exchange from start to finish. Failures are turned into the failed
    ''' line so the cashier keeps working.</summary>
    ''' <param name="profile">The branch's registry profile.</param>
    ''' <param name="localConnectionString">The connection string to the branch's own
    ''' database.</param>
    ''' <param name="refreshCopy">True when a fresh company copy should be restored after the
    ''' answers arrive.</param>
    ''' <param name="progress">The line to show the cashier.</param>
    ''' <param name="token">The cancellation sign.</param>
    Public Shared Function Run(profile As SilaBranchLocalProfile,
        localConnectionString As String, refreshCopy As Boolean,
        progress As IProgress(Of String), token As CancellationToken) As VelratoBranchMailboxResult
        ' Passing Nothing as the session means no hooks run around a restore, and the store is
        ' opened as for a standalone send.
        Return Run(profile, localConnectionString, refreshCopy, progress, token, Nothing)
    End Function
    ''' <summary>Carries one exchange from start to finish within the caller's sync session,
    ''' whose hooks are called around a restore.</summary>
    Public Shared Function Run(profile As SilaBranchLocalProfile,
        localConnectionString As String, refreshCopy As Boolean,
        progress As IProgress(Of String), token As CancellationToken,
        session As VelratoBranchSyncSession) As VelratoBranchMailboxResult
        ' The result is created before the Try so each catch can fill the same object; when the
        ' mailbox is disabled it is returned with its default values.
        Dim result As New VelratoBranchMailboxResult
        Try
            If Not SilaBranchMailboxSettings.Enabled(localConnectionString) Then Return result
            Return RunPass(profile, localConnectionString, refreshCopy, progress, token, session)
        Catch ex As OperationCanceledException
            result.Status = "failed"
            result.Line = FailedLine
            result.Detail = "cancelled"
            Return result
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_FAILED " & ex.GetType().Name)
            result.Status = "failed"
            result.Line = FailedLine
            result.Detail = ex.GetType().Name
            Return result
        End Try
    End Function
    ''' <summary>Counts the outbox rows this device mailed that are deposited. It reads the
    ''' local record only and never talks to the cloud; 0 when the mailbox is disabled, nothing
    ''' was mailed or the count fails.</summary>
    Friend Shared Function CountInCloud(connection As SqlClient.SqlConnection,
            branchConnectionString As String) As Long
        ' Any failure below, including a bad record or a failed query, is traced and counted as 0
        ' so the caller's display never breaks.
        Try
            If Not SilaBranchMailboxSettings.Enabled(branchConnectionString) Then Return 0L
            ' The ranges come from the same sent.json that RunPass maintains, so rows mailed by
            ' other devices or never mailed are not counted.
            Dim mailRecord = ReadRecord(VelratoBranchOutboxUpload.StoreFolderFor(branchConnectionString))
            If mailRecord.Mailed.Count = 0 Then Return 0L
            Dim terms As New List(Of String)
            For Each range In mailRecord.Mailed
                ' Each mailed range becomes one BETWEEN term; for ranges [1,4] and [7,9] the
                ' filter reads "o.Seq BETWEEN 1 AND 4 OR o.Seq BETWEEN 7 AND 9".
                terms.Add("o.Seq BETWEEN " & range(0).ToString(Inv) & " AND " & range(1).ToString(Inv))
            Next
            ' Counts outbox rows with State 1 whose SendState is 'deposited' inside any mailed
            ' range; ISNULL turns a NULL SendState into an empty string so it never matches.
            Using cmd As New SqlClient.SqlCommand(
                "SELECT COUNT_BIG(*) FROM dbo.TblSilaBranchOutbox o " &
                "WHERE o.State = " & (1).ToString(Inv) &
                " AND ISNULL(o.SendState, '') = 'deposited' AND (" &
                String.Join(" OR ", terms) & ")", connection) With {.CommandTimeout = 60}
                Dim scalar = cmd.ExecuteScalar()
                If scalar Is Nothing OrElse IsDBNull(scalar) Then Return 0L
                Return Convert.ToInt64(scalar, Inv)
            End Using
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_COUNT " & ex.GetType().Name)
            Return 0L
        End Try
    End Function
    ''' <summary>Fetches and applies head office's answers only, without sending anything.
    ''' Returns -1 when the mailbox cannot be used, otherwise the number of answers applied,
    ''' 0 included.</summary>
    ''' <param name="localConnectionString">The connection string to the branch's own
    ''' database.</param>
    Friend Shared Function ReadAnswersOnly(localConnectionString As String) As Integer
        ' -1 means the mailbox could not be used at all (disabled, store missing or unprovisioned,
        ' no address or identity, or a failed fetch), while 0 means the fetch worked and nothing
        ' new was applied.
        Try
            If Not SilaBranchMailboxSettings.Enabled(localConnectionString) Then Return -1
            Dim openReason As String = String.Empty
            ' Unlike RunPass, this path opens the store with TryOpenOutboxStore and never seals or
            ' uploads.
            Using store = VelratoBranchOutboxUpload.TryOpenOutboxStore(localConnectionString, openReason)
                If store Is Nothing OrElse Not store.IsProvisioned Then Return -1
                Dim url As String = ServiceUrl()
                Dim device = store.Device
                Dim deviceKey As Guid
                ' The same identity checks as RunPass: a service address, a device key that parses
                ' as a Guid and a signing key are all needed to build the client.
                If url.Length = 0 OrElse Not Guid.TryParse(device.DeviceKey, deviceKey) OrElse
                        String.IsNullOrEmpty(store.DeviceSigningPrivateKey) Then Return -1
                Dim client As SilaMailboxClient =
                    SilaMailboxClient.ForDevice(url, SilaMailboxIdentity.MailboxIdFor(device.CompanyPublicKey),
                        deviceKey, store.DeviceSigningPrivateKey)
                ' A scratch result only collects the applied count; its Detail and Status are not
                ' returned.
                Dim probe As New VelratoBranchMailboxResult
                ' No cancellation token is passed, so this fetch runs until the transport call
                ' itself finishes or fails.
                If ApplyAnswers(store, client, CancellationToken.None, probe) <> "ok" Then Return -1
                ' Mirrors the store's states into the database after applying answers, as RunPass
                ' does, so the two stay in step.
                MirrorQuietly(localConnectionString, store)
                If probe.Applied > 0 Then NoteAnswersApplied()
                Return probe.Applied
            End Using
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_ANSWERS_ONLY " & ex.GetType().Name)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Reports a progress line when a reporter was given; a reporter that throws is ignored so
    ''' progress display never fails an exchange.
    ''' </summary>
    Private Shared Sub Say(progress As IProgress(Of String), text As String)
        If progress Is Nothing Then Return
        Try
            progress.Report(text)
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
        End Try
    End Sub
    ''' <summary>
    ''' Runs the async mailbox call on the thread pool and blocks until it completes, so its awaits
    ''' never try to resume on the caller's blocked context; exceptions are rethrown unwrapped by
    ''' GetResult.
    ''' </summary>
    Private Shared Function Wait(Of T)(work As Func(Of Task(Of T))) As T
        Return Task.Run(work).GetAwaiter().GetResult()
    End Function
    ''' <summary>Turns the service's result into a status text. A cancelled transport call
    ''' throws <see cref="OperationCanceledException"/>.</summary>
    Private Shared Function Mapped(res As VelratoMailboxResult, token As CancellationToken) As String
        ' Status texts: "ok" for success, "transport" for a network failure, and "<status>:<code>"
        ' for anything else, for example "rejected:quota" from Status "rejected" and Code "quota".
        If res Is Nothing Then Return "failed:none"
        If res.IsOk Then Return "ok"
        ' For a transport failure, a cancelled token or a transport code of "cancelled" becomes
        ' OperationCanceledException, so cancellation is never confused with an unreachable
        ' service.
        If String.Equals(res.Status, "transport", StringComparison.Ordinal) Then
            token.ThrowIfCancellationRequested()
            If String.Equals(res.Code, "cancelled", StringComparison.Ordinal) _
                    Then Throw New OperationCanceledException()
            Return "transport"
        End If
        Return res.Status & ":" & res.Code
    End Function
    ''' <summary>
    ''' Reads the service address, letting the ServiceUrlOverride hook replace it; a hook returning
    ''' Nothing gives an empty address, which the callers treat as not provisioned.
    ''' </summary>
    Private Shared Function ServiceUrl() As String
        Dim cap = ServiceUrlOverride
        If cap IsNot Nothing Then Return If(cap(), String.Empty).Trim()
        Return SilaMailboxIdentity.ServiceUrl()
    End Function
    ''' <summary>
    ''' Deletes a file if it exists; IO and access errors are traced and skipped, so cleanup never
    ''' fails the exchange, while other exceptions still propagate.
    ''' </summary>
    Private Shared Sub DeleteQuietly(filePath As String)
        Try
            If Not String.IsNullOrEmpty(filePath) AndAlso File.Exists(filePath) Then File.Delete(filePath)
        Catch ex As Exception When TypeOf ex Is IOException OrElse
                TypeOf ex Is UnauthorizedAccessException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_DELETE " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Hashes the file with SHA-256 as hex; the hash goes into the work item id and the record
    ''' item, tying an upload to the exact exported bytes.
    ''' </summary>
    Private Shared Function HashFile(filePath As String) As String
        Using sha As SHA256 = SHA256.Create()
            Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read,
                    81920, FileOptions.SequentialScan)
                Return VelratoOfflineCrypto.ToHex(sha.ComputeHash(stream))
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Calls SilaBranchOutbox.MirrorStates and traces any failure other than out-of-memory, so a
    ''' mirror problem never fails the exchange.
    ''' </summary>
    Private Shared Sub MirrorQuietly(localCs As String, store As VelratoOfflineStore)
        Try
            SilaBranchOutbox.MirrorStates(localCs, store)
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_MIRROR " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Path of the record file under the store folder; ReadRecord and WriteRecord must agree on it.
    ''' </summary>
    Private Shared Function RecordPath(storeFolder As String) As String
        Return Path.Combine(storeFolder, RecordFolder, RecordFileName)
    End Function
    ''' <summary>The sequence ranges mailed from the local store.</summary>
    ''' <param name="storeFolder">The local store's folder.</param>
    Friend Shared Function MailedRanges(storeFolder As String) As List(Of Long())
        Return ReadRecord(storeFolder).Mailed
    End Function
    ''' <summary>Reads the record of what was mailed; an empty record when the file is missing
    ''' or unreadable.</summary>
    Private Shared Function ReadRecord(storeFolder As String) As Record
        ' The record is read in full or not at all: any error returns a fresh empty Record rather
        ' than the partly filled one.
        Dim loaded As New Record
        Try
            Dim recordFile As String = RecordPath(storeFolder)
            If Not File.Exists(recordFile) Then Return loaded
            Dim root As JObject
            ' DateParseHandling.None keeps every value as read, and MaxDepth 8 rejects deeply
            ' nested content before it is walked.
            Using read As New JsonTextReader(New StringReader(File.ReadAllText(recordFile, Encoding.UTF8)))
                read.DateParseHandling = DateParseHandling.None
                read.MaxDepth = 8
                root = JObject.Load(read)
            End Using
            ' A missing "mailed", "items" or "requeued" array makes CType return Nothing, and
            ' looping over Nothing throws NullReferenceException, which the catch below turns into
            ' an empty record.
            For Each token In CType(root("mailed"), JArray)
                loaded.Mailed.Add({token(0).ToObject(Of Long)(), token(1).ToObject(Of Long)()})
            Next
            For Each token In CType(root("items"), JArray)
                Dim item As New MailedItem With {
                    .Id = Guid.Parse(token.Value(Of String)("id")),
                    .Sha = token.Value(Of String)("sha"),
                    .First = token.Value(Of Long)("first"),
                    .Last = token.Value(Of Long)("last")
                }
                For Each range In CType(token("new"), JArray)
                    item.NewRanges.Add({range(0).ToObject(Of Long)(), range(1).ToObject(Of Long)()})
                Next
                loaded.Items.Add(item)
            Next
            For Each token In CType(root("requeued"), JArray)
                loaded.Requeued.Add(token.ToObject(Of Long)())
            Next
            ' A missing or null "progressFile" becomes an empty string, which every caller reads
            ' as no export in progress.
            loaded.InProgressFile = If(root.Value(Of String)("progressFile"), String.Empty)
            loaded.InProgressFirst = root.Value(Of Long)("progressFirst")
            loaded.InProgressLast = root.Value(Of Long)("progressLast")
        Catch ex As Exception When TypeOf ex Is IOException OrElse
                TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is JsonException OrElse
                TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse
                TypeOf ex Is NullReferenceException OrElse TypeOf ex Is ArgumentException
            ' A damaged record is dropped as a whole, so mailed ranges and re-queued sequences are
            ' forgotten and the next pass starts from an empty record.
            Return New Record
        End Try
        Return loaded
    End Function
    ''' <summary>
    ''' Serialises the record to JSON and swaps it in through a temporary file; only IO and access
    ''' errors are caught and traced, leaving the previous file in place.
    ''' </summary>
    Private Shared Sub WriteRecord(storeFolder As String, mailRecord As Record)
        Try
            Dim root As New JObject()
            ' A version field is written, though ReadRecord does not read it back.
            root("v") = New JValue(1L)
            Dim mailed As New JArray()
            For Each range In mailRecord.Mailed
                mailed.Add(New JArray(New JValue(range(0)), New JValue(range(1))))
            Next
            root("mailed") = mailed
            Dim items As New JArray()
            For Each item In mailRecord.Items
                Dim entry As New JObject()
                entry("id") = New JValue(item.Id.ToString("D"))
                entry("sha") = New JValue(item.Sha)
                entry("first") = New JValue(item.First)
                entry("last") = New JValue(item.Last)
                Dim added As New JArray()
                For Each range In item.NewRanges
                    added.Add(New JArray(New JValue(range(0)), New JValue(range(1))))
                Next
                entry("new") = added
                items.Add(entry)
            Next
            root("items") = items
            Dim requeued As New JArray()
            For Each seq In mailRecord.Requeued
                requeued.Add(New JValue(seq))
            Next
            root("requeued") = requeued
            root("progressFile") = New JValue(mailRecord.InProgressFile)
            root("progressFirst") = New JValue(mailRecord.InProgressFirst)
            root("progressLast") = New JValue(mailRecord.InProgressLast)
            Dim recordFile As String = RecordPath(storeFolder)
            Directory.CreateDirectory(Path.GetDirectoryName(recordFile))
            ' A random suffix keeps two writers from sharing a temporary name.
            Dim temp As String = recordFile & "." &
                Guid.NewGuid().ToString("N").Substring(0, 8) & ".tmp"
            ' UTF-8 without a byte-order mark; ReadAllText with UTF8 reads it back either way.
            File.WriteAllText(temp, root.ToString(Formatting.None), New UTF8Encoding(False))
            ' File.Replace swaps the new content over the existing file with no backup, and
            ' File.Move is used only the first time, when there is nothing to replace; readers see
            ' the old or the new record, never a half-written one.
            If File.Exists(recordFile) Then
                File.Replace(temp, recordFile, Nothing)
            Else
                File.Move(temp, recordFile)
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse
                TypeOf ex Is UnauthorizedAccessException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_RECORD " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>Adds a range to the list, merges overlapping or adjacent ranges, and folds the
    ''' two oldest ranges into one while more than MaxRanges remain.</summary>
    Private Shared Sub AddRange(ranges As List(Of Long()), first As Long, last As Long)
        ' The new range is added before sorting, so it merges with its neighbours like any other
        ' range.
        ranges.Add({first, last})
        ' Sorting by start lets a single pass merge ranges; the merge copies each range into a new
        ' array, so arrays held elsewhere are not changed.
        ranges.Sort(Function(a, b) a(0).CompareTo(b(0)))
        Dim merged As New List(Of Long())
        For Each range In ranges
            ' A range starting at most one past the previous end is joined to it: [1,3] plus [4,4]
            ' gives [1,4], while [7,9] stays apart from [1,4].
            If merged.Count > 0 AndAlso range(0) <= merged(merged.Count - 1)(1) + 1 Then
                If range(1) > merged(merged.Count - 1)(1) Then merged(merged.Count - 1)(1) = range(1)
            Else
                merged.Add({range(0), range(1)})
            End If
        Next
        ' Folding widens the second range down to the first one's start and drops the first;
        ' [1,4],[7,9] becomes [1,9], which also counts 5 and 6 as mailed.
        Do While merged.Count > MaxRanges
            merged(1)(0) = merged(0)(0)
            merged.RemoveAt(0)
        Loop
        ' The caller's list is refilled in place, so a Record's ReadOnly list keeps its identity.
        ranges.Clear()
        ranges.AddRange(merged)
    End Sub
    ''' <summary>
    ''' True when seq lies in any inclusive range; a linear scan, so cost grows with the range
    ''' count, which is capped at MaxRanges.
    ''' </summary>
    Private Shared Function InRanges(ranges As List(Of Long()), seq As Long) As Boolean
        For Each range In ranges
            If seq >= range(0) AndAlso seq <= range(1) Then Return True
        Next
        Return False
    End Function
    ''' <summary>True when a held range and a fresh range overlap somewhere above the given
    ''' sequence number.</summary>
    Private Shared Function SharedAbove(held As List(Of Long()), fresh As List(Of Long()),
            above As Long) As Boolean
        For Each a In held
            For Each b In fresh
                ' The overlap of two ranges is clipped to start above the given sequence; for held
                ' [10,20], fresh [15,30] and above 17, max(10,15,18)=18 <= min(20,30)=20 gives
                ' True, while above 20 gives 21 > 20 and False.
                If Math.Max(Math.Max(a(0), b(0)), above + 1) <= Math.Min(a(1), b(1)) Then Return True
            Next
        Next
        Return False
    End Function
    ''' <summary>Counts the deposited states that lie inside the mailed ranges. Reads the local
    ''' store only.</summary>
    Private Shared Function CountDeposited(store As VelratoOfflineStore,
            mailRecord As Record) As Long
        ' With no mailed ranges nothing can be counted, so the store's states are not read.
        If mailRecord.Mailed.Count = 0 Then Return 0L
        Dim total As Long = 0L
        ' Only states still marked deposited are counted, so states that head office has answered
        ' for, or that were re-queued as pending, drop out.
        For Each info In store.ListStates()
            If String.Equals(info.State, "deposited",
                    StringComparison.Ordinal) AndAlso InRanges(mailRecord.Mailed, info.Seq) Then _
                total += 1
        Next
        Return total
    End Function
    ''' <summary>
    ''' Runs the steps of one exchange in order: open and check the store, seal, upload, fetch
    ''' answers, mirror, re-queue, save the record, count what is still in the cloud, and optionally
    ''' restore; it returns at the first step that decides the outcome.
    ''' </summary>
    Private Shared Function RunPass(profile As SilaBranchLocalProfile, localCs As String,
            refreshCopy As Boolean, progress As IProgress(Of String), token As CancellationToken,
            session As VelratoBranchSyncSession) As VelratoBranchMailboxResult
        Dim result As New VelratoBranchMailboxResult
        Dim openReason As String = String.Empty
        ' A non-null session changes how the store is opened for sending; a store that cannot be
        ' opened is reported as busy, with the reason in Detail.
        Using store As VelratoOfflineStore =
                VelratoBranchOutboxUpload.OpenOutboxStoreForSend(localCs, session IsNot Nothing, openReason)
            If store Is Nothing Then
                result.Status = "failed"
                result.Line = "صندوق الفرع مشغول بعملية أخرى. أعد المزامنة بعد لحظات."
                result.Detail = "store " & openReason
                Return result
            End If
            If Not store.IsProvisioned Then
                result.Status = "not_provisioned"
                result.Detail = "store not provisioned"
                Return result
            End If
            Dim url As String = ServiceUrl()
            Dim device = store.Device
            Dim deviceKey As Guid
            ' The store counts as not provisioned when any part of the cloud identity is missing,
            ' not only when the store itself is unprovisioned.
            If url.Length = 0 OrElse Not Guid.TryParse(device.DeviceKey, deviceKey) OrElse
                    String.IsNullOrEmpty(store.DeviceSigningPrivateKey) Then
                result.Status = "not_provisioned"
                result.Detail = "no cloud address or device identity"
                Return result
            End If
            Dim client As SilaMailboxClient =
                SilaMailboxClient.ForDevice(url, SilaMailboxIdentity.MailboxIdFor(device.CompanyPublicKey),
                    deviceKey, store.DeviceSigningPrivateKey)
            ' The record is read once here and the same object is passed to each step, which
            ' writes it back as it changes.
            Dim mailRecord = ReadRecord(store.Folder)
            Say(progress, "يُرسل عملك إلى الشركة…")
            Try
                ' Seals new outbox work into the store; a sealing failure is traced and the pass
                ' goes on with whatever was already pending, but cancellation still propagates.
                SilaBranchOutbox.RunOnce(localCs, store, 1, 500)
            Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException AndAlso
                    TypeOf ex IsNot OperationCanceledException
                Trace.WriteLine("SILA_BRANCH_MAILBOX_SEAL " & ex.GetType().Name)
            End Try
            token.ThrowIfCancellationRequested()
            Dim problems As String = String.Empty
            Dim reached As Boolean = False
            ' reached becomes True as soon as the service answers one call successfully; problems
            ' collects non-transport failures for Detail.
            Dim uploaded As String = UploadPending(store, client, deviceKey, mailRecord, token, result)
            If uploaded = "ok" Then
                reached = True
            ElseIf uploaded = "transport" Then
                result.Status = "unreachable"
                result.Detail = "upload transport"
                Return result
            ElseIf uploaded <> "nothing" Then
                problems = "upload " & uploaded
            End If
            token.ThrowIfCancellationRequested()
            ' Answers are fetched even after an upload problem that was not a transport failure,
            ' so head office's replies still arrive.
            Dim answered As String = ApplyAnswers(store, client, token, result)
            If answered = "ok" Then
                reached = True
            ElseIf answered = "transport" Then
                ' A transport failure here ends the pass only if the upload never reached the
                ' service; after a successful upload the pass continues with the answers missing.
                If Not reached Then
                    result.Status = "unreachable"
                    result.Detail = "answers transport"
                    MirrorQuietly(localCs, store)
                    Return result
                End If
            Else
                problems = If(problems.Length > 0, problems & "; ", String.Empty) & "answers " & answered
            End If
            ' States are mirrored before the AnswersApplied event is raised, so listeners see the
            ' database already updated.
            MirrorQuietly(localCs, store)
            If result.Applied > 0 Then NoteAnswersApplied()
            token.ThrowIfCancellationRequested()
            ' Lost work is only re-queued after a successful answer fetch, because RequeueLost
            ' relies on the last applied answers' held ranges; its failures other than
            ' cancellation are traced and ignored.
            If answered = "ok" Then
                Try
                    If RequeueLost(store, client, mailRecord, localCs, token, result) > 0 Then
                        MirrorQuietly(localCs, store)
                    End If
                Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException AndAlso
                        TypeOf ex IsNot OperationCanceledException
                    Trace.WriteLine("SILA_BRANCH_MAILBOX_REQUEUE " & ex.GetType().Name)
                End Try
            End If
            ' Saves the record after re-queuing, which may have added sequences to Requeued.
            WriteRecord(store.Folder, mailRecord)
            ' InCloud counts deposited states inside the mailed ranges, meaning work sent but not
            ' yet answered for.
            result.InCloud = CountDeposited(store, mailRecord)
            result.Detail = (result.Detail & " " & problems).Trim()
            ' Problems without any successful call end as failed; so does a failed upload, even
            ' when answers arrived, because the cashier's work did not leave the branch.
            If problems.Length > 0 AndAlso Not reached Then
                result.Status = "failed"
                result.Line = FailedLine
                Return result
            End If
            ' Example: an export that returned "export:busy" with answers fetched fine leaves
            ' reached True but still ends as failed here.
            If problems.Length > 0 AndAlso uploaded <> "ok" AndAlso uploaded <> "nothing" Then
                result.Status = "failed"
                result.Line = FailedLine
                Return result
            End If
            ' While work is still in the cloud the pass stops as sent and never restores, since a
            ' snapshot could not yet contain that work.
            If result.InCloud > 0L Then
                result.Status = "sent"
                result.Line = SentLine
                Return result
            End If
            result.Status = "answered"
            ' The answered line is chosen when something was uploaded or applied in this pass,
            ' otherwise the nothing-new line.
            result.Line = If(result.Uploaded > 0 OrElse result.Applied > 0, AnsweredLine, NothingNewLine)
            ' Without a refresh request the answered status is final; otherwise the restore's
            ' status, line and wait code replace it and its detail is appended.
            If Not refreshCopy Then Return result
            Dim outcome = RefreshFromSnapshot(profile, localCs, store, client, deviceKey, device,
                session, progress, token, result)
            result.Status = outcome.Status
            result.Line = outcome.Line
            result.Refreshed = String.Equals(outcome.Status, "refreshed", StringComparison.Ordinal)
            result.SnapshotUtc = outcome.SnapshotUtc
            result.WaitCode = outcome.WaitCode
            If outcome.Detail.Length > 0 Then
                result.Detail = (result.Detail & " " & outcome.Detail).Trim()
            End If
            Return result
        End Using
    End Function
    ''' <summary>Exports the pending work from the lowest pending sequence number, uploads the
    ''' file and marks the uploaded states deposited. A file already exported for the same range
    ''' is reused.</summary>
    Private Shared Function UploadPending(store As VelratoOfflineStore, client As SilaMailboxClient,
            deviceKey As Guid, mailRecord As Record, token As CancellationToken,
            result As VelratoBranchMailboxResult) As String
        ' Lists the states once; pending ones are collected for export and marking, while the full
        ' list gives the highest sequence.
        Dim states As List(Of SilaOfflineStateInfo) = store.ListStates()
        Dim pending As New List(Of SilaOfflineStateInfo)
        For Each info In states
            If String.Equals(info.State, "pending", StringComparison.Ordinal) Then pending.Add(info)
        Next
        Dim folder As String = Path.Combine(store.Folder, RecordFolder)
        ' With nothing pending, a leftover export file is deleted and forgotten, and "nothing"
        ' tells RunPass the upload was neither a success nor a problem.
        If pending.Count = 0 Then
            If mailRecord.InProgressFile.Length > 0 Then
                DeleteQuietly(Path.Combine(folder, mailRecord.InProgressFile))
                mailRecord.InProgressFile = String.Empty
                WriteRecord(store.Folder, mailRecord)
            End If
            Return "nothing"
        End If
        ' The export starts at the lowest pending sequence; last is the highest sequence of any
        ' state, pending or not.
        Dim first As Long = pending.Min(Function(s) s.Seq)
        Dim last As Long = states.Max(Function(s) s.Seq)
        Directory.CreateDirectory(folder)
        Dim workFile As String
        Dim fileFirst As Long
        Dim fileLast As Long
        ' A previous export is reused only when its file still exists and its recorded range
        ' equals the current first and last; the reused range is then taken as exactly first to
        ' last.
        If mailRecord.InProgressFile.Length > 0 AndAlso mailRecord.InProgressFirst = first AndAlso
                mailRecord.InProgressLast = last AndAlso
                File.Exists(Path.Combine(folder, mailRecord.InProgressFile)) Then
            workFile = Path.Combine(folder, mailRecord.InProgressFile)
            fileFirst = first
            fileLast = last
        Else
            ' A stale export for a different range is deleted before a new one is written into the
            ' same folder.
            If mailRecord.InProgressFile.Length > 0 Then
                DeleteQuietly(Path.Combine(folder, mailRecord.InProgressFile))
            End If
            Dim export As SilaOfflineFileExportResult = VelratoOfflineFileSync.Export(store, folder,
                New VelratoOfflineFileExportOptions With {.SinceSeq = first})
            ' A failed export clears the in-progress name in memory; RunPass writes the record
            ' back later in the pass.
            If export.Status <> "ok" Then
                mailRecord.InProgressFile = String.Empty
                Return "export:" & export.Status
            End If
            workFile = export.FilePath
            fileFirst = export.FirstSeq
            fileLast = export.LastSeq
            mailRecord.InProgressFile = Path.GetFileName(workFile)
            mailRecord.InProgressFirst = fileFirst
            ' For a complete export the store-wide last is recorded, so the next pass's reuse test
            ' can match it; a truncated export records its own last, which matches only while no
            ' higher state exists.
            mailRecord.InProgressLast = If(export.Truncated, fileLast, last)
            WriteRecord(store.Folder, mailRecord)
        End If
        ' The hash is taken from the file on disk, whether it was just exported or reused.
        Dim sha As String = HashFile(workFile)
        ' The work item id is derived from the device key, the file's range and its hash, so it is
        ' tied to that exact file.
        Dim workId As Guid = SilaMailboxIdentity.WorkItemId(deviceKey, fileFirst, fileLast, sha)
        ' Any non-ok upload status is returned as is, leaving the export in progress for a later
        ' pass; a cancelled transport call throws instead.
        Dim sent As String = Mapped(Wait(Function() client.UploadWorkAsync(workId, workFile,
            fileFirst, fileLast, token)), token)
        If sent <> "ok" Then Return sent
        Dim item As New MailedItem With {.Id = workId, .Sha = sha, .First = fileFirst, .Last = fileLast}
        ' Only pending states inside the file's range are marked, each as deposited with one more
        ' attempt; states pending after the file's last stay pending for the next pass.
        For Each info In pending
            If info.Seq >= fileFirst AndAlso info.Seq <= fileLast Then
                Try
                    ' A state that cannot be updated is traced and skipped, so it is neither
                    ' counted as uploaded nor recorded as mailed.
                    store.SetState(info.Seq, "deposited", String.Empty, String.Empty, info.Attempts + 1)
                    result.Uploaded += 1
                    AddRange(item.NewRanges, info.Seq, info.Seq)
                    AddRange(mailRecord.Mailed, info.Seq, info.Seq)
                Catch ex As Exception When TypeOf ex Is ArgumentException OrElse
                        TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    Trace.WriteLine("SILA_BRANCH_MAILBOX_SETSTATE " & ex.GetType().Name)
                End Try
            End If
        Next
        ' The item's NewRanges holds exactly the sequences this upload moved to deposited, which
        ' RequeueLost later matches against held ranges; the oldest items beyond MaxItems are
        ' dropped.
        mailRecord.Items.Add(item)
        Do While mailRecord.Items.Count > MaxItems
            mailRecord.Items.RemoveAt(0)
        Loop
        ' The in-progress fields are cleared and saved before the work file is deleted, so the
        ' record never points at a file that was removed on purpose.
        mailRecord.InProgressFile = String.Empty
        mailRecord.InProgressFirst = 0L
        mailRecord.InProgressLast = 0L
        WriteRecord(store.Folder, mailRecord)
        DeleteQuietly(workFile)
        Return "ok"
    End Function
    ''' <summary>Fetches the answers newer than the last applied serial and applies them.</summary>
    Private Shared Function ApplyAnswers(store As VelratoOfflineStore, client As SilaMailboxClient,
            token As CancellationToken, result As VelratoBranchMailboxResult) As String
        ' Answers are requested from the last applied serial, or from 0 when the store has no
        ' applied answers yet.
        Dim lastApplied As SilaOfflineAnswersApplyResult = SilaOfflineAnswersFile.LastApplied(store)
        Dim since As Long = If(String.Equals(lastApplied.Status, "ok", StringComparison.Ordinal),
            lastApplied.Serial, 0L)
        Dim answers = Wait(Function() client.GetAnswersAsync(since, token))
        Dim status As String = Mapped(answers, token)
        If status <> "ok" Then Return status
        ' A successful fetch without a body counts as ok with nothing applied.
        If answers.Value Is Nothing OrElse answers.Value.Bytes Is Nothing Then Return "ok"
        Dim applied As SilaOfflineAnswersApplyResult = SilaOfflineAnswersFile.Apply(store, answers.Value.Bytes)
        ' Applied answers add to the result's count; a "stale" apply is ignored silently, any
        ' other non-ok apply is noted in Detail.
        If String.Equals(applied.Status, "ok", StringComparison.Ordinal) Then
            result.Applied += applied.Applied
        ElseIf Not String.Equals(applied.Status, "stale", StringComparison.Ordinal) Then
            result.Detail = (result.Detail & " answers:" & applied.Status).Trim()
        End If
        ' The fetch itself worked, so "ok" is returned even when applying failed; RunPass then
        ' still counts the service as reached.
        Return "ok"
    End Function
    ''' <summary>Puts mailed work back into the queue when head office reports the work item
    ''' imported but does not hold the documents.</summary>
    Private Shared Function RequeueLost(store As VelratoOfflineStore, client As SilaMailboxClient,
            mailRecord As Record, localCs As String, token As CancellationToken,
            result As VelratoBranchMailboxResult) As Integer
        ' Needs the last applied answers to report held ranges and the record to hold mailed
        ' ranges; without either there is nothing to compare and 0 is returned.
        Dim lastApplied As SilaOfflineAnswersApplyResult = SilaOfflineAnswersFile.LastApplied(store)
        If Not String.Equals(lastApplied.Status, "ok", StringComparison.Ordinal) OrElse
                lastApplied.Held.Count = 0 Then Return 0
        If mailRecord.Mailed.Count = 0 Then Return 0
        ' Only an active branch server row and a reconcile window give rows to check; otherwise
        ' nothing is re-queued.
        Dim server As VelratoBranchServerRow = VelratoBranchServerStore.TryRead(localCs)
        If server Is Nothing OrElse Not server.IsActive Then Return 0
        Dim windowStart As DateTime? = SilaBranchOutbox.ReconcileWindowStart(localCs, server)
        If Not windowStart.HasValue Then Return 0
        Dim rows As List(Of VelratoBranchReconcileRow) = SilaBranchOutbox.ReconcileRows(localCs, windowStart.Value)
        If rows.Count = 0 Then Return 0
        ' States are keyed by sequence for the per-row lookups; a repeated sequence keeps the last
        ' listed state.
        Dim states As New Dictionary(Of Long, SilaOfflineStateInfo)
        For Each info In store.ListStates()
            states(info.Seq) = info
        Next
        Dim byItem As New Dictionary(Of Guid, List(Of VelratoBranchReconcileRow))
        For Each row In rows
            Dim info As SilaOfflineStateInfo = Nothing
            ' A row qualifies only if its state is still deposited and not voided, its request id
            ' matches, it was not re-queued before, it was mailed, and head office does not hold
            ' it.
            If states.TryGetValue(row.Seq, info) AndAlso
                    String.Equals(info.State, "deposited", StringComparison.Ordinal) AndAlso Not info.Voided Then
                If String.Equals(info.RequestId, row.RequestId.ToString("D"), StringComparison.OrdinalIgnoreCase) AndAlso
                        Not mailRecord.Requeued.Contains(row.Seq) AndAlso InRanges(mailRecord.Mailed, row.Seq) AndAlso
                        Not InRanges(lastApplied.Held, row.Seq) Then
                    ' The first recorded item whose new ranges contain the row is the upload that
                    ' carried it; without such an item the row is skipped.
                    Dim item = mailRecord.Items.FirstOrDefault(Function(i) InRanges(i.NewRanges, row.Seq))
                    ' Head office must hold some sequence of that same upload above the row.
                    ' Example: item [10,20], held [10,14] and [16,20], row 15 qualifies, because
                    ' 16 to 20 are held.
                    If item IsNot Nothing AndAlso SharedAbove(lastApplied.Held, item.NewRanges, row.Seq) Then
                        If Not byItem.ContainsKey(item.Id) Then
                            byItem(item.Id) = New List(Of VelratoBranchReconcileRow)
                        End If
                        byItem(item.Id).Add(row)
                    End If
                End If
            End If
        Next
        ' Rows are grouped by work item, so the service is asked about each upload once.
        If byItem.Count = 0 Then Return 0
        Dim requeued As Integer = 0
        For Each pair In byItem
            Dim workId As Guid = pair.Key
            Dim state = Wait(Function() client.WorkStateAsync(workId, token))
            ' Only an upload that the service reports acked with result "imported" has its missing
            ' rows put back; any other answer leaves them deposited.
            If Mapped(state, token) = "ok" AndAlso state.Value IsNot Nothing AndAlso
                    String.Equals(state.Value.State, "acked", StringComparison.OrdinalIgnoreCase) AndAlso
                    String.Equals(state.Value.AckResult, "imported", StringComparison.OrdinalIgnoreCase) Then
                For Each row In pair.Value
                    Try
                        ' The entry is read again and must still carry the row's request id and
                        ' not be of kind "desktop.gap" before it is reset.
                        Dim stored As SilaOfflineStoredEntry = store.ReadEntry(row.Seq)
                        If stored Is Nothing OrElse
                                Not String.Equals(stored.Entry.RequestId, row.RequestId.ToString("D"),
                                    StringComparison.OrdinalIgnoreCase) OrElse
                                stored.Entry.Kind = "desktop.gap" Then Continue For
                        ' The state returns to pending with its attempt count unchanged, so the
                        ' next pass exports and uploads it again.
                        store.SetState(row.Seq, "pending", String.Empty, String.Empty, states(row.Seq).Attempts)
                        ' Recording the sequence keeps it from being re-queued a second time while
                        ' it stays in the list.
                        mailRecord.Requeued.Add(row.Seq)
                        requeued += 1
                    Catch ex As Exception When TypeOf ex Is ArgumentException OrElse
                            TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                            TypeOf ex Is InvalidOperationException
                        Trace.WriteLine("SILA_BRANCH_MAILBOX_REQUEUE_ONE " & ex.GetType().Name)
                    End Try
                Next
            End If
        Next
        ' Oldest re-queued sequences are dropped past MaxRequeued, after which those sequences
        ' could be re-queued again.
        Do While mailRecord.Requeued.Count > MaxRequeued
            mailRecord.Requeued.RemoveAt(0)
        Loop
        If requeued > 0 Then
            result.Detail = (result.Detail & " requeued=" & requeued.ToString(Inv)).Trim()
        End If
        Return requeued
    End Function
    ''' <summary>Asks head office to prepare fresh data. Per store the request goes out at most
    ''' once every AskEveryMinutes minutes, unless the served snapshot is no older than the
    ''' last ask.</summary>
    Private Shared Sub AskForFreshData(store As VelratoOfflineStore, client As SilaMailboxClient,
            token As CancellationToken, outcome As RefreshOutcome,
            Optional servedSnapshotUtc As DateTime? = Nothing)
        ' The wait code is set first, so it holds whether the request is sent, throttled or fails.
        outcome.WaitCode = SilaBranchSeedCode.PendingDocuments
        Try
            ' The clock is read before the lock; the whole throttle check and update happen under
            ' the lock, and the network call happens after it is released.
            Dim stamp = NowUtc()
            SyncLock LastAsk
                Dim askedAt As DateTime
                ' The throttle is skipped when the served snapshot is no older than the last ask.
                ' Example: asked at 10:00, checked at 10:05; a snapshot from 09:58 gives
                ' "ask:recent", one from 10:02 sends a new request.
                If Not (servedSnapshotUtc.HasValue AndAlso LastAsk.TryGetValue(store.Folder, askedAt) AndAlso
                        servedSnapshotUtc.Value >= askedAt) AndAlso
                        LastAsk.TryGetValue(store.Folder, askedAt) Then
                    If (stamp - askedAt).TotalMinutes < AskEveryMinutes Then
                        outcome.Detail = (outcome.Detail & " ask:recent").Trim()
                        Return
                    End If
                End If
                ' The ask time is stored before the request is sent, so a failed request still
                ' starts a new interval.
                LastAsk(store.Folder) = stamp
            End SyncLock
            ' The reply status is only noted in Detail; it does not change the outcome's line or
            ' status.
            Dim reply As String = Mapped(Wait(Function() client.RequestRefreshAsync(token)), token)
            outcome.Detail = (outcome.Detail & " ask:" & reply).Trim()
        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_ASK " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Maps a seed check code to the cashier line for a refresh that has to wait or stopped.
    ''' </summary>
    Private Shared Function Waits(code As SilaBranchSeedCode) As String
        Select Case code
            Case SilaBranchSeedCode.SessionsOpen
                Return "وصل جواب الشركة عن عملك، وتحديث بيانات الشركة ينتظر إغلاق البرنامج على الأجهزة الأخرى."
            Case SilaBranchSeedCode.SessionsUnknown
                Return "وصل جواب الشركة عن عملك، وتعذر التأكد من إغلاق البرنامج على الأجهزة الأخرى، فلم تُحدَّث بيانات الشركة."
            Case SilaBranchSeedCode.PendingDocuments
                Return "وصل جواب الشركة عن عملك، وبقي مستندات لم تصل إلى الشركة بعد، فلم تُحدَّث بيانات الشركة. أعد المزامنة بعد لحظات."
            ' Any other code gets the same text as the silent line in RefreshFromSnapshot.
            Case Else
                Return "وصل جواب الشركة عن عملك، ولم يكتمل تحديث بيانات الشركة، وبقيت بيانات الفرع كما كانت. أعد المزامنة لاحقًا."
        End Select
    End Function
    ''' <summary>Restores the latest company snapshot over the branch database. Only the branch
    ''' server restores; an account that is not sysadmin hands the restore to the service. The
    ''' snapshot's manifest must describe this snapshot and mailbox, be newer than the branch's
    ''' seed and cover the branch's own work; otherwise fresh data is asked for. The snapshot is
    ''' downloaded, decrypted with this device's key and restored from the local file.</summary>
    ''' <param name="profile">The branch's registry profile.</param>
    ''' <param name="localCs">The connection string to the branch's own database.</param>
    ''' <param name="store">The open local store.</param>
    ''' <param name="client">The mailbox client of this device.</param>
    ''' <param name="deviceKey">The device's key.</param>
    ''' <param name="device">The store's device information.</param>
    ''' <param name="session">The caller's sync session, whose hooks run around the restore;
    ''' or Nothing.</param>
    ''' <param name="progress">The line to show the cashier.</param>
    ''' <param name="token">The cancellation sign.</param>
    ''' <param name="result">The exchange's result so far.</param>
    Private Shared Function RefreshFromSnapshot(profile As SilaBranchLocalProfile,
        localCs As String, store As VelratoOfflineStore, client As SilaMailboxClient,
        deviceKey As Guid, device As SilaOfflineDeviceInfo,
        session As VelratoBranchSyncSession,
        progress As IProgress(Of String), token As CancellationToken,
        result As VelratoBranchMailboxResult) As RefreshOutcome
        ' The outcome starts as "answered"; paths that only postpone the refresh keep that status,
        ' while real failures set "failed".
        Dim outcome As New RefreshOutcome
        ' Generic line used whenever the refresh stops for a reason the cashier cannot act on.
        Dim silent As String =
            "وصل جواب الشركة عن عملك، ولم يكتمل تحديث بيانات الشركة، وبقيت بيانات الفرع كما كانت. أعد المزامنة لاحقًا."
        ' Both the registry profile and the database must mark this PC as the branch server; other
        ' PCs return with the answered status and a line only.
        If profile Is Nothing OrElse Not profile.IsServerPc OrElse
                Not SilaBranchOutboxHost.IsServerPc(localCs) Then
            outcome.Line =
                "وصل جواب الشركة عن عملك، وتحديث بيانات الشركة يتم من جهاز خادم الفرع."
            Return outcome
        End If
        ' An explicit restore connection wins; otherwise the profile's maintenance connection is
        ' used.
        Dim restoreCs As String =
            If(String.IsNullOrWhiteSpace(profile.RestoreConnectionString),
            VelratoBranchRemoteCopy.MaintenanceConnection(profile), profile.RestoreConnectionString)
        ' Without sysadmin rights the restore is handed to the service when it serves this
        ' profile; only a request that could not be written counts as failed.
        If Not VelratoBranchRemoteCopy.IsSysadmin(restoreCs) Then
            If Not VelratoBranchRemoteCopy.ServiceServes(profile) Then
                outcome.Line =
                    "وصل جواب الشركة عن عملك، وتعذر تحديث بيانات الشركة على هذا الجهاز: «خدمات سيلا» لا تعمل لهذه الشركة. اطلب من فني سيلا تشغيلها ثم اضغط «مزامنة»."
                outcome.Detail = "restore not allowed for this account; no service"
            ElseIf VelratoBranchRemoteCopy.RequestRefreshByService(profile) Then
                outcome.Line =
                    "وصل جواب الشركة عن عملك، وتحديث بيانات الشركة طُلب من «خدمات سيلا» وسيتم عند إغلاق البرنامج."
                outcome.Detail = "restore not allowed for this account; requested by the service"
            Else
                outcome.Status = "failed"
                outcome.Line = silent
                outcome.Detail = "restore not allowed for this account; the request could not be written"
            End If
            Return outcome
        End If
        ' localDb is the branch database's connection, built on the restore connection; the engine
        ' version, seed checks and restore all use it.
        Dim localDb As String = SilaBranchSeedService.DatabaseConnection(restoreCs, profile.Database)
        SilaBranchServerHooks.EnsureComposed(False)
        ' The latest snapshot's description is fetched before any local work, so a missing
        ' snapshot costs no database reads.
        Dim snapshot = Wait(Function() client.LatestSnapshotAsync(token))
        If Not snapshot.IsOk Then
            ' Mapped runs first so a cancelled transport call throws before the status is
            ' inspected.
            Dim mappedStatus As String = Mapped(snapshot, token)
            ' "not_found" means the company has no snapshot yet, so fresh data is asked for; any
            ' other failure keeps the answered status with the silent line.
            If String.Equals(snapshot.Status, "not_found", StringComparison.Ordinal) Then
                outcome.Line = NoNewerDataLine
                AskForFreshData(store, client, token, outcome)
            Else
                outcome.Line = silent
                outcome.Detail = "snapshot " & mappedStatus
            End If
            Return outcome
        End If
        Dim snapshotInfo As VelratoMailboxSnapshotInfo = snapshot.Value
        ' A success without a description is treated like no snapshot.
        If snapshotInfo Is Nothing Then
            outcome.Line = NoNewerDataLine
            AskForFreshData(store, client, token, outcome)
            Return outcome
        End If
        ' The manifest is checked against the company public key; a manifest that fails the check
        ' stops the refresh as failed.
        Dim read = SilaBranchSnapshotEnvelope.ReadManifest(snapshotInfo.Manifest,
            device.CompanyPublicKey)
        If Not String.Equals(read.Status, "ok", StringComparison.Ordinal) OrElse read.Manifest Is Nothing Then
            outcome.Status = "failed"
            outcome.Line = silent
            outcome.Detail = "manifest " & read.Status
            Return outcome
        End If
        Dim manifest = read.Manifest
        ' The manifest must name this mailbox, this snapshot id, and the cipher hash and size the
        ' service reported, so a manifest cannot be reused for another download.
        If Not String.Equals(manifest.MailboxId, SilaMailboxIdentity.MailboxIdFor(device.CompanyPublicKey),
                StringComparison.OrdinalIgnoreCase) OrElse manifest.SnapshotId <> snapshotInfo.SnapshotId OrElse
                Not String.Equals(manifest.CipherSha256, snapshotInfo.Sha256, StringComparison.OrdinalIgnoreCase) OrElse
                manifest.CipherSize <> snapshotInfo.Size Then
            outcome.Status = "failed"
            outcome.Line = silent
            outcome.Detail = "manifest does not describe this snapshot or this mailbox"
            Return outcome
        End If
        ' The snapshot key is wrapped per device; without an entry for this device key, or when
        ' unwrapping with the device's private key fails, nothing can be decrypted.
        Dim key = manifest.Keys.FirstOrDefault(Function(k) k.DeviceKey = deviceKey)
        Dim symmetricKey As Byte() =
            If(key Is Nothing, Nothing, SilaBranchSnapshotEnvelope.UnwrapKey(key.Wrapped, store.DeviceSigningPrivateKey))
        If symmetricKey Is Nothing Then
            outcome.Status = "failed"
            outcome.Line = silent
            outcome.Detail = "no key entry for this device"
            Return outcome
        End If
        Try
            ' Only SqlException is caught in this block, and it becomes a failed outcome with the
            ' error number in Detail.
            Dim held = VelratoBranchServerStore.TryRead(localCs)
            If held Is Nothing Then
                outcome.Line = silent
                outcome.Detail = "not a branch database"
                Return outcome
            End If
            ' A snapshot whose backup finished no later than the branch's current seed would not
            ' bring new data, so fresh data is asked for, passing the snapshot's creation time to
            ' the throttle.
            If manifest.BackupFinishedUtc <= held.SeedBackupFinishedUtc Then
                outcome.Line = NoNewerDataLine
                AskForFreshData(store, client, token, outcome, snapshotInfo.CreatedUtc)
                Return outcome
            End If
            ' SQL Server cannot restore a backup taken on a newer major version, so the snapshot's
            ' engine is compared with this server's before downloading.
            If manifest.SqlMajor > EngineMajor(localDb) Then
                outcome.Status = "failed"
                outcome.Line = silent
                outcome.Detail = "the engine is older than the backup"
                Return outcome
            End If
            ' The seed service's refresh rules must pass; the wait code is kept only for open
            ' sessions, unknown sessions or pending documents, otherwise it stays at the default
            ' Failed.
            Dim rules = SilaBranchSeedService.CheckRefresh(localDb, profile.Database, 0)
            If Not rules.Ok Then
                outcome.Line = Waits(rules.Code)
                outcome.Detail = "rules " & rules.Code.ToString()
                If rules.Code = SilaBranchSeedCode.SessionsOpen OrElse
                        rules.Code = SilaBranchSeedCode.SessionsUnknown OrElse
                        rules.Code = SilaBranchSeedCode.PendingDocuments Then outcome.WaitCode = rules.Code
                Return outcome
            End If
            ' localMaxUsed is the highest sequence not pending, meaning work that already left the
            ' store; localAnySent notes whether anything is still deposited.
            Dim localMaxUsed As Long = 0L, localAnySent As Boolean = False
            For Each info In store.ListStates()
                If Not String.Equals(info.State, "pending",
                        StringComparison.Ordinal) AndAlso info.Seq > localMaxUsed Then _
                    localMaxUsed = info.Seq
                If String.Equals(info.State, "deposited",
                        StringComparison.Ordinal) Then localAnySent = True
            Next
            Dim snapshotCoverage = manifest.Coverage.FirstOrDefault(Function(c) c.DeviceKey = deviceKey)
            ' The snapshot must settle this device's work through localMaxUsed. Example: states 1
            ' to 5 sent and 6 pending give 5; coverage settled through 3 means the snapshot is
            ' older.
            If localMaxUsed > 0L AndAlso (snapshotCoverage Is Nothing OrElse
                    snapshotCoverage.SettledThroughSeq < localMaxUsed) Then
                outcome.Line = OlderThanWorkLine
                outcome.Detail = "snapshot older than the branch's work"
                ' The served snapshot time is passed to the throttle only when nothing is
                ' deposited; with work still in transit the normal 15-minute throttle applies.
                AskForFreshData(store, client, token, outcome, If(localAnySent, CType(Nothing, DateTime?), snapshotInfo.CreatedUtc))
                Return outcome
            End If
        Catch ex As SqlClient.SqlException
            outcome.Status = "failed"
            outcome.Line = silent
            outcome.Detail = "local read " & ex.Number.ToString(Inv)
            Return outcome
        End Try
        ' Without a session hook the restore goes ahead; with one, it goes ahead only if
        ' BeforeRefresh returns True, and a throwing hook counts as False.
        Dim holdTheLockHost As Boolean = True
        If session IsNot Nothing AndAlso session.BeforeRefresh IsNot Nothing Then
            holdTheLockHost = False
            Try
                holdTheLockHost = session.BeforeRefresh.Invoke()
            Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
                Trace.TraceWarning("SILA_BRANCH_MAILBOX_CLOSE_FAILED " & ex.GetType().Name)
            End Try
            ' If the hook declines, the cashier is asked to save or close open screens;
            ' AfterRefresh is not called on this path because the Try with the Finally has not
            ' been entered.
            If Not holdTheLockHost Then
                outcome.Line = "وصل جواب الشركة عن عملك عبر سحابة سيلا. احفظ أو أغلق الشاشات المفتوحة ثم اضغط «مزامنة» لتحديث بيانات الشركة."
                Return outcome
            End If
        End If
        ' Both paths start empty so the Finally can call DeleteQuietly safely even when the work
        ' folder was never prepared.
        Dim snapshotFile As String = String.Empty
        Dim backupFile As String = String.Empty
        Try
            Dim workFolder As String
            ' The work folder is prepared through a master connection on the same server, so the
            ' downloaded files sit where the engine can read the backup.
            Using admin As New SqlClient.SqlConnection(SilaBranchSeedService.MasterConnection(localDb))
                admin.Open()
                workFolder = VelratoBranchRemoteCopy.PrepareWorkFolder(admin, profile)
            End Using
            Dim name As String = "mailbox-" & snapshotInfo.SnapshotId.ToString("N")
            snapshotFile = Path.Combine(workFolder, name & ".cipher")
            backupFile = Path.Combine(workFolder, name & ".bak")
            ' Leftovers from an earlier attempt with the same snapshot id, including partial
            ' ".part" files, are removed before downloading.
            DeleteQuietly(snapshotFile)
            DeleteQuietly(backupFile)
            DeleteQuietly(snapshotFile & ".part")
            DeleteQuietly(backupFile & ".part")
            Say(progress, "تُحدَّث بيانات الشركة على هذا الجهاز…")
            ' Download and decryption check the snapshot against the manifest's plain hash; either
            ' failure stops the refresh with the silent line.
            Dim copy = Wait(Function() client.DownloadSnapshotAsync(snapshotInfo,
                snapshotFile, Nothing, token))
            If Mapped(copy, token) <> "ok" Then
                outcome.Line = silent
                outcome.Detail = "download " & copy.Status & ":" & copy.Code
                Return outcome
            End If
            Dim decrypted = SilaBranchSnapshotEnvelope.DecryptFile(snapshotFile, backupFile,
                symmetricKey, manifest.PlainSha256, token)
            If Not String.Equals(decrypted.Status, "ok", StringComparison.Ordinal) Then
                outcome.Status = "failed"
                outcome.Line = silent
                outcome.Detail = "decrypt " & decrypted.Status
                Return outcome
            End If
            ' The cipher file is deleted as soon as the backup is decrypted, so both large files
            ' are not kept longer than needed.
            DeleteQuietly(snapshotFile)
            Dim profileNow As VelratoBranchSeedState
            ' The branch's current seed state is read just before the restore and handed to
            ' RefreshFromLocalFiles with the single backup file.
            Using localCn As New SqlClient.SqlConnection(localDb)
                localCn.Open()
                profileNow = VelratoBranchServerStore.TryReadState(localCn, Nothing)
            End Using
            Dim files As New List(Of String) From {backupFile}
            Dim used = VelratoBranchRemoteCopy.RefreshFromLocalFiles(New VelratoBranchRemoteCopyResult(), profile,
                localDb, files, True, profileNow, True, Nothing, progress)
            If String.Equals(used.Status, "done", StringComparison.Ordinal) Then
                ' After a completed restore the mailbox settings are told to Forget, and the line
                ' names the uploaded count and the backup time.
                SilaBranchMailboxSettings.Forget()
                outcome.Status = "refreshed"
                outcome.SnapshotUtc = manifest.BackupFinishedUtc
                outcome.Line = RefreshedPrefix &
                    If(result.Uploaded > 0, VelratoBranchSync.SentWords(result.Uploaded),
                    "لا مستندات جديدة للإرسال") & "، وبيانات الشركة حتى " &
                    VelratoBranchSync.ClockText(manifest.BackupFinishedUtc) & "."
            ElseIf String.Equals(used.Status, "waiting", StringComparison.Ordinal) Then
                ' A waiting restore reuses the Waits lines and keeps the answered status, while
                ' any other result fails.
                outcome.Line = Waits(used.Code)
                outcome.Detail = "refresh waiting " & used.Code.ToString()
            Else
                outcome.Status = "failed"
                outcome.Line = silent
                outcome.Detail = "refresh " & used.Code.ToString() & " " & used.Detail
            End If
            Return outcome
        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_REFRESH " & ex.GetType().Name)
            outcome.Status = "failed"
            outcome.Line = silent
            outcome.Detail = "refresh " & ex.GetType().Name
            Return outcome
        Finally
            DeleteQuietly(backupFile)
            DeleteQuietly(backupFile & ".part")
            DeleteQuietly(snapshotFile)
            DeleteQuietly(snapshotFile & ".part")
            If session IsNot Nothing AndAlso session.AfterRefresh IsNot Nothing Then
                Try
                    session.AfterRefresh.Invoke()
                Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
                    Trace.TraceWarning("SILA_BRANCH_MAILBOX_REOPEN_FAILED " & ex.GetType().Name)
                End Try
            End If
        End Try
    End Function
    ''' <summary>Reads the major version of the SQL Server engine.</summary>
    ''' <param name="restoreCs">A connection string to the server.</param>
    ''' <returns>The major version of the engine.</returns>
    Private Shared Function EngineMajor(restoreCs As String) As Integer
        ' Opens a master connection on the same server as the given connection string.
        Using cn As New SqlClient.SqlConnection(SilaBranchSeedService.MasterConnection(restoreCs))
            cn.Open()
            ' PARSENAME counts parts from the right, so part 4 of a four-part version is its first
            ' number; "15.0.2000.5" gives 15.
            Using cmd As New SqlClient.SqlCommand(
                "SELECT CONVERT(int,PARSENAME(CONVERT(nvarchar(128),SERVERPROPERTY('ProductVersion')),4))", cn) With {
                    .CommandTimeout = 15
                }
                Return Convert.ToInt32(cmd.ExecuteScalar(), Inv)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' One uploaded work item: its id, the file hash and range, and NewRanges, the sequences that
    ''' this upload moved to deposited.
    ''' </summary>
    Private NotInheritable Class MailedItem
        Public Id As Guid
        Public Sha As String = String.Empty
        Public First As Long
        Public Last As Long
        Public ReadOnly NewRanges As New List(Of Long())
    End Class
    ''' <summary>
    ''' In-memory form of sent.json; ReadRecord and WriteRecord map each field to a JSON key, and an
    ''' empty InProgressFile means no export in progress.
    ''' </summary>
    Private NotInheritable Class Record
        Public ReadOnly Mailed As New List(Of Long())
        Public ReadOnly Items As New List(Of MailedItem)
        Public ReadOnly Requeued As New List(Of Long)
        Public InProgressFile As String = String.Empty
        Public InProgressFirst As Long
        Public InProgressLast As Long
    End Class
    ''' <summary>
    ''' Result of RefreshFromSnapshot that RunPass copies into the exchange result; Status defaults
    ''' to "answered".
    ''' </summary>
    Private NotInheritable Class RefreshOutcome
        Public Status As String = "answered"
        Public Line As String = String.Empty
        Public SnapshotUtc As DateTime?
        Public Detail As String = String.Empty
        ''' <summary>
        ''' Failed is the default wait code, meaning the refresh is not waiting on any condition.
        ''' </summary>
        Public WaitCode As SilaBranchSeedCode = SilaBranchSeedCode.Failed
    End Class
End Class
