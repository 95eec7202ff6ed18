' Manages a per-company local copy of the company SQL Server database on this computer: it plans
' and turns the copy on, refreshes it on a host cycle or on request, removes it, and tells the
' company server what changed. Enable, refresh and removal each take the WorkLock (in-process
' gate, then named mutex) before touching the copy, and StartJob adds a one-job-per-company table
' that cancellation and status reads share. Progress is kept in the folder's reference.state JSON,
' which is written before each phase's work starts. A reference.location pointer is written only
' after verification passes and is what marks the copy ready. A separate server note file records
' the last enable, refresh or remove until a successful cycle delivers it, and two shared caches
' remember file existence, updated by this class's own writes.
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Owns every decision about the reference copy on this computer:
''' turning it on, updating it, and removing it.
'''
''' One workflow. The same decisions and the same Arabic text whether a
''' manager clicked the button or the hidden background host advanced the
''' copy on an interval.
'''
''' The durable truth is the copy folder itself - the
''' <c>reference.location</c> pointer plus the small <c>reference.state</c>
''' file - so a copy interrupted while it was being prepared resumes from
''' where it stopped at the next Enable.
''' </summary>
''' <remarks>
''' State file format (reference.state, version 1): one JSON file, written
''' under a temporary name and moved into place, read defensively.
''' <c>phase</c> is one of database, copy, verify, ready. <c>size_mb</c> -1
''' means unknown.
''' </remarks>
Public NotInheritable Class SilaReferenceManager

    ''' <summary>
    ''' Name of the state file inside the company folder; HasReferenceFolder counts it, like the
    ''' pointer, as evidence of a reference, so a copy stopped half-way through preparation still
    ''' counts as present.
    ''' </summary>
    Public Const StateFileName As String = "reference.state"
    ''' <summary>
    ''' ReadState treats a state file larger than 16384 bytes exactly like a missing one and never
    ''' parses it.
    ''' </summary>
    Private Const MaxStateBytes As Integer = 16384

    ''' <summary>
    ''' Counters raised with Interlocked: CycleChecks by each AfterCycleCore call, FileProbes only
    ''' on HasReferenceFolder cache misses, RefreshesStarted only once a refresh passes its due
    ''' check, RemovalsStarted on each RemoveCore call; nothing here resets them.
    ''' </summary>
    Public Shared CycleChecks As Integer
    Public Shared FileProbes As Integer
    Public Shared RefreshesStarted As Integer
    Public Shared RemovalsStarted As Integer

    ''' <summary>
    ''' The server note: a small file of a desired state the server
    ''' missed, written by whoever changed the reference and sent on the
    ''' first cycle the server answers.
    ''' </summary>
    Public Const ServerNoteFileName As String = "reference-server.note"

    ''' <summary>Existence checks of the server note that touched the disk.</summary>
    Friend Shared NoteProbes As Integer

    ''' <summary>
    ''' The single environment; tests may replace it before acting.
    ''' </summary>
    Friend Shared Env As SilaReferenceEnvironment = New SilaReferenceEnvironment()

    ''' <summary>
    ''' A refresh attempted this recently is not attempted again; a
    ''' forced refresh ignores this.
    ''' </summary>
    Friend Shared MinimumRefreshInterval As TimeSpan = TimeSpan.FromMinutes(5)

    ''' <summary>
    ''' Existence cache of reference folders, answered from memory after
    ''' the first look. Updated by our own writes and our own removal.
    ''' </summary>
    Private Shared ReadOnly Cache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>One running operation per company, with a token the
    ''' cancel button flips and the reported stage.</summary>
    Private Shared ReadOnly Jobs As New Dictionary(Of String, Job)(StringComparer.Ordinal)
    ''' <summary>
    ''' One entry per running operation in Jobs: Kind is "enable" or "refresh" as set by StartJob,
    ''' Cts is what CancelJob cancels, Work is the started task, and Progress is replaced wholesale
    ''' by each report so StateCore always reads the latest one.
    ''' </summary>
    Private NotInheritable Class Job
        Public Kind As String = String.Empty
        Public ReadOnly Cts As New CancellationTokenSource()
        Public Work As Task(Of SilaReferenceManagerResult)
        Public Progress As SilaReferenceManagerProgress
    End Class

    ''' <summary>
    ''' The computer-wide work lock: an in-process gate plus a named
    ''' mutex. The mutex is taken INSIDE the gate, gate first in every
    ''' path, so the order (gate, mutex) is total and deadlock-free.
    ''' </summary>
    Private Shared ReadOnly WorkGate As New SemaphoreSlim(1, 1)

    ''' <summary>
    ''' In-memory form of reference.state; each field maps to one JSON key in WriteState and
    ''' ReadState. Engine holds "localdb" or "instance:" plus a name, which MakePlan reads to resume
    ''' on the same engine. SizeMb -1 means the size is unknown, and RefreshWork recomputes it.
    ''' </summary>
    Friend NotInheritable Class StateFile
        Public Phase As String = String.Empty
        Public Server As String = String.Empty
        Public Database As String = String.Empty
        Public Engine As String = String.Empty
        Public Attachments As Boolean
        Public AsOfUtc As DateTime?
        Public LastRefreshUtc As DateTime?
        Public LastAttemptUtc As DateTime?
        Public Note As String = String.Empty
        Public SizeMb As Long = -1
        Public Tables As Integer
        Public FolderFallback As Boolean
    End Class

    ''' <summary>
    ''' Holds the gate and, when it could be opened, the named mutex; TryEnter returns an instance
    ''' only when the lock is held, and Dispose releases the mutex first and then the gate, the
    ''' reverse of acquisition.
    ''' </summary>
    Private NotInheritable Class WorkLock
        Implements IDisposable

        Private _mutex As Mutex
        Private _gate As Boolean

        ''' <summary>
        ''' A waitMs of 0 means a single attempt at each part; the gate is tried first, so a failure
        ''' there holds nothing and needs no cleanup.
        ''' </summary>
        Public Shared Function TryEnter(waitMs As Integer) As WorkLock
            Dim l As New WorkLock()
            If Not WorkGate.Wait(waitMs) Then
                Return Nothing
            End If
            l._gate = True
            Try
                ' Created without initial ownership; the "Local\" prefix places the name in the
                ' current session's namespace.
                l._mutex = New Mutex(False, "Local\SilaReferenceWork")
                Dim got As Boolean
                Try
                    ' An abandoned mutex means its previous owner ended while holding it; the wait
                    ' still hands ownership to this thread, so it counts as acquired.
                    got = l._mutex.WaitOne(waitMs)
                Catch ex As AbandonedMutexException
                    got = True
                End Try
                ' On a timeout the mutex handle is disposed and cleared first, so the following
                ' Dispose does not call ReleaseMutex on a mutex this thread never owned; Dispose
                ' then gives the gate back.
                If Not got Then
                    l._mutex.Dispose()
                    l._mutex = Nothing
                    l.Dispose()
                    Return Nothing
                End If
            Catch ex As UnauthorizedAccessException
                ' Another user's session owns the mutex; the gate alone
                ' serializes this process.
                l._mutex = Nothing
            Catch ex As IO.IOException
                ' A failure to open the named mutex is handled like the access case above: the
                ' lock is returned holding only the gate.
                l._mutex = Nothing
            End Try
            Return l
        End Function

        ''' <summary>
        ''' ReleaseMutex raises ApplicationException when the calling thread does not own the mutex;
        ''' it is swallowed so that the gate is still released. Clearing _gate makes a second
        ''' Dispose do nothing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _mutex IsNot Nothing Then
                Try
                    _mutex.ReleaseMutex()
                Catch ex As ApplicationException
                End Try
                _mutex.Dispose()
                _mutex = Nothing
            End If
            If _gate Then
                _gate = False
                WorkGate.Release()
            End If
        End Sub
    End Class

    ''' <summary>Existence cache of the server note, like the cache above.</summary>
    Private Shared ReadOnly NoteCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' All members are shared; the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>The single security-database name for a company.</summary>
    Public Shared Function DatabaseName(companyKey As String) As String
        ' The company key must pass IsCompanyKey before its first 32 characters are taken.
        If Not SilaReferenceTicket.IsCompanyKey(companyKey) Then
            Throw New ArgumentException("company")
        End If
        ' The name is "SilaRef_" followed by the key's first 32 characters in lower case, so keys
        ' that differ only in letter case map to the same database; RemoveCore recomputes this
        ' name to decide whether a recorded database may be dropped.
        Return "SilaRef_" & companyKey.Substring(0, 32).ToLowerInvariant()
    End Function

    ''' <summary>The folder for a company: the offline store folder and
    ''' the reference folder are one and the same.</summary>
    Private Shared Function FolderOf(companyKey As String) As String
        ' The offline store and the reference share one folder, so device.dat, the pointer, the
        ' state file and the server note all sit side by side.
        Return SilaReferenceTicket.FolderOf(Env.OfflineRoot(), companyKey)
    End Function

    Private Shared Function KeyOf(folder As String) As String
        ' The last path segment after trimming a trailing backslash: for a folder "...\Root\Abc\"
        ' this gives "Abc". RemoveCore uses it as the company key for the job table and the
        ' expected database name.
        Return IO.Path.GetFileName(folder.TrimEnd("\"c))
    End Function

    ' ---------- state file ----------

    Private Shared Function FormatUtc(value As DateTime?) As String
        ' No value is written as an empty string, which ParseUtc turns back into Nothing.
        If Not value.HasValue Then
            Return String.Empty
        End If
        ' SpecifyKind relabels the value without converting it, so it must already be UTC;
        ' fractional seconds are dropped, for example 12:30:45.9 is written as "...T12:30:45Z".
        Return DateTime.SpecifyKind(value.Value, DateTimeKind.Utc).ToString(
            "yyyy-MM-dd'T'HH:mm:ss'Z'", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Accepts only the exact format FormatUtc writes; the two styles make the parsed value's Kind
    ''' Utc. Anything else, including Nothing or an empty string, gives Nothing rather than an
    ''' exception.
    ''' </summary>
    Private Shared Function ParseUtc(text As String) As DateTime?
        Dim d As DateTime
        If DateTime.TryParseExact(If(text, String.Empty), "yyyy-MM-dd'T'HH:mm:ss'Z'",
                                  Globalization.CultureInfo.InvariantCulture,
                                  Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, d) Then
            Return d
        End If
        Return Nothing
    End Function

    ''' <summary>Reads the manager state; a missing or unreadable file is
    ''' not an error - it is an absent note.</summary>
    Friend Shared Function ReadState(folder As String) As StateFile
        ' Every failure path returns Nothing, so callers distinguish only "state present" from "no
        ' usable state".
        Try
            Dim target = IO.Path.Combine(folder, StateFileName)
            ' The size is checked before any read, so an oversized file is never loaded into
            ' memory.
            If Not IO.File.Exists(target) OrElse New IO.FileInfo(target).Length > MaxStateBytes Then
                Return Nothing
            End If
            ' The decoder is created with throwOnInvalidBytes, so malformed UTF-8 throws and lands
            ' in the catch below as an absent state. DateParseHandling.None keeps timestamps as
            ' plain strings for ParseUtc, and MaxDepth 4 rejects deeper nesting.
            Using parser = New JsonTextReader(New IO.StringReader(IO.File.ReadAllText(target, New UTF8Encoding(False, True)))) With {.DateParseHandling = DateParseHandling.None, .MaxDepth = 4}
                Dim inner As JObject = JObject.Load(parser)
                ' Any version value other than 1 ends the read here.
                If inner.Value(Of Long)("v") <> 1 Then
                    ' An unknown state version is an absent note: the
                    ' copy is still good, the phase is recomputed.
                    Return Nothing
                End If
                ' Missing string keys become empty strings, and each timestamp goes through
                ' ParseUtc separately, so one malformed date becomes Nothing without discarding
                ' the rest. A "tables" value beyond Integer range overflows in CInt and is caught
                ' as an absent state.
                Return New StateFile() With {
                    .Phase = If(inner.Value(Of String)("phase"), String.Empty),
                    .Server = If(inner.Value(Of String)("server"), String.Empty),
                    .Database = If(inner.Value(Of String)("database"), String.Empty),
                    .Engine = If(inner.Value(Of String)("engine"), String.Empty),
                    .Attachments = inner.Value(Of Boolean)("attachments"),
                    .AsOfUtc = ParseUtc(inner.Value(Of String)("as_of_utc")),
                    .LastRefreshUtc = ParseUtc(inner.Value(Of String)("last_refresh_utc")),
                    .LastAttemptUtc = ParseUtc(inner.Value(Of String)("last_attempt_utc")),
                    .Note = If(inner.Value(Of String)("note"), String.Empty),
                    .SizeMb = inner.Value(Of Long)("size_mb"),
                    .Tables = CInt(inner.Value(Of Long)("tables")),
                    .FolderFallback = inner.Value(Of Boolean)("folder_fallback")}
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' An unreadable or damaged state file is an absent note,
            ' not a failed reference: the pointer alone keeps the
            ' reference working; a new Enable writes a fresh state.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike TryWriteState, this lets I/O errors propagate, so a phase write in EnableCore that
    ''' fails aborts the enable and surfaces through Enable's catch as Failed.
    ''' </summary>
    Friend Shared Sub WriteState(folder As String, s As StateFile)
        Dim inner As New JObject()
        ' Version 1 is the only version ReadState accepts.
        inner("v") = New JValue(1L)
        inner("phase") = New JValue(s.Phase)
        inner("server") = New JValue(s.Server)
        inner("database") = New JValue(s.Database)
        inner("engine") = New JValue(s.Engine)
        inner("attachments") = New JValue(s.Attachments)
        inner("as_of_utc") = New JValue(FormatUtc(s.AsOfUtc))
        inner("last_refresh_utc") = New JValue(FormatUtc(s.LastRefreshUtc))
        inner("last_attempt_utc") = New JValue(FormatUtc(s.LastAttemptUtc))
        inner("note") = New JValue(s.Note)
        inner("size_mb") = New JValue(s.SizeMb)
        ' Stored as a JSON integer; ReadState reads it back as Long and narrows it with CInt.
        inner("tables") = New JValue(CLng(s.Tables))
        inner("folder_fallback") = New JValue(s.FolderFallback)
        ' updated_utc is written for every save but never read back by ReadState.
        inner("updated_utc") = New JValue(FormatUtc(DateTime.UtcNow))
        Dim target = IO.Path.Combine(folder, StateFileName)
        ' A fresh unique temporary name per write keeps two writers from sharing a temporary file.
        Dim temp = target & "." & Guid.NewGuid().ToString("N") & ".tmp"
        IO.File.WriteAllText(temp, inner.ToString(Formatting.None), New UTF8Encoding(False))
        Try
            ' Between the delete and the move no state file exists; a concurrent ReadState then
            ' sees an absent state, which it already tolerates.
            If IO.File.Exists(target) Then
                IO.File.Delete(target)
            End If
            IO.File.Move(temp, target)
        Finally
            ' Reached with the temporary file still present only when the move failed; removing it
            ' leaves no ".tmp" file behind.
            If IO.File.Exists(temp) Then
                IO.File.Delete(temp)
            End If
        End Try
        ' A state file alone makes the folder count as holding a reference, so the cache is marked
        ' true after every successful write.
        SetCache(folder, True)
    End Sub

    ''' <summary>The note is not worth dying over - losing it means a
    ''' later cycle re-derives the state from the pointer alone.</summary>
    Private Shared Sub TryWriteState(folder As String, s As StateFile)
        ' Used after a refresh attempt and for Enable's failure note, where a lost state write
        ' must not replace the result already obtained.
        Try
            WriteState(folder, s)
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' The key is normalized exactly as in HasReferenceFolder (full path, trailing backslash
    ''' trimmed), so both address the same entry; GetFullPath throws on an unusable path, and that
    ''' reaches the caller.
    ''' </summary>
    Private Shared Sub SetCache(folder As String, value As Boolean)
        SyncLock Cache
            Cache(IO.Path.GetFullPath(folder).TrimEnd("\"c)) = value
        End SyncLock
    End Sub

    ''' <summary>Whether the folder holds a reference pointer or a state
    ''' file; answered from memory after the first look.</summary>
    Friend Shared Function HasReferenceFolder(folder As String) As Boolean
        ' A null or empty folder never reaches GetFullPath, which would throw on it.
        If String.IsNullOrEmpty(folder) Then
            Return False
        End If
        Dim full As String
        Try
            full = IO.Path.GetFullPath(folder).TrimEnd("\"c)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
        ' The cache is consulted under the lock, but the disk probe below runs outside it, so two
        ' threads may probe at once; both store the same answer.
        SyncLock Cache
            Dim value As Boolean
            If Cache.TryGetValue(full, value) Then
                Return value
            End If
        End SyncLock
        ' FileProbes therefore counts only looks that reach the disk.
        Interlocked.Increment(FileProbes)
        Dim result As Boolean
        Try
            ' Either file is enough: the pointer marks a ready copy, and the state file alone
            ' marks a preparation still in progress or interrupted.
            result = IO.File.Exists(IO.Path.Combine(full, "reference.location")) OrElse
                     IO.File.Exists(IO.Path.Combine(full, StateFileName))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result = False
        End Try
        SyncLock Cache
            ' A false answer is remembered too, so afterwards only this class's own writes
            ' (WriteState, SetCache) change it.
            Cache(full) = result
        End SyncLock
        Return result
    End Function

    ''' <summary>Whether a reference copy exists on this computer for
    ''' the company.</summary>
    Public Shared Function HasReference(companyKey As String) As Boolean
        ' A key that fails the check, or any error while resolving the folder, answers False
        ' rather than throwing.
        Try
            If Not SilaReferenceTicket.IsCompanyKey(companyKey) Then
                Return False
            End If
            Return HasReferenceFolder(FolderOf(companyKey))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ' ---------- server note ----------
    ' A note placed in the reference folder by whoever changed the
    ' reference; the hidden host sends it to the server in the
    ' computer's name on the first cycle the server answers.

    ''' <summary>The canonical folder path used as the note cache key.</summary>
    Private Shared Function NoteKey(folder As String) As String
        ' Same normalization as the reference cache key; an unusable path throws here.
        Return IO.Path.GetFullPath(folder).TrimEnd("\"c)
    End Function

    ''' <summary>Writes the note of what the server needs to be told;
    ''' does nothing when the folder is absent.</summary>
    Friend Shared Sub NoteForServer(folder As String, action As String, asOfUtc As DateTime?)

        ' Only the listed exception types are swallowed; any other exception reaches the caller.
        Try
            ' The note is never the reason a folder is created; without the folder nothing is
            ' written.
            If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then
                Return
            End If
            Dim target = IO.Path.Combine(folder, ServerNoteFileName)
            ' Only "enable" carries a since date (the current time); "refresh" and "remove" start
            ' with none.
            Dim sinceUtc As DateTime? = If(action = "enable", DateTime.UtcNow, CType(Nothing, DateTime?))
            Dim old = ReadNote(target)
            ' Example: an enable noted at 10:00 and a refresh at 11:00, before any delivery, leave
            ' one note with action "enable", since 10:00, and the refresh's as-of date. A "remove"
            ' replaces whatever was pending, and a later "enable" replaces a pending "remove".
            If action = "refresh" AndAlso old IsNot Nothing AndAlso old.Value(Of String)("action") = "enable" Then
                ' The server has not yet heard the enable: a refresh
                ' keeps it an enable, with its own date.
                action = "enable"
                sinceUtc = ParseUtc(old.Value(Of String)("since_utc"))
            End If
            Dim o As New JObject()
            o("v") = 1L
            o("action") = action
            o("since_utc") = FormatUtc(sinceUtc)
            ' A removal reports no data date.
            o("as_of_utc") = FormatUtc(If(action = "remove", CType(Nothing, DateTime?), asOfUtc))
            ' Every new note starts its delivery count at zero, whatever the previous note had
            ' reached.
            o("tries") = 0L
            WriteNote(target, o)
            ' The cache is marked only after the write succeeded, so HasServerNote can answer
            ' without touching the disk.
            SyncLock NoteCache
                NoteCache(NoteKey(folder)) = True
            End SyncLock
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse
                                   TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
            ' An unwritten note is not an error; the reference itself
            ' was already changed.
        End Try
    End Sub

    ''' <summary>Reads a note, tolerant of failure, of an unknown
    ''' version and of a file bigger than a note is.</summary>
    Private Shared Function ReadNote(target As String) As JObject
        ' Anything that is not a version-1 object naming one of the three known actions comes back
        ' as Nothing, which SendServerNote treats as unreadable and drops.
        Try
            ' A note larger than 4096 bytes is ignored without being read.
            If Not IO.File.Exists(target) OrElse New IO.FileInfo(target).Length > 4096 Then
                Return Nothing
            End If
            ' The same strict UTF-8 decoding as ReadState; MaxDepth 2 allows only the flat object
            ' that NoteForServer writes.
            Using parser = New JsonTextReader(New IO.StringReader(IO.File.ReadAllText(target, New UTF8Encoding(False, True)))) With {.DateParseHandling = DateParseHandling.None, .MaxDepth = 2}
                Dim o As JObject = JObject.Load(parser)
                If o.Value(Of Long)("v") <> 1 Then
                    Return Nothing
                End If
                Select Case If(o.Value(Of String)("action"), String.Empty)
                    Case "enable", "refresh", "remove"
                        Return o
                End Select
                Return Nothing
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

    ''' <summary>No ".tmp" litter: the text is written under a unique
    ''' name and replaces the previous one with a rename.</summary>
    Private Shared Sub WriteNote(target As String, o As JObject)
        ' Exceptions are left to the callers: NoteForServer and SendServerNote each catch them.
        Dim temp = target & "." & Guid.NewGuid().ToString("N") & ".tmp"
        IO.File.WriteAllText(temp, o.ToString(Formatting.None), New UTF8Encoding(False))
        Try
            If IO.File.Exists(target) Then
                IO.File.Delete(target)
            End If
            IO.File.Move(temp, target)
        Finally
            If IO.File.Exists(temp) Then
                IO.File.Delete(temp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Delete failures are swallowed, and the cache is marked false either way, so later checks
    ''' stop looking at the disk for this folder.
    ''' </summary>
    Private Shared Sub DropNote(folder As String)
        Try
            Dim target = IO.Path.Combine(folder, ServerNoteFileName)
            If IO.File.Exists(target) Then
                IO.File.Delete(target)
            End If
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
        SyncLock NoteCache
            NoteCache(NoteKey(folder)) = False
        End SyncLock
    End Sub

    ''' <summary>Whether a note is waiting, answered from memory after
    ''' the first look at the disk.</summary>
    Friend Shared Function HasServerNote(folder As String) As Boolean
        ' Null or empty answers False before GetFullPath could throw on it.
        If String.IsNullOrEmpty(folder) Then
            Return False
        End If
        Dim full As String
        Try
            full = NoteKey(folder)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
        ' The same look-up, probe and store sequence as HasReferenceFolder, counted in NoteProbes
        ' instead.
        SyncLock NoteCache
            Dim value As Boolean
            If NoteCache.TryGetValue(full, value) Then
                Return value
            End If
        End SyncLock
        Interlocked.Increment(NoteProbes)
        Dim result As Boolean
        Try
            result = IO.File.Exists(IO.Path.Combine(full, ServerNoteFileName))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result = False
        End Try
        SyncLock NoteCache
            NoteCache(full) = result
        End SyncLock
        Return result
    End Function

    ''' <summary>Sends a waiting note to the server through the company
    ''' connection. Returns none, sent, old, refused, kept or
    ''' dropped.</summary>
    Public Shared Function SendServerNote(folder As String, companyConnectionString As String, deviceKey As String) As String
        ' Any exception leaves the note in place with its delivery count unchanged and answers
        ' "kept".
        Try
            ' The cached existence check comes first, so a cycle with no note pending does not
            ' read the disk.
            If Not HasServerNote(folder) Then
                Return "none"
            End If
            Dim target = IO.Path.Combine(folder, ServerNoteFileName)
            Dim o = ReadNote(target)
            Dim key As Guid
            ' An unreadable note is removed; a readable one lacking a usable device key or a
            ' connection string stays and does not count as a delivery attempt.
            If o Is Nothing OrElse Not Guid.TryParse(If(deviceKey, String.Empty), key) OrElse
               String.IsNullOrWhiteSpace(companyConnectionString) Then
                ' An unreadable note is dropped; a readable one without
                ' a device key or connection is kept for later.
                If o Is Nothing Then
                    DropNote(folder)
                End If
                Return If(o Is Nothing, "dropped", "kept")
            End If
            ' Empty or malformed dates in the note become Nothing and are sent as SQL NULL.
            Dim status = ReportToServer(companyConnectionString, key, o.Value(Of String)("action"),
                                        ParseUtc(o.Value(Of String)("since_utc")),
                                        ParseUtc(o.Value(Of String)("as_of_utc")))
            ' "sent", "old" and "refused" all end the note; only a transport failure keeps it.
            If status <> "transport" Then
                ' The server answered: the note is done with.
                DropNote(folder)
                Return status
            End If
            ' Example: a first transport failure raises tries from 0 to 1 and rewrites the note as
            ' "kept"; a second raises it to 2 and drops it, so a note outlives exactly one failed
            ' delivery.
            Dim tries As Long = o.Value(Of Long)("tries") + 1
            If tries >= 2 Then
                ' Twice it did not reach the server: dropped.
                DropNote(folder)
                Return "dropped"
            End If
            o("tries") = tries
            WriteNote(target, o)
            Return "kept"
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' The note stays where it is and is tried again.
            Return "kept"
        End Try
    End Function

    ''' <summary>Reports the device's reference action to the server:
    ''' sent, old (the server has no such procedure), refused, or
    ''' transport when the server could not be reached.</summary>
    Public Shared Function ReportToServer(companyConnectionString As String,
                                          deviceKey As Guid, action As String,
                                          sinceUtc As DateTime?, asOfUtc As DateTime?) As String
        ' Outcome codes: "old" when the procedure is missing or returns a negative number,
        ' "refused" for two specific server error numbers, "transport" for any other SQL or
        ' connection failure, otherwise "sent".
        Try
            Dim b As New SqlClient.SqlConnectionStringBuilder(companyConnectionString)
            ' A connect timeout of 0 (wait forever) or above 10 seconds becomes 10: a 30 becomes
            ' 10, while a 5 is kept.
            If b.ConnectTimeout = 0 OrElse b.ConnectTimeout > 10 Then
                b.ConnectTimeout = 10
            End If
            Using c As New SqlClient.SqlConnection(b.ConnectionString)
                c.Open()
                ' OBJECT_ID with type N'P' checks for the stored procedure; when it is absent the
                ' batch returns -1 instead of failing, which maps to "old" below.
                Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID(N'sila_web.v1_desktop_device_reference',N'P') IS NULL SELECT CONVERT(int,-1) ELSE EXEC sila_web.v1_desktop_device_reference @k,@a,@s,@o", c)
                    cmd.CommandTimeout = 15
                    cmd.Parameters.Add("@k", SqlDbType.UniqueIdentifier).Value = deviceKey
                    ' The parameter holds up to 10 characters; the three actions are at most
                    ' seven.
                    cmd.Parameters.Add("@a", SqlDbType.VarChar, 10).Value = If(action, String.Empty)
                    ' DATETIME2 carries the UTC values; a missing date is sent as NULL.
                    cmd.Parameters.Add("@s", SqlDbType.DateTime2).Value = If(sinceUtc.HasValue, CType(sinceUtc.Value, Object), DBNull.Value)
                    cmd.Parameters.Add("@o", SqlDbType.DateTime2).Value = If(asOfUtc.HasValue, CType(asOfUtc.Value, Object), DBNull.Value)
                    Dim value = cmd.ExecuteScalar()
                    ' A NULL or absent scalar, or any value of zero or more, counts as "sent".
                    Return If(value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso
                              Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture) < 0,
                              "old", "sent")
                End Using
            End Using
        Catch ex As SqlClient.SqlException When ex.Number = 51701 OrElse ex.Number = 51410
            ' The server refused this device.
            Return "refused"
        Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is ArgumentException OrElse TypeOf ex Is TimeoutException
            ' Not heard: the note is kept and sent again.
            Return "transport"
        End Try
    End Function

    ' ---------- result building and cancellation plumbing ----------

    Private Shared Function R(code As SilaReferenceManagerCode, message As String,
                              Optional detail As String = "") As SilaReferenceManagerResult
        ' Null message or detail become empty strings, so callers such as Enable can test
        ' Message.Length without a null check.
        Return New SilaReferenceManagerResult() With {.Code = code, .Message = If(message, String.Empty), .Detail = If(detail, String.Empty)}
    End Function

    ''' <summary>
    ''' Progress is best effort: without a callback nothing happens, and an exception thrown by the
    ''' callback is swallowed so that it never changes an operation's result.
    ''' </summary>
    Private Shared Sub Report(progress As Action(Of SilaReferenceManagerProgress), phase As String,
                              Optional engine As SilaReferenceProgress = Nothing, Optional line As String = "")
        If progress Is Nothing Then
            Return
        End If
        Try
            Dim p = New SilaReferenceManagerProgress() With {.Phase = phase, .Line = If(line, String.Empty)}
            ' Table counts and the remaining-time estimate are copied only when the copy engine
            ' supplied its own progress.
            If engine IsNot Nothing Then
                p.TablesDone = engine.TablesDone
                p.TablesTotal = engine.TablesTotal
                p.EstimatedRemainingSeconds = engine.EstimatedRemainingSeconds
            End If
            progress(p)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' A closed window's progress is not an installation result.
        End Try
    End Sub

    ''' <summary>
    ''' The returned task already carries the body's result: the body's exceptions become a Failed
    ''' result, and the job entry is removed when the body ends however it ends.
    ''' </summary>
    Private Shared Function StartJob(companyKey As String, kind As String,
                                     body As Func(Of CancellationToken, Action(Of SilaReferenceManagerProgress), SilaReferenceManagerResult)) As Task(Of SilaReferenceManagerResult)
        ' The initial phase matches the first Report each body makes ("refresh" for a refresh,
        ' "check" for an enable), so StateCore has a phase to show before the body's first report.
        Dim newJob = New Job() With {.Kind = kind, .Progress = New SilaReferenceManagerProgress() With {.Phase = If(kind = "refresh", "refresh", "check")}}
        SyncLock Jobs
            ' A second start for the same company runs nothing and returns an already completed
            ' Busy task.
            If Jobs.ContainsKey(companyKey) Then
                Return Task.FromResult(R(SilaReferenceManagerCode.Busy,
                                        "يعمل البرنامج على المرجع الآن. انتظر حتى ينتهي.", ""))
            End If
            Jobs(companyKey) = newJob
        End SyncLock
        Dim key = companyKey
        ' The reporter only stores the latest progress on the job; callers see it through
        ' StateCore and State, not through a callback.
        Dim reportProgress = CType(Sub(p As SilaReferenceManagerProgress) newJob.Progress = p, Action(Of SilaReferenceManagerProgress))
        ' The task is created unstarted and started on the thread-pool scheduler only after it has
        ' been stored in Work.
        newJob.Work = New Task(Of SilaReferenceManagerResult)(Function()
                                                                   Try
                                                                       Return body(newJob.Cts.Token, reportProgress)
                                                                   Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                                                                       ' The detail keeps only the exception's type name.
                                                                       Return R(SilaReferenceManagerCode.Failed,
                                                                                "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي.", ex.GetType().Name)
                                                                   Finally
                                                                       ' Removing the entry in Finally is what lets the
                                                                       ' next start for this company run.
                                                                       SyncLock Jobs
                                                                           Jobs.Remove(key)
                                                                       End SyncLock
                                                                   End Try
                                                               End Function)
        newJob.Work.Start(TaskScheduler.Default)
        Return newJob.Work
    End Function

    ''' <summary>
    ''' A key that fails the check returns a completed Failed task and registers no job. Otherwise
    ''' Enable runs inside the job with the job's token and reporter, and Enable itself still takes
    ''' the WorkLock.
    ''' </summary>
    Public Shared Function StartEnable(companyConnectionString As String, companyKey As String, actor As Long,
                                       options As SilaReferenceEnableOptions) As Task(Of SilaReferenceManagerResult)
        If Not SilaReferenceTicket.IsCompanyKey(companyKey) Then
            Return Task.FromResult(R(SilaReferenceManagerCode.Failed,
                                    "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي.", "company"))
        End If
        Return StartJob(companyKey, "enable",
                        Function(token As CancellationToken, progress As Action(Of SilaReferenceManagerProgress)) Enable(companyConnectionString, companyKey, actor, options, progress, token))
    End Function

    ''' <summary>
    ''' Passes force = True, so a refresh started this way ignores MinimumRefreshInterval.
    ''' </summary>
    Public Shared Function StartRefresh(companyConnectionString As String, companyKey As String) As Task(Of SilaReferenceManagerResult)
        If Not SilaReferenceTicket.IsCompanyKey(companyKey) Then
            Return Task.FromResult(R(SilaReferenceManagerCode.Failed,
                                    "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي.", "company"))
        End If
        Return StartJob(companyKey, "refresh",
                        Function(token As CancellationToken, progress As Action(Of SilaReferenceManagerProgress)) RefreshCore(FolderOf(companyKey), companyConnectionString, token, True, progress))
    End Function

    ''' <summary>
    ''' Only signals the token; True means a job was found, not that it has stopped. The lookup
    ''' happens under the lock and the cancel outside it, and a source already disposed is ignored.
    ''' </summary>
    Public Shared Function CancelJob(companyKey As String) As Boolean
        Dim found As Job = Nothing
        SyncLock Jobs
            If Not Jobs.TryGetValue(If(companyKey, String.Empty), found) Then
                Return False
            End If
        End SyncLock
        Try
            found.Cts.Cancel()
        Catch ex As ObjectDisposedException
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Lets RemoveCore wait for the task of a job it has just cancelled.
    ''' </summary>
    Public Shared Function RunningJob(companyKey As String) As Task(Of SilaReferenceManagerResult)
        SyncLock Jobs
            Dim found As Job = Nothing
            If Jobs.TryGetValue(If(companyKey, String.Empty), found) Then
                Return found.Work
            End If
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>
    ''' A key that fails the check gives a default state; any exception gives Attention with the
    ''' generic message.
    ''' </summary>
    Public Shared Function State(companyKey As String) As SilaReferenceState
        Try
            If Not SilaReferenceTicket.IsCompanyKey(companyKey) Then
                Return New SilaReferenceState()
            End If
            Return StateCore(FolderOf(companyKey), companyKey)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return New SilaReferenceState() With {.Kind = SilaReferenceStateKind.Attention,
                                                  .Note = "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي."}
        End Try
    End Function

    ''' <summary>
    ''' Combines three sources: the job table, the pointer and the state file. Example: with a
    ''' pointer present and a refresh running, Kind is Ready, Busy is True and the phase comes from
    ''' the job's progress; with no pointer, no job and only a state file left, Kind is Attention.
    ''' With none of them, Kind stays at its default.
    ''' </summary>
    Friend Shared Function StateCore(folder As String, companyKey As String) As SilaReferenceState
        Dim result As New SilaReferenceState()
        Dim running As Job = Nothing
        SyncLock Jobs
            Jobs.TryGetValue(companyKey, running)
        End SyncLock
        Dim location = SilaReferenceLocation.Read(folder)
        Dim st = ReadState(folder)
        If st IsNot Nothing Then
            result.AsOfUtc = st.AsOfUtc
            result.LastRefreshUtc = st.LastRefreshUtc
            result.SizeMegabytes = st.SizeMb
            result.Tables = st.Tables
            result.Attachments = st.Attachments
            result.Note = st.Note
            ' The phase from the file is overwritten below by a running job's reported phase.
            result.Phase = st.Phase
        End If
        If running IsNot Nothing Then
            result.Busy = True
            result.JobKind = running.Kind
            result.Progress = running.Progress
            If running.Progress IsNot Nothing Then
                result.Phase = running.Progress.Phase
            End If
        End If
        If location IsNot Nothing Then
            result.Kind = SilaReferenceStateKind.Ready
        ElseIf running IsNot Nothing Then
            result.Kind = SilaReferenceStateKind.Preparing
        ElseIf st IsNot Nothing Then
            result.Kind = SilaReferenceStateKind.Attention
            ' A note stored in the state file, such as Enable's failure message, is shown in
            ' preference to the generic resume text.
            If result.Note.Length = 0 Then
                result.Note = "توقف تجهيز المرجع قبل أن يكتمل. اضغط «تفعيل المرجع» ليكمل من حيث توقف."
            End If
        End If
        Return result
    End Function

    ''' <summary>What ReadSource learns from the company database: its
    ''' collation, the server's machine name and the size estimate.</summary>
    Private NotInheritable Class SourceInfo
        Public Collation As String = String.Empty
        Public MachineName As String = String.Empty
        Public EstimateMb As Long
    End Class

    ''' <summary>
    ''' Reads the collation, the server machine name and an estimate of the size to copy;
    ''' cancellation surfaces as OperationCanceledException.
    ''' </summary>
    Private Shared Function ReadSource(companyConnectionString As String, policy As VelratoReferencePolicy,
                                       token As CancellationToken) As SourceInfo
        token.ThrowIfCancellationRequested()
        Dim b As New SqlClient.SqlConnectionStringBuilder(companyConnectionString)
        ' Pooling is off so the connection really closes when disposed rather than staying in a
        ' pool.
        b.Pooling = False
        ' The connect timeout is forced into 1 to 15 seconds: a 0 or a 30 becomes 15.
        If b.ConnectTimeout < 1 OrElse b.ConnectTimeout > 15 Then
            b.ConnectTimeout = 15
        End If
        Dim info = New SourceInfo()
        Dim pages As Long
        Using c = New SqlClient.SqlConnection(b.ConnectionString)
            c.Open()
            ' Two result sets: first the collation and machine name, then total pages per user
            ' table. LOB allocation units (type 2) are joined on partition_id and the others on
            ' hobt_id, which is how SQL Server links each unit to its partition.
            Using cmd = New SqlClient.SqlCommand(
                "SELECT CAST(DATABASEPROPERTYEX(DB_NAME(), 'Collation') AS nvarchar(128)), " &
                "CAST(SERVERPROPERTY('MachineName') AS nvarchar(128)); " &
                "SELECT s.name, t.name, SUM(CAST(au.total_pages AS bigint)) " &
                "FROM sys.tables t JOIN sys.schemas s ON s.schema_id = t.schema_id " &
                "JOIN sys.partitions p ON p.object_id = t.object_id " &
                "JOIN sys.allocation_units au ON au.container_id = " &
                "CASE WHEN au.type = 2 THEN p.partition_id ELSE p.hobt_id END " &
                "WHERE t.is_ms_shipped = 0 GROUP BY s.name, t.name;", c)
                cmd.CommandTimeout = 60
                ' The registration cancels the running command when the token fires, so a long
                ' query stops instead of running out its 60-second timeout.
                Using token.Register(Sub() cmd.Cancel())
                    Using reader = cmd.ExecuteReader()
                        If reader.Read() Then
                            info.Collation = If(reader.IsDBNull(0), String.Empty, reader.GetString(0))
                            info.MachineName = If(reader.IsDBNull(1), String.Empty, reader.GetString(1))
                        End If
                        If reader.NextResult() Then
                            While reader.Read()
                                Dim schema = reader.GetString(0)
                                Dim name = reader.GetString(1)
                                ' Tables in the sila_ref and sila_ref_stg schemas are left out of
                                ' the estimate.
                                If schema = "sila_ref" OrElse schema = "sila_ref_stg" Then
                                    Continue While
                                End If
                                ' what will not be copied must not be
                                ' estimated to be copied.
                                If policy IsNot Nothing AndAlso policy.NeverCopyReason(schema, name) IsNot Nothing Then
                                    Continue While
                                End If
                                If Not reader.IsDBNull(2) Then
                                    pages += reader.GetInt64(2)
                                End If
                            End While
                        End If
                    End Using
                End Using
            End Using
        End Using
        ' A cancellation that arrived after the reader finished still stops the planning here.
        token.ThrowIfCancellationRequested()
        ' 8 KB pages to megabytes; at least 1 - an estimate must not be zero.
        info.EstimateMb = Math.Max(1L, CLng(Math.Ceiling(pages * 8.0 / 1024.0)))
        Return info
    End Function

    ''' <summary>
    ''' Needed space is the estimate times 1.5, rounded up, plus 256 MB, plus four times the install
    ''' size when there is one. Example: an estimate of 101 MB with no install needs 152 + 256 = 408
    ''' MB; adding a 300 MB install adds 1,200 MB.
    ''' </summary>
    Friend Shared Function NeededMegabytes(estimateMb As Long, installMb As Long) As Long
        Return CLng(Math.Ceiling(estimateMb * 1.5)) + 256 + If(installMb > 0, installMb * 4, 0)
    End Function

    ''' <summary>
    ''' Returns Nothing when the device may hold a reference; otherwise the refusal. A missing
    ''' device.dat refuses before the store is even opened.
    ''' </summary>
    Private Shared Function CheckDevice(folder As String, companyKey As String) As SilaReferenceManagerResult
        If Not IO.File.Exists(IO.Path.Combine(folder, "device.dat")) Then
            Return R(SilaReferenceManagerCode.NotProvisioned,
                     "جهّز هذا الجهاز للعمل دون اتصال أولًا، ثم فعّل المرجع.")
        End If
        Dim busyText As String = String.Empty
        ' The store is opened in any state; when it is held elsewhere, the returned busy text
        ' becomes the refusal's detail.
        Dim owner = VelratoOfflineShell.OpenStoreAnyState(Env.OfflineRoot(), companyKey, Env.MachineHash(), busyText)
        If owner Is Nothing Then
            Return R(SilaReferenceManagerCode.StoreBusy,
                     "بيانات العمل دون اتصال مفتوحة في شاشة أخرى. أغلقها ثم أعد المحاولة.", busyText)
        End If
        ' The store is disposed before this method returns in every case.
        Using owner
            If Not owner.IsProvisioned Then
                Return R(SilaReferenceManagerCode.NotProvisioned,
                          "جهّز هذا الجهاز للعمل دون اتصال أولًا، ثم فعّل المرجع.")
            End If
            ' A stopped computer gets no reference of its own either.
            If VelratoOfflineDeviceState.IsStopped(owner) Then
                Return R(SilaReferenceManagerCode.DeviceStopped,
                          "هذا الجهاز موقوف من المدير، فلا يُفعَّل عليه المرجع. استأنفه أولًا.")
            End If
        End Using
        Return Nothing
    End Function

    ''' <summary>The decisions Enable and Prepare share: where the copy
    ''' goes, how big it is and whether it fits.</summary>
    Private NotInheritable Class PlanInfo
        ''' <summary>
        ''' Refusal doubles as an early final result: when it is set, callers return it instead of
        ''' continuing, even when its code is Ok.
        ''' </summary>
        Public Refusal As SilaReferenceManagerResult
        Public Source As SourceInfo
        Public State As StateFile
        Public Kind As String = String.Empty
        Public InstanceName As String = String.Empty
        Public Offered As Boolean
        Public InstallMb As Long
        Public EstimateMb As Long
        Public NeededMb As Long
        Public FreeMb As Long
        Public AlreadyReady As Boolean
        Public Resolution As VelratoLocalEngineResolution
    End Class

    ''' <summary>
    ''' The checks run in a fixed order, each one able to stop the plan: device readiness, existing
    ''' pointer, source database, company server, manager right, engine choice, free space and, for
    ''' Enable only, consent. Cancellation propagates as OperationCanceledException.
    ''' </summary>
    Private Shared Function MakePlan(companyConnectionString As String, companyKey As String, actor As Long,
                                     opt As SilaReferenceEnableOptions, forEnable As Boolean,
                                     token As CancellationToken) As PlanInfo
        Dim p = New PlanInfo()
        Dim folder = FolderOf(companyKey)
        p.Refusal = CheckDevice(folder, companyKey)
        If p.Refusal IsNot Nothing Then
            Return p
        End If
        ' Already ready: nothing left but a refresh. A damaged pointer
        ' goes on to a fresh copy, which repairs it.
        If SilaReferenceLocation.Read(folder) IsNot Nothing Then
            p.AlreadyReady = True
            p.Refusal = R(SilaReferenceManagerCode.Ok, "المرجع مفعّل على هذا الجهاز من قبل.")
            Return p
        End If
        Try
            p.Source = ReadSource(companyConnectionString, Env.Policy(), token)
        Catch ex As OperationCanceledException
            ' Cancellation is rethrown, not mapped to SourceUnreachable, so callers report it as
            ' Cancelled.
            Throw
        Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is IO.IOException OrElse TypeOf ex Is ArgumentException
            p.Refusal = R(SilaReferenceManagerCode.SourceUnreachable,
                          "تعذر الاتصال بقاعدة الشركة الآن. أعد المحاولة عند عودة الاتصال.", ex.GetType().Name)
            Return p
        End Try
        ' The company server itself needs no reference.
        If Env.IsCompanyServerHere(DataSourceOf(companyConnectionString), p.Source.MachineName) Then
            p.Refusal = R(SilaReferenceManagerCode.CompanyServerHere,
                          "هذا الجهاز هو خادم الشركة نفسه وبياناتها كاملة عليه، فلا حاجة إلى مرجع هنا.")
            Return p
        End If
        ' Only a manager turns the reference on.
        If Not Env.CanManage(companyConnectionString, actor) Then
            p.Refusal = R(SilaReferenceManagerCode.NoRight, "تفعيل المرجع وإدارته للمدير فقط.")
            Return p
        End If
        ' A state file left by an interrupted enable is reused, so the resumed run keeps its
        ' recorded engine and database.
        p.State = If(ReadState(folder), New StateFile())
        p.EstimateMb = p.Source.EstimateMb
        ' A resumed copy stays on the instance already named in the state, without resolving
        ' engines again or looking at opt.UseInstance.
        If p.State.Engine.StartsWith("instance:", StringComparison.Ordinal) Then
            p.Kind = "instance"
            p.InstanceName = p.State.Engine.Substring("instance:".Length)
        Else
            p.Resolution = Env.Resolve(DataSourceOf(companyConnectionString), token)
            token.ThrowIfCancellationRequested()
            If p.Resolution.Kind = SilaLocalEngineKind.LocalDb Then
                p.Kind = "localdb"
            Else
                ' Only instances that can create a database and are not the company server
                ' qualify.
                Dim all = p.Resolution.Candidates.Where(Function(c) c.CanCreateDatabase AndAlso Not c.IsCompanyServer).ToList()
                Dim wanted = If(opt.UseInstance, String.Empty).Trim()
                ' An explicit choice must match a qualifying instance by name, ignoring case;
                ' otherwise the plan is refused.
                If wanted.Length > 0 Then
                    Dim picked = all.FirstOrDefault(Function(c) String.Equals(c.InstanceName, wanted, StringComparison.OrdinalIgnoreCase))
                    If picked Is Nothing Then
                        p.Refusal = R(SilaReferenceManagerCode.CannotHoldReference,
                                      "لا يمكن استعمال قاعدة البيانات الموجودة على هذا الجهاز للمرجع. اختر جهازًا آخر.",
                                      "instance " & wanted)
                        Return p
                    End If
                    p.Kind = "instance"
                    p.InstanceName = picked.InstanceName
                Else
                    ' With no explicit choice, a published install package wins over an existing
                    ' instance, and the first qualifying instance is only offered (Offered = True)
                    ' when there is no package.
                    Dim installed = Env.InstallPlan()
                    If installed IsNot Nothing AndAlso installed.Published Then
                        p.Kind = "install"
                        ' Bytes are converted to decimal megabytes, rounded down, at least 1:
                        ' 250,000,000 bytes give 250 and 400,000 bytes give 1.
                        p.InstallMb = Math.Max(1L, CLng(Math.Floor(installed.SizeBytes / 1000000.0)))
                    ElseIf all.Count > 0 Then
                        p.Kind = "instance"
                        p.Offered = True
                        p.InstanceName = all(0).InstanceName
                    Else
                        p.Refusal = R(SilaReferenceManagerCode.CannotHoldReference,
                                      "لا يمكن حفظ المرجع على هذا الجهاز: نسخة ويندوز فيه لا تدعم مكوّن قاعدة البيانات المحلية. اختر جهازًا أحدث.",
                                      "no installable package, no local instance")
                        Return p
                    End If
                End If
            End If
        End If
        Dim volumeRoot As String
        If p.Kind = "instance" Then
            Try
                ' Space is measured on the volume holding the instance's data folder; failing to
                ' reach that instance refuses the plan.
                volumeRoot = Env.InstanceDataFolder(p.InstanceName)
            Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse TypeOf ex Is InvalidOperationException
                p.Refusal = R(SilaReferenceManagerCode.CannotHoldReference,
                              "لا يمكن استعمال قاعدة البيانات الموجودة على هذا الجهاز للمرجع. اختر جهازًا آخر.", "instance unreachable")
                Return p
            End Try
        Else
            volumeRoot = Env.DatabaseFolder()
        End If
        ' An empty root gives -1, and a negative free value skips the space check.
        p.FreeMb = If(String.IsNullOrEmpty(volumeRoot), -1L, Env.FreeMegabytes(volumeRoot))
        p.NeededMb = NeededMegabytes(p.EstimateMb, p.InstallMb)
        ' Example: 300 MB free against 408 MB needed refuses, and both numbers appear in the
        ' message and the detail.
        If p.FreeMb >= 0 AndAlso p.FreeMb < p.NeededMb Then
            p.Refusal = R(SilaReferenceManagerCode.NotEnoughSpace,
                          String.Format(Globalization.CultureInfo.InvariantCulture,
                                        "المساحة الفارغة على هذا الجهاز {0} ميغابايت، والمرجع يحتاج نحو {1} ميغابايت. وفّر مساحة ثم أعد المحاولة.",
                                        p.FreeMb, p.NeededMb),
                          "free " & p.FreeMb & " needed " & p.NeededMb)
            Return p
        End If
        ' Consent refusals apply only to Enable; Prepare reports the same situations on its own. A
        ' ChooseInstance result carries UseInstance (set by Fill), so a retry that passes that
        ' name takes the explicit branch, where Offered stays False.
        If forEnable Then
            If p.Kind = "install" AndAlso Not opt.AcceptInstall Then
                p.Refusal = R(SilaReferenceManagerCode.NeedsConsent,
                              "يلزم تثبيت مكوّن قاعدة البيانات المحلية أولًا. اضغط «تفعيل المرجع» ووافق على التثبيت.")
            End If
            If p.Kind = "instance" AndAlso p.Offered Then
                p.Refusal = R(SilaReferenceManagerCode.ChooseInstance,
                              "سيُحفظ المرجع في قاعدة البيانات المثبتة من قبل على هذا الجهاز، بدل تثبيت مكوّن جديد.")
            End If
        End If
        Return p
    End Function

    ''' <summary>
    ''' Applied even to refusals, so a NotEnoughSpace or consent result still carries the size
    ''' figures.
    ''' </summary>
    Private Shared Sub Fill(target As SilaReferenceManagerResult, plan As PlanInfo)
        target.EstimatedMegabytes = plan.EstimateMb
        target.NeededMegabytes = plan.NeededMb
        target.FreeMegabytes = plan.FreeMb
        target.NeedsInstall = (plan.Kind = "install")
        target.InstallMegabytes = plan.InstallMb
        If plan.Kind = "instance" Then
            target.UseInstance = plan.InstanceName
        End If
    End Sub

    ''' <summary>Asks whether turning on is possible, without doing
    ''' anything.</summary>
    Public Shared Function Prepare(companyConnectionString As String, companyKey As String, actor As Long,
                                   Optional token As CancellationToken = Nothing) As SilaReferenceManagerResult
        ' Runs MakePlan with empty options and forEnable False, without taking the WorkLock and
        ' without writing anything.
        Try
            If Not SilaReferenceTicket.IsCompanyKey(companyKey) OrElse
               String.IsNullOrWhiteSpace(companyConnectionString) Then
                Return R(SilaReferenceManagerCode.Failed,
                         "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي.", "arguments")
            End If
            Dim p = MakePlan(companyConnectionString, companyKey, actor, New SilaReferenceEnableOptions(), False, token)
            Dim result As SilaReferenceManagerResult
            If p.Refusal IsNot Nothing Then
                result = p.Refusal
            ElseIf p.Kind = "install" Then
                ' The message is empty for NeedsConsent and ChooseInstance; the caller is expected
                ' to rely on the code and the filled numbers.
                result = R(SilaReferenceManagerCode.NeedsConsent, Nothing)
            ElseIf p.Kind = "instance" AndAlso p.Offered Then
                result = R(SilaReferenceManagerCode.ChooseInstance, Nothing)
            Else
                result = R(SilaReferenceManagerCode.Ok, Nothing)
            End If
            Fill(result, p)
            Return result
        Catch ex As OperationCanceledException
            Return R(SilaReferenceManagerCode.Cancelled,
                     "أُلغي تجهيز المرجع. اضغط «تفعيل المرجع» ليكمل من حيث توقف.")
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return R(SilaReferenceManagerCode.Failed,
                     "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي.", ex.GetType().Name)
        End Try
    End Function

    ''' <summary>
    ''' Every outcome, including cancellation and unexpected exceptions, is returned as a result
    ''' with Seconds filled in; nothing is thrown to the caller.
    ''' </summary>
    Public Shared Function Enable(companyConnectionString As String, companyKey As String, actor As Long,
                                  options As SilaReferenceEnableOptions, progress As Action(Of SilaReferenceManagerProgress),
                                  Optional token As CancellationToken = Nothing) As SilaReferenceManagerResult
        Dim sw = Stopwatch.StartNew()
        Dim result As SilaReferenceManagerResult = Nothing
        Dim folder = String.Empty
        Try
            If Not SilaReferenceTicket.IsCompanyKey(companyKey) OrElse String.IsNullOrWhiteSpace(companyConnectionString) Then
                Return R(SilaReferenceManagerCode.Failed,
                         "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي.", "arguments")
            End If
            folder = FolderOf(companyKey)
            ' A zero wait makes a concurrent enable, refresh or removal give Busy at once instead
            ' of queueing.
            Using l = WorkLock.TryEnter(0)
                If l Is Nothing Then
                    Return R(SilaReferenceManagerCode.Busy, "يعمل البرنامج على المرجع الآن. انتظر حتى ينتهي.")
                End If
                result = EnableCore(folder, companyConnectionString, companyKey, actor, If(options, New SilaReferenceEnableOptions()), progress, token)
            End Using
        Catch ex As OperationCanceledException
            result = R(SilaReferenceManagerCode.Cancelled,
                       "أُلغي تجهيز المرجع. اضغط «تفعيل المرجع» ليكمل من حيث توقف.")
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result = R(SilaReferenceManagerCode.Failed,
                       "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي.", ex.GetType().Name & ": " & VelratoReferenceSql.FirstLine(ex.Message))
        End Try
        ' Seconds covers planning as well as the copy.
        result.Seconds = sw.Elapsed.TotalSeconds
        ' A failure before the pointer exists is kept as the state's
        ' note, so an unfinished copy explains itself later.
        If Not result.Ok AndAlso folder.Length > 0 AndAlso result.Message.Length > 0 AndAlso
           result.Code <> SilaReferenceManagerCode.Busy AndAlso
           result.Code <> SilaReferenceManagerCode.NeedsConsent AndAlso
           result.Code <> SilaReferenceManagerCode.ChooseInstance AndAlso
           SilaReferenceLocation.Read(folder) Is Nothing Then
            ' Only an existing state file is updated, so a failure before the first state write
            ' (such as an unprovisioned device) leaves no state behind. Busy, NeedsConsent and
            ' ChooseInstance are skipped because they do not describe a broken copy.
            Dim st = ReadState(folder)
            If st IsNot Nothing Then
                st.Note = result.Message
                TryWriteState(folder, st)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Phases run in order: engine, database, copy, verify, ready. Each phase's name is written to
    ''' the state before its work, so an interruption leaves a state that names the phase to resume
    ''' from, and the pointer is written only at the end.
    ''' </summary>
    Private Shared Function EnableCore(folder As String, cs As String, companyKey As String, actor As Long,
                                       opt As SilaReferenceEnableOptions, progress As Action(Of SilaReferenceManagerProgress),
                                       token As CancellationToken) As SilaReferenceManagerResult
        Report(progress, "check")

        Dim p = MakePlan(cs, companyKey, actor, opt, True, token)
        If p.Refusal IsNot Nothing Then
            ' The plan's numbers are attached to the refusal before it is returned.
            Fill(p.Refusal, p)
            Return p.Refusal
        End If
        Dim st = p.State
        token.ThrowIfCancellationRequested()

        ' ---- engine ----
        Dim targetCs As String, instanceServer As String, engineText As String
        If p.Kind = "instance" Then
            ' "MSSQLSERVER" maps to "." and any other name to ".\name"; the connection goes to
            ' master with Windows authentication.
            instanceServer = InstanceServer(p.InstanceName)
            targetCs = MasterCs(instanceServer)
            engineText = "instance:" & p.InstanceName
        Else
            Dim install As VelratoLocalEngineInstallResult = Nothing
            If p.Kind = "install" Then
                Report(progress, "install")
                ' Each line of installer output is relayed as "install" progress.
                install = Env.Install(Sub(line) Report(progress, "install", , line), token)
                If install.Code = SilaLocalEngineInstallCode.ConsentDeclined Then
                    Return R(SilaReferenceManagerCode.ConsentDeclined,
                             "لم تُمنح موافقة ويندوز، فلم يُثبَّت شيء. اضغط «تفعيل المرجع» حين تكون جاهزًا.",
                             install.Detail)
                End If
                ' A cancellation seen either by the installer or on the token ends the enable
                ' here.
                If install.Code = SilaLocalEngineInstallCode.Cancelled OrElse token.IsCancellationRequested Then
                    Return R(SilaReferenceManagerCode.Cancelled,
                             "أُلغي تجهيز المرجع. اضغط «تفعيل المرجع» ليكمل من حيث توقف.")
                End If
                ' Only reachable when the plan chose "install", so p.Resolution was set during
                ' planning.
                If install.Code = SilaLocalEngineInstallCode.OsNotSupported Then
                    ' Not every Windows version can carry the package:
                    ' if a usable instance exists here, the reference
                    ' makes do with it; if not, nothing is installed.
                    Dim candidate As VelratoLocalSqlCandidate = If(p.Resolution IsNot Nothing,
                        p.Resolution.Candidates.FirstOrDefault(Function(c) c.CanCreateDatabase AndAlso Not c.IsCompanyServer),
                        Nothing)
                    If candidate IsNot Nothing Then
                        ' The qualifying instance is returned as a choice rather than used, so a
                        ' retry with that instance name continues on it.
                        Dim chosen = R(SilaReferenceManagerCode.ChooseInstance,
                                       "سيُحفظ المرجع في قاعدة البيانات المثبتة من قبل على هذا الجهاز، بدل تثبيت مكوّن جديد.")
                        chosen.UseInstance = candidate.InstanceName
                        Return chosen
                    End If
                    Return R(SilaReferenceManagerCode.CannotHoldReference,
                             "لا يمكن حفظ المرجع على هذا الجهاز: نسخة ويندوز فيه لا تدعم مكوّن قاعدة البيانات المحلية. اختر جهازًا أحدث.",
                             install.Detail)
                End If
                If Not install.Ok Then
                    Return R(SilaReferenceManagerCode.InstallFailed,
                             install.Message, install.Code.ToString() & " " & install.Detail)
                End If
            End If
            ' An install that already started an instance is reused; otherwise EnsureInstance
            ' starts or creates one.
            Dim ensured As VelratoLocalEngineInstanceResult = If(install IsNot Nothing AndAlso install.Instance IsNot Nothing AndAlso install.Instance.Ok,
                                                              install.Instance, Nothing)
            If ensured Is Nothing Then
                Report(progress, "engine")
                ensured = Env.EnsureInstance(token)
            End If
            If ensured.Code = SilaLocalEngineCode.Cancelled Then
                Return R(SilaReferenceManagerCode.Cancelled,
                         "أُلغي تجهيز المرجع. اضغط «تفعيل المرجع» ليكمل من حيث توقف.")
            End If
            If Not ensured.Ok Then
                Return R(SilaReferenceManagerCode.EngineFailed,
                         ensured.Message, ensured.Code.ToString() & " " & ensured.Detail)
            End If
            targetCs = ensured.ConnectionString
            ' Both the pointer and RemoveCore recognize LocalDB by this "(localdb)\" prefix.
            instanceServer = "(localdb)\" & Env.InstanceName
            engineText = "localdb"
        End If
        token.ThrowIfCancellationRequested()

        ' ---- database ----
        Report(progress, "database")
        Dim dbName = DatabaseName(companyKey)
        Dim targetCat = WithCatalog(targetCs, dbName)
        ' The state records the target before the database exists, so an interrupted run resumes
        ' on the same engine and database name.
        st.Server = instanceServer
        st.Database = dbName
        st.Engine = engineText
        st.Attachments = opt.Attachments
        st.Phase = "database"
        st.Note = String.Empty
        WriteState(folder, st)
        ' Scalar turns NULL into Nothing, so a non-Nothing DB_ID means the database already
        ' exists, for example after an interrupted earlier run.
        If Scalar(targetCs, "SELECT DB_ID(@n)", 30,
                  New SqlClient.SqlParameter("@n", SqlDbType.NVarChar, 128) With {.Value = dbName}) IsNot Nothing Then
            ' Resumed: the database exists, and whatever is not ours is
            ' left where it was.
            If Ownership(targetCat, dbName) <> "foreign" Then
                ' Ours or empty: the initialization below completes it.
            Else
                ' Only "foreign" refuses; "ours" and "empty" both go on to Initialize below.
                Return R(SilaReferenceManagerCode.NameTaken,
                         "على هذا الجهاز قاعدة بيانات أخرى بالاسم نفسه، فلم يُمس شيء. تواصل مع دعم سيلا.",
                         "database exists without the marker")
            End If
        Else
            ' A LocalDB database is created in the reference's own data
            ' folder; when that folder's path cannot be used, the
            ' engine's usual location is taken instead and recorded in
            ' the state.
            Dim dataFolder As String = Nothing
            ' Only LocalDB gets an explicit data folder; an instance uses its own default
            ' location.
            If engineText = "localdb" Then
                dataFolder = Env.DatabaseFolder()
                If VelratoReferenceCatalog.NormalizeDataFolder(dataFolder) Is Nothing Then
                    dataFolder = Nothing
                    st.FolderFallback = True
                End If
            End If
            Dim created = VelratoReferenceCatalog.CreateDatabase(targetCs, dbName, p.Source.Collation, dataFolder)
            ' A creation that fails with the explicit folder is retried once in the engine's
            ' default location. Example: if the first attempt fails and the retry succeeds,
            ' FolderFallback becomes True and the final note explains where the files went.
            If Not created.Success AndAlso dataFolder IsNot Nothing Then
                created = VelratoReferenceCatalog.CreateDatabase(targetCs, dbName, p.Source.Collation, Nothing)
                If created.Success Then
                    st.FolderFallback = True
                End If
            End If
            If Not created.Success Then
                Return R(SilaReferenceManagerCode.EngineFailed,
                         "تعذر إنشاء قاعدة المرجع على هذا الجهاز. أعد المحاولة، وإن تكرر ذلك تواصل مع دعم سيلا.",
                         created.Status.ToString() & " " & created.Message)
            End If
            ' Saved again so that FolderFallback, set above, is not lost if a later step fails.
            WriteState(folder, st)
        End If
        ' Runs for both new and resumed databases, so a half-initialized database is completed.
        Dim initialized = VelratoReferenceCatalog.Initialize(targetCat, dbName)
        If Not initialized.Success Then
            Return R(SilaReferenceManagerCode.EngineFailed,
                     "تعذر إنشاء قاعدة المرجع على هذا الجهاز. أعد المحاولة، وإن تكرر ذلك تواصل مع دعم سيلا.",
                     initialized.Status.ToString() & " " & initialized.Message)
        End If
        token.ThrowIfCancellationRequested()

        ' ---- copy ----
        st.Phase = "copy"
        ' The copy phase is recorded before copying starts.
        WriteState(folder, st)
        Report(progress, "copy")
        ' The copy engine's own progress is relayed under the "copy" phase.
        Dim refreshOptions = CopyOptions(st.Attachments, token, Sub(up) Report(progress, "copy", up))
        Dim copy = SilaReferenceCopyEngine.Refresh(cs, targetCat, refreshOptions)
        If Not copy.Success Then
            Dim m = CopyFailure(copy)
            ' The copy engine's result is attached so that callers can see its details.
            m.Refresh = copy
            Return m
        End If

        ' A copy reported as successful must still read back as existing and usable before
        ' verification.
        Dim info = VelratoReferenceCatalog.Read(targetCat)
        If Not info.Exists OrElse Not info.IsUsable Then
            Return R(SilaReferenceManagerCode.CopyFailed,
                     "تعذر نسخ بعض البيانات، فلم يُفعَّل المرجع. أعد المحاولة، وإن تكرر ذلك تواصل مع دعم سيلا.",
                     "copy not usable after a successful refresh")
        End If

        ' ---- verify ----
        st.Phase = "verify"
        WriteState(folder, st)
        Report(progress, "verify")
        ' The copy is checked against the same policy the copy used.
        Dim verify = SilaReferenceGuard.Verify(targetCat, Env.Policy(), token)
        If verify.Status = VelratoReferenceStatus.Cancelled OrElse token.IsCancellationRequested Then
            Return R(SilaReferenceManagerCode.Cancelled,
                     "أُلغي تجهيز المرجع. اضغط «تفعيل المرجع» ليكمل من حيث توقف.")
        End If
        If Not verify.Passed Then
            ' Writable: the reference is not turned on.
            Return R(SilaReferenceManagerCode.VerifyFailed,
                     "لم ينجح فحص حماية المرجع من التعديل، فلم يُفعَّل. تواصل مع دعم سيلا.",
                     verify.Status.ToString() & " " & verify.Message)
        End If

        ' ---- ready ----
        st.SizeMb = SizeOf(targetCat)
        st.Tables = info.TablesCopied
        ' The catalog's as-of date is preferred, and the copy result's date is used when the
        ' catalog has none.
        st.AsOfUtc = If(info.AsOfUtc, copy.AsOfUtc)
        st.LastRefreshUtc = DateTime.UtcNow
        st.LastAttemptUtc = st.LastRefreshUtc
        st.Note = If(st.FolderFallback, "حُفظت ملفات المرجع في المكان المعتاد لمكوّن قاعدة البيانات المحلية، لأن اسم مستخدم ويندوز فيه رموز لا يقبلها.", String.Empty)

        ' The pointer is written first, then the ready state, then the server note; once the
        ' pointer exists, StateCore reports Ready even if the later writes fail.
        SilaReferenceLocation.Write(folder, instanceServer, dbName)
        st.Phase = "ready"
        WriteState(folder, st)
        NoteForServer(folder, "enable", st.AsOfUtc)

        Dim ok = R(SilaReferenceManagerCode.Ok,
                   $"المرجع جاهز على هذا الجهاز. البيانات حتى {If(st.AsOfUtc.HasValue, SilaReferenceManagerText.LocalTime(st.AsOfUtc.Value), "—")}.")
        Fill(ok, p)
        ok.AsOfUtc = st.AsOfUtc
        ok.FolderFallback = st.FolderFallback
        ok.Refresh = copy
        Return ok
    End Function

    ''' <summary>
    ''' Returns "empty", "foreign" or "ours"; the connection string must already point at the
    ''' database being checked.
    ''' </summary>
    Private Shared Function Ownership(targetCs As String, name As String) As String
        ' Without a sila_ref.Meta table, any user object at all makes the database foreign; none
        ' makes it empty.
        If Scalar(targetCs, "SELECT OBJECT_ID(N'sila_ref.Meta')", 30) Is Nothing Then
            Return If(Convert.ToInt32(Scalar(targetCs, "SELECT COUNT(*) FROM sys.objects WHERE is_ms_shipped = 0", 30),
                                      Globalization.CultureInfo.InvariantCulture) = 0, "empty", "foreign")
        End If
        Dim magic = Convert.ToString(Scalar(targetCs, "SELECT V FROM sila_ref.Meta WHERE K = N'Marker'", 30), Globalization.CultureInfo.InvariantCulture)
        Dim dbname = Convert.ToString(Scalar(targetCs, "SELECT V FROM sila_ref.Meta WHERE K = N'DbName'", 30), Globalization.CultureInfo.InvariantCulture)
        ' Both the marker value and a case-insensitive match of the recorded database name are
        ' required for "ours".
        Return If(String.Equals(magic, "SILA-REFERENCE-COPY-V1", StringComparison.Ordinal) AndAlso
                  String.Equals(dbname, name, StringComparison.OrdinalIgnoreCase), "ours", "foreign")
    End Function

    Private Shared Function SizeOf(targetCs As String) As Long
        Try
            ' sys.database_files reports sizes in 8 KB pages; example: 12,800 pages × 8 / 1024 =
            ' 100 MB, with integer division rounding down.
            Return Convert.ToInt64(Scalar(targetCs,
                "SELECT CAST(SUM(CAST(size AS bigint)) * 8 / 1024 AS bigint) FROM sys.database_files", 30),
                Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is InvalidCastException
            ' The copy exists and is correct; the size stays unknown.
            Return -1
        End Try
    End Function

    Private Shared Function CopyOptions(attachments As Boolean, token As CancellationToken,
                                        progress As Action(Of SilaReferenceProgress)) As SilaReferenceOptions
        ' Env.ConfigureCopy runs last, so it can adjust any of these settings.
        Dim o = New SilaReferenceOptions() With {.Token = token, .Policy = Env.Policy(),
                                                 .AttachmentsEnabled = attachments, .Progress = progress}
        Env.ConfigureCopy(o)
        Return o
    End Function

    ''' <summary>
    ''' Maps a failed copy during enable to a result whose detail is the status name, plus the
    ''' engine's message when there is one.
    ''' </summary>
    Private Shared Function CopyFailure(copy As VelratoReferenceRefreshResult) As SilaReferenceManagerResult
        Dim text = copy.Status.ToString() & If(copy.Message.Length > 0, " " & copy.Message, String.Empty)
        Select Case copy.Status
            Case VelratoReferenceStatus.Cancelled
                Return R(SilaReferenceManagerCode.Cancelled,
                         "أُلغي تجهيز المرجع. اضغط «تفعيل المرجع» ليكمل من حيث توقف.", text)
            Case VelratoReferenceStatus.ConnectionLost, VelratoReferenceStatus.SourceUnreachable
                Return R(SilaReferenceManagerCode.ConnectionLost,
                         "انقطع الاتصال بالشركة أثناء النسخ. اضغط «تفعيل المرجع» عند عودة الاتصال ليكمل من حيث توقف.", text)
            Case VelratoReferenceStatus.AlreadyRunning
                Return R(SilaReferenceManagerCode.Busy,
                         "يعمل البرنامج على المرجع الآن. انتظر حتى ينتهي.", text)
            Case VelratoReferenceStatus.TargetUnreachable
                Return R(SilaReferenceManagerCode.EngineFailed,
                         "تعذر تشغيل مكوّن قاعدة البيانات المحلية الآن. النسخة السابقة باقية، ويُعاد التحديث مع المزامنة التالية.", text)
            Case Else
                Return R(SilaReferenceManagerCode.CopyFailed,
                         "تعذر نسخ بعض البيانات، فلم يُفعَّل المرجع. أعد المحاولة، وإن تكرر ذلك تواصل مع دعم سيلا.", text)
        End Select
    End Function

    ''' <summary>A cycle's step: if a reference exists and a refresh is
    ''' due, it is refreshed.</summary>
    Public Shared Function RefreshIfDue(companyKey As String, companyConnectionString As String,
                                        Optional token As CancellationToken = Nothing) As SilaReferenceManagerResult
        ' Passes force = False and no progress callback, and runs outside the job table, so only
        ' the WorkLock keeps it apart from a manual refresh.
        Try
            If Not SilaReferenceTicket.IsCompanyKey(companyKey) Then
                Return R(SilaReferenceManagerCode.NotEnabled, "لا يوجد مرجع على هذا الجهاز.")
            End If
            Return RefreshCore(FolderOf(companyKey), companyConnectionString, token, False, Nothing)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return R(SilaReferenceManagerCode.Failed,
                     "تعذر تحديث المرجع هذه المرة. النسخة السابقة تبقى صالحة للقراءة.", ex.GetType().Name)
        End Try
    End Function

    Friend Shared Function RefreshCore(folder As String, cs As String, token As CancellationToken,
                                force As Boolean, progress As Action(Of SilaReferenceManagerProgress)) As SilaReferenceManagerResult
        ' The cached check runs before the lock, so most cycles with no reference cost no disk
        ' access.
        If Not HasReferenceFolder(folder) Then
            Return R(SilaReferenceManagerCode.NotEnabled, "لا يوجد مرجع على هذا الجهاز.")
        End If
        Using l = WorkLock.TryEnter(0)
            If l Is Nothing Then
                Return R(SilaReferenceManagerCode.Busy, "يعمل البرنامج على المرجع الآن. انتظر حتى ينتهي.")
            End If
            Dim location = SilaReferenceLocation.Read(folder)
            ' A folder with only a state file (an unfinished enable) gives NotEnabled: a refresh
            ' never completes an enable.
            If location Is Nothing Then
                Return R(SilaReferenceManagerCode.NotEnabled, "لا يوجد مرجع على هذا الجهاز.")
            End If
            Dim st = ReadState(folder)
            If st Is Nothing Then
                ' A missing state is rebuilt from the pointer: a server starting with "(localdb)\"
                ' gives engine "localdb", anything else "instance:" plus the server.
                st = New StateFile() With {.Phase = "ready", .Server = location.Server,
                                           .Database = location.Database,
                                           .Engine = If(location.Server.StartsWith("(localdb)\", StringComparison.OrdinalIgnoreCase),
                                                        "localdb", "instance:" & location.Server)}
            End If
            ' Not due: attempted too recently.
            Dim utcNow = DateTime.UtcNow
            ' Example with the 5-minute interval: a last attempt at 10:00 makes a 10:03 call
            ' NotDue while 10:06 runs. A last attempt later than the current time (a clock moved
            ' back) fails the last condition, so the refresh runs.
            If Not force AndAlso st.LastAttemptUtc.HasValue AndAlso
               utcNow - st.LastAttemptUtc.Value < MinimumRefreshInterval AndAlso utcNow >= st.LastAttemptUtc.Value Then
                Return R(SilaReferenceManagerCode.NotDue, String.Empty)
            End If
            ' Counted only once the refresh is actually due.
            Interlocked.Increment(RefreshesStarted)
            Report(progress, "refresh")
            Dim outcome As SilaReferenceManagerResult
            Try
                outcome = RefreshWork(location, st, cs, token, progress)
            Catch ex As OperationCanceledException
                outcome = R(SilaReferenceManagerCode.Cancelled, "توقف تحديث المرجع قبل أن يكتمل. النسخة السابقة تبقى صالحة للقراءة.")
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                outcome = R(SilaReferenceManagerCode.Failed, "تعذر تحديث المرجع هذه المرة. النسخة السابقة تبقى صالحة للقراءة.", ex.GetType().Name & ": " & VelratoReferenceSql.FirstLine(ex.Message))
            End Try
            ' The attempt time is stored on success and on failure, so a failing refresh waits a
            ' full interval before the next unforced attempt.
            st.LastAttemptUtc = DateTime.UtcNow
            If outcome.Ok Then
                st.Phase = "ready"
                st.Note = String.Empty
            Else
                ' On failure the phase is left as it was and the message becomes the state's note.
                st.Note = outcome.Message
            End If
            TryWriteState(folder, st)
            If outcome.Ok Then
                ' Only a successful refresh queues a server note.
                NoteForServer(folder, "refresh", st.AsOfUtc)
            End If
            Return outcome
        End Using
    End Function

    Private Shared Function RefreshWork(location As SilaReferenceLocation, st As StateFile, cs As String,
                                        token As CancellationToken, progress As Action(Of SilaReferenceManagerProgress)) As SilaReferenceManagerResult
        Dim targetCat As String
        ' LocalDB must be started through EnsureInstance before its database can be reached.
        If location.Server.StartsWith("(localdb)\", StringComparison.OrdinalIgnoreCase) Then
            Dim inst = Env.EnsureInstance(token)
            If inst.Code = SilaLocalEngineCode.Cancelled Then
                Return R(SilaReferenceManagerCode.Cancelled, "توقف تحديث المرجع قبل أن يكتمل. النسخة السابقة تبقى صالحة للقراءة.")
            End If
            If Not inst.Ok Then
                Return R(SilaReferenceManagerCode.EngineFailed,
                         "تعذر تشغيل مكوّن قاعدة البيانات المحلية الآن. النسخة السابقة باقية، ويُعاد التحديث مع المزامنة التالية.",
                         inst.Code.ToString() & " " & inst.Detail)
            End If
            targetCat = WithCatalog(inst.ConnectionString, location.Database)
        Else
            ' An instance is reached through the pointer's own connection.
            targetCat = location.ConnectionString()
        End If
        Dim copy = SilaReferenceCopyEngine.Refresh(cs, targetCat, CopyOptions(st.Attachments, token,
                                                                              Sub(up) Report(progress, "refresh", up)))
        If Not copy.Success Then
            Dim m As SilaReferenceManagerResult
            Select Case copy.Status
                Case VelratoReferenceStatus.Cancelled
                    m = R(SilaReferenceManagerCode.Cancelled, "توقف تحديث المرجع قبل أن يكتمل. النسخة السابقة تبقى صالحة للقراءة.")
                Case VelratoReferenceStatus.ConnectionLost, VelratoReferenceStatus.SourceUnreachable
                    m = R(SilaReferenceManagerCode.ConnectionLost, "تعذر تحديث المرجع الآن لانقطاع الاتصال بالشركة. النسخة السابقة تبقى صالحة للقراءة.")
                Case VelratoReferenceStatus.AlreadyRunning
                    m = R(SilaReferenceManagerCode.Busy, "يعمل البرنامج على المرجع الآن. انتظر حتى ينتهي.")
                Case VelratoReferenceStatus.TargetUnreachable
                    m = R(SilaReferenceManagerCode.EngineFailed,
                          "تعذر تشغيل مكوّن قاعدة البيانات المحلية الآن. النسخة السابقة باقية، ويُعاد التحديث مع المزامنة التالية.")
                Case Else
                    m = R(SilaReferenceManagerCode.CopyFailed, "تعذر تحديث المرجع هذه المرة. النسخة السابقة تبقى صالحة للقراءة.")
            End Select
            ' The detail holds the status name, plus the engine's message when present.
            m.Detail = copy.Status.ToString() & If(copy.Message.Length > 0, " " & copy.Message, String.Empty)
            m.Refresh = copy
            Return m
        End If
        Dim info = VelratoReferenceCatalog.Read(targetCat)
        ' The catalog's as-of date is preferred, as in EnableCore.
        st.AsOfUtc = If(info.AsOfUtc, copy.AsOfUtc)
        st.LastRefreshUtc = DateTime.UtcNow
        ' The table count changes only when the catalog reads back as existing.
        If info.Exists Then
            st.Tables = info.TablesCopied
        End If
        ' The size is recomputed only when tables were reloaded or the size is still unknown (-1).
        If copy.TablesReloaded > 0 OrElse st.SizeMb < 0 Then
            st.SizeMb = SizeOf(targetCat)
        End If
        Dim ok = R(SilaReferenceManagerCode.Ok,
                   $"حُدّث المرجع. البيانات حتى {If(st.AsOfUtc.HasValue, SilaReferenceManagerText.LocalTime(st.AsOfUtc.Value), "—")}.")
        ok.AsOfUtc = st.AsOfUtc
        ok.Refresh = copy
        ' The reported time is the copy's own duration.
        ok.Seconds = copy.Seconds
        Return ok
    End Function

    ''' <summary>The runner step after a cycle: a stopped computer's
    ''' reference is removed; otherwise a due refresh is done; a skip, a
    ''' lock or an error never changes the cycle's result.</summary>
    ''' <param name="deviceKey">The device's key on the server; the
    ''' server note is sent only when it is present.</param>
    Friend Shared Sub AfterCycle(storeFolder As String, status As VelratoOfflineRunnerStatus, mode As String,
                                 connection As Func(Of String), trace As Action(Of String),
                                 token As CancellationToken, Optional deviceKey As String = Nothing)
        ' The core step runs first, so on a stopped computer its removal queues a "remove" note
        ' that the send below delivers in the same cycle.
        AfterCycleCore(storeFolder, status, mode, connection, trace, token)
        ' A waiting server note is sent when the cycle succeeded or the
        ' computer is stopped.
        Try
            ' The cached note check runs before the connection delegate is called, so no
            ' connection string is built when nothing waits to be sent.
            If String.IsNullOrEmpty(deviceKey) OrElse status Is Nothing OrElse Not HasServerNote(storeFolder) Then
                Return
            End If
            ' Sent only after an "ok" cycle or on a stopped computer.
            If Not String.Equals(status.Result, "ok", StringComparison.Ordinal) AndAlso Not status.Stopped Then
                Return
            End If
            SendServerNote(storeFolder, connection.Invoke(), deviceKey)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' A failed note does not fail the runner.
        End Try
    End Sub

    ''' <summary>
    ''' Never throws: a failure becomes ReferenceResult "error", and the cycle's own result is never
    ''' changed.
    ''' </summary>
    Private Shared Sub AfterCycleCore(storeFolder As String, status As VelratoOfflineRunnerStatus, mode As String,
                                 connection As Func(Of String), trace As Action(Of String),
                                 token As CancellationToken)
        Try
            Interlocked.Increment(CycleChecks)
            ' A folder with only a state file also passes; a stopped computer then has it removed,
            ' while otherwise RefreshCore answers NotEnabled.
            If Not HasReferenceFolder(storeFolder) Then
                ' No reference on this computer: nothing to do.
                Return
            End If
            If status Is Nothing Then
                Return
            End If
            If status.Stopped Then
                ' A reference is never left on a stopped computer: it is
                ' removed on the cycle that recognizes the stop.
                status.Steps.Add("reference-remove")
                If trace IsNot Nothing Then
                    trace("reference-remove")
                End If
                ' Actor 0 and stopped = True choose the message that names the stop as the reason.
                Dim rm = RemoveCore(storeFolder, 0, token, True)
                status.ReferenceResult = If(rm.Ok, "removed", "remove_failed")
                Return
            End If
            ' A refresh follows only a cycle whose result is "ok" and whose mode is not "send".
            If Not String.Equals(status.Result, "ok", StringComparison.Ordinal) OrElse
               String.Equals(mode, "send", StringComparison.Ordinal) Then
                Return
            End If
            status.Steps.Add("reference")
            If trace IsNot Nothing Then
                trace("reference")
            End If
            Dim refreshed = RefreshCore(storeFolder, connection.Invoke(), token, False, Nothing)
            ' The result code's name is stored on the status as text.
            status.ReferenceResult = refreshed.Code.ToString()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            If status IsNot Nothing Then
                status.ReferenceResult = "error"
            End If
        End Try
    End Sub

    ' ---------- removal ----------

    Public Shared Function Remove(companyKey As String, actor As Long, Optional token As CancellationToken = Nothing) As SilaReferenceManagerResult
        ' A key that fails the check answers NotEnabled rather than throwing.
        Try
            If Not SilaReferenceTicket.IsCompanyKey(companyKey) Then
                Return R(SilaReferenceManagerCode.NotEnabled, "لا يوجد مرجع على هذا الجهاز.")
            End If
            Return RemoveCore(FolderOf(companyKey), actor, token, False)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return R(SilaReferenceManagerCode.RemoveFailed,
                     "تعذرت إزالة المرجع الآن. أغلق «الاستعلام والتقارير» إن كانت مفتوحة ثم أعد المحاولة.", ex.GetType().Name)
        End Try
    End Function

    ''' <summary>Removal by folder, when the folder is known rather than
    ''' the company key; no reference there is a success.</summary>
    Friend Shared Function RemoveForFolder(companyFolder As String) As SilaReferenceManagerResult
        ' A folder without a reference, or a NotEnabled outcome, counts as a successful removal.
        Try
            If Not HasReferenceFolder(companyFolder) Then
                Return R(SilaReferenceManagerCode.Ok, String.Empty)
            End If
            Dim removed = RemoveCore(companyFolder, 0, CancellationToken.None, False)
            If removed.Code = SilaReferenceManagerCode.NotEnabled Then
                Return R(SilaReferenceManagerCode.Ok, String.Empty)
            End If
            Return removed
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return R(SilaReferenceManagerCode.RemoveFailed,
                     "تعذرت إزالة المرجع الآن. أغلق «الاستعلام والتقارير» إن كانت مفتوحة ثم أعد المحاولة.", ex.GetType().Name)
        End Try
    End Function

    ''' <summary>
    ''' Order: stop any running job, take the lock, drop the database when it is safely identified,
    ''' remove the pointer and state, queue a "remove" note, and finally remove the private LocalDB
    ''' instance if it holds no other database.
    ''' </summary>
    Friend Shared Function RemoveCore(folder As String, actor As Long, token As CancellationToken, stopped As Boolean) As SilaReferenceManagerResult
        ' The folder name serves as the company key both for the job table and for the expected
        ' database name.
        Dim key = KeyOf(folder)
        Interlocked.Increment(RemovalsStarted)
        ' A running operation is asked to stop and given a short wait.
        Dim running = RunningJob(key)
        ' The job is cancelled and given up to 60 seconds; the lock below may wait another 60
        ' seconds, so a removal can wait about two minutes before answering Busy.
        If running IsNot Nothing Then
            CancelJob(key)
            Try
                ' A faulted or cancelled job surfaces as AggregateException here; it is ignored
                ' because only the job's end matters.
                running.Wait(TimeSpan.FromSeconds(60))
            Catch ex As AggregateException
            End Try
        End If
        Using l = WorkLock.TryEnter(60000)
            If l Is Nothing Then
                Return R(SilaReferenceManagerCode.Busy, "يعمل البرنامج على المرجع الآن. انتظر حتى ينتهي.")
            End If
            Dim location = SilaReferenceLocation.Read(folder)
            Dim st = ReadState(folder)
            ' The pointer names the database when present; otherwise the state of an unfinished
            ' enable does, and with neither the database step is skipped.
            Dim server = If(location IsNot Nothing, location.Server, If(st IsNot Nothing, st.Server, String.Empty))
            Dim dbName = If(location IsNot Nothing, location.Database, If(st IsNot Nothing, st.Database, String.Empty))
            Dim detail As New StringBuilder()

            ' The database is dropped only when its name is this
            ' company's reference name and it is on this computer;
            ' otherwise it is left untouched.
            Dim localdb = server.StartsWith("(localdb)\", StringComparison.OrdinalIgnoreCase)
            Dim cs = String.Empty
            If server.Length > 0 AndAlso dbName.Length > 0 Then
                ' A folder name that is not a company key expects an empty name, so nothing is
                ' dropped.
                Dim expect = If(SilaReferenceTicket.IsCompanyKey(key), DatabaseName(key), String.Empty)
                If Not String.Equals(dbName, expect, StringComparison.OrdinalIgnoreCase) Then
                    detail.Append("not dropped: the name is not this reference's;")
                ElseIf Not SilaReferenceLocation.IsLocalServer(server) Then
                    detail.Append("not dropped: not on this computer;")
                Else
                    If localdb Then
                        ' NotInstalled means there is no engine and so nothing to drop; any other
                        ' engine failure stops before the files are touched, leaving the pointer
                        ' for another attempt.
                        Dim inst = Env.EnsureInstance(token)
                        If inst.Ok Then
                            cs = inst.ConnectionString
                        ElseIf inst.Code = SilaLocalEngineCode.NotInstalled Then
                            detail.Append("engine not installed: nothing to drop;")
                        Else
                            Return R(SilaReferenceManagerCode.RemoveFailed,
                                     "تعذرت إزالة المرجع الآن. أغلق «الاستعلام والتقارير» إن كانت مفتوحة ثم أعد المحاولة.", "engine " & inst.Code.ToString() & " " & inst.Detail)
                        End If
                    Else
                        cs = MasterCs(server)
                    End If
                    If cs.Length > 0 Then
                        Try
                            ' A database that no longer exists is skipped, so repeating the
                            ' removal after a failed file step does not fail on the drop.
                            If Scalar(cs, "SELECT DB_ID(@n)", 30,
                                      New SqlClient.SqlParameter("@n", SqlDbType.NVarChar, 128) With {.Value = dbName}) IsNot Nothing Then
                                Dim dropped = VelratoReferenceCatalog.DropReference(WithCatalog(cs, dbName), dbName)
                                ' A database that DropReference does not recognize as a reference
                                ' is left in place and only noted in the detail.
                                If dropped.Status = VelratoReferenceStatus.NotAReference Then
                                    detail.Append("not dropped: ").Append(dropped.Message).Append(";")
                                ElseIf Not dropped.Success Then
                                    Return R(SilaReferenceManagerCode.RemoveFailed,
                                             "تعذرت إزالة المرجع الآن. أغلق «الاستعلام والتقارير» إن كانت مفتوحة ثم أعد المحاولة.", dropped.Status.ToString() & " " & dropped.Message)
                                Else
                                    detail.Append("dropped;")
                                End If
                            End If
                        Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse TypeOf ex Is InvalidOperationException
                            Return R(SilaReferenceManagerCode.RemoveFailed,
                                     "تعذرت إزالة المرجع الآن. أغلق «الاستعلام والتقارير» إن كانت مفتوحة ثم أعد المحاولة.", ex.GetType().Name & " " & VelratoReferenceSql.FirstLine(ex.Message))
                        End Try
                    End If
                End If
            End If

            ' Reaching here with a failure may leave the database dropped but the pointer in
            ' place; a later removal finds no database, skips the drop and retries only the files.
            Dim fileGone = SilaReferenceLocation.Remove(folder)
            ' The state file is cleared with the pointer: a leftover
            ' last attempt must not starve a fresh install.
            Try
                Dim statePath = IO.Path.Combine(folder, StateFileName)
                If IO.File.Exists(statePath) Then
                    IO.File.Delete(statePath)
                End If
            Catch ex As IO.IOException
                fileGone = False
            Catch ex As UnauthorizedAccessException
                fileGone = False
            End Try
            If Not fileGone Then
                Return R(SilaReferenceManagerCode.RemoveFailed,
                         "تعذرت إزالة المرجع الآن. أغلق «الاستعلام والتقارير» إن كانت مفتوحة ثم أعد المحاولة.", detail.ToString() & " files")
            End If
            ' The cache is marked false only after both files are gone.
            SetCache(folder, False)
            NoteForServer(folder, "remove", Nothing)

            ' The private LocalDB instance is removed only when no other
            ' database is left on it.
            If localdb AndAlso cs.Length > 0 AndAlso String.Equals(server, "(localdb)\" & Env.InstanceName, StringComparison.OrdinalIgnoreCase) Then
                Try
                    ' Database ids 1 to 4 are the system databases, so the count covers user
                    ' databases only, taken after this reference's drop.
                    Dim others = Convert.ToInt32(Scalar(cs,
                        "SELECT COUNT(*) FROM sys.databases WHERE database_id > 4", 30), Globalization.CultureInfo.InvariantCulture)
                    If others = 0 Then
                        Dim vac = Env.RemoveInstance(token)
                        detail.Append(If(vac.Ok, "instance removed;", "instance kept: " & vac.Code.ToString() & ";"))
                    Else
                        detail.Append("instance kept: ").Append(others.ToString(Globalization.CultureInfo.InvariantCulture)).Append(" other database(s);")
                    End If
                Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse TypeOf ex Is InvalidOperationException
                    detail.Append("instance kept: count failed;")
                End Try
            End If
            ' The detail records each decision taken above, such as "dropped;" or "instance kept:
            ' ...".
            Return R(SilaReferenceManagerCode.Ok,
                     If(stopped,
                        "أُزيلت نسخة التقارير من هذا الجهاز لأن المدير أوقفه.",
                        "أُزيلت نسخة التقارير من هذا الجهاز. بياناتكم في الشركة لا تتأثر."),
                     detail.ToString())
        End Using
    End Function

    ''' <summary>
    ''' Returns False when there is no state to change or on any error, and True without writing
    ''' when the setting is already as requested.
    ''' </summary>
    Public Shared Function SetAttachments(companyKey As String, enabled As Boolean) As Boolean
        Try
            Dim folder = FolderOf(companyKey)
            Dim st = ReadState(folder)
            If st Is Nothing Then
                Return False
            End If
            If st.Attachments = enabled Then
                Return True
            End If
            st.Attachments = enabled
            ' Clearing the last attempt makes the next cycle refresh
            ' with the new choice at once.
            st.LastAttemptUtc = Nothing
            WriteState(folder, st)
            Return True
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ' ---------- reading and connection text ----------

    Private Shared Function DataSourceOf(connectionString As String) As String
        ' The data source is used for the company-server check and for engine resolution; an
        ' unreadable connection string gives an empty name.
        Try
            Return New SqlClient.SqlConnectionStringBuilder(connectionString).DataSource
        Catch ex As ArgumentException
            ' An unreadable connection string names no server.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The default instance is addressed as "." and a named one as ".\name": "SQLEXPRESS" becomes
    ''' ".\SQLEXPRESS".
    ''' </summary>
    Private Shared Function InstanceServer(name As String) As String
        Return If(String.Equals(name, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase),
                  ".", ".\" & name)
    End Function

    ''' <summary>
    ''' Windows authentication against master with a 15-second connect timeout, for creating,
    ''' checking and dropping databases.
    ''' </summary>
    Private Shared Function MasterCs(server As String) As String
        Return (New SqlClient.SqlConnectionStringBuilder With {
            .DataSource = server, .InitialCatalog = "master", .IntegratedSecurity = True,
            .ConnectTimeout = 15, .ApplicationName = "SilaReference"}).ConnectionString
    End Function

    ''' <summary>
    ''' Keeps every other setting of the connection string and replaces only the database.
    ''' </summary>
    Private Shared Function WithCatalog(connectionString As String, database As String) As String
        Return (New SqlClient.SqlConnectionStringBuilder(connectionString) With {.InitialCatalog = database}).ConnectionString
    End Function

    ''' <summary>
    ''' Opens a new unpooled connection for each call, with the connect timeout forced into 1 to 30
    ''' seconds.
    ''' </summary>
    Private Shared Function Scalar(connectionString As String, sql As String, timeout As Integer,
                                   ParamArray ps As SqlClient.SqlParameter()) As Object
        Dim b As New SqlClient.SqlConnectionStringBuilder(connectionString)
        b.Pooling = False
        If b.ConnectTimeout < 1 OrElse b.ConnectTimeout > 30 Then
            b.ConnectTimeout = 30
        End If
        Using c As New SqlClient.SqlConnection(b.ConnectionString)
            c.Open()
            Using cmd As New SqlClient.SqlCommand(sql, c)
                cmd.CommandTimeout = timeout
                If ps IsNot Nothing Then
                    cmd.Parameters.AddRange(ps)
                End If
                Dim value = cmd.ExecuteScalar()
                ' NULL and no row both come back as Nothing, which is why callers test for Nothing
                ' to mean "not found" with DB_ID and OBJECT_ID.
                If value Is DBNull.Value Then
                    Return Nothing
                End If
                Return value
            End Using
        End Using
    End Function

End Class
