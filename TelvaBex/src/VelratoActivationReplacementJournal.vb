' Keeps a small encrypted file that tracks one pending activation-code replacement through its
' steps, so an interrupted replacement can be found and resumed. The intent class is an immutable
' snapshot that checks and normalizes itself; the journal writes a new snapshot for each step.
' Callers are expected to call Begin, then MarkAccepted once the server has accepted the
' replacement, then Complete. Each step rewrites the whole record through the durable store, and
' every write is decoded again before it counts as saved. FindPendingForBusiness searches sibling
' journal files for an unfinished replacement that covers a given business.
Imports System.IO
''' <summary>Immutable durable record of the progress of one exact code replacement.</summary>
Public NotInheritable Class VelratoActivationReplacementIntent
    ''' <summary>
    ''' Every field is set once in the constructor, so moving to the next step means building a new
    ''' instance, as MarkAccepted and Complete do.
    ''' </summary>
    Public ReadOnly RequestId As Guid, Code As String, PreviousCode As String, BusinessId As Guid, PreviousBusinessId As Guid, CreatedUtc As Date, ServerAccepted As Boolean, Completed As Boolean
    Public ReadOnly RelatedBusinesses As IList(Of Guid)
    Friend Sub New(requestId As Guid, code As String, previousCode As String, businessId As Guid, previousBusinessId As Guid, createdUtc As Date, accepted As Boolean, completed As Boolean, Optional related As IEnumerable(Of Guid) = Nothing)
        ' Lengths are checked on the raw text before normalization, so a 76-character code made of
        ' spaces and letters is rejected even though it would shrink. Appending "" lets a Nothing
        ' previous code count as length 0. The Kind check rejects Local and Unspecified dates;
        ' Date.UtcNow passes.
        If requestId = Guid.Empty OrElse String.IsNullOrWhiteSpace(code) OrElse code.Length > 75 OrElse (previousCode & "").Length > 75 OrElse createdUtc.Kind <> DateTimeKind.Utc Then Throw New InvalidDataException("Invalid replacement progress.")
        Me.RequestId = requestId : Me.Code = Normalize(code) : Me.PreviousCode = Normalize(previousCode) : Me.BusinessId = businessId : Me.PreviousBusinessId = previousBusinessId : Me.CreatedUtc = createdUtc
        Me.ServerAccepted = accepted : Me.Completed = completed
        ' The scopes are copied into a private list and wrapped read-only, so later changes to the
        ' caller's sequence do not reach the record. A missing sequence becomes an empty list.
        Me.RelatedBusinesses = New List(Of Guid)(If(related, New Guid() {})).AsReadOnly()
        ' The 1000 limit is the same one Decode enforces, so any intent that can be built can also
        ' be saved and read back.
        If Me.RelatedBusinesses.Count > 1000 Then Throw New InvalidDataException("Too many replacement scopes.")
    End Sub
    ''' <summary>
    ''' Trims the ends, removes inner spaces only and upper-cases invariantly, so " ab-12 cd "
    ''' becomes "AB-12CD". Tabs inside the code are kept. Nothing becomes "". Begin compares codes
    ''' in this form.
    ''' </summary>
    Friend Shared Function Normalize(code As String) As String
        Return (If(code, "")).Trim().Replace(" ", "").ToUpperInvariant()
    End Function
End Class
''' <summary>Writes and recovers the grouped pending replacement fact.</summary>
Friend NotInheritable Class VelratoActivationReplacementJournal
    Private ReadOnly _paths As VelratoGroupedPaths, _store As SilaActivationDurableFileStore
    Friend ReadOnly FilePath As String
    Friend Sub New(paths As VelratoGroupedPaths, selectionKey As String)
        If paths Is Nothing OrElse String.IsNullOrWhiteSpace(selectionKey) Then Throw New ArgumentException("Replacement selection required.")
        ' The journal file is a sibling of the application directory, not a file inside it. For a
        ' directory ending in "App", the path looks like "App.<hash>.replace" in the parent
        ' folder. FindPendingForBusiness scans for exactly this pattern.
        _paths = paths : FilePath = paths.ApplicationDirectory & "." & VelratoGroupedPaths.Hash(selectionKey) & ".replace" : _store = New SilaActivationDurableFileStore(FilePath, Nothing)
    End Sub
    Private Sub New(paths As VelratoGroupedPaths, exactPath As String, validated As Boolean)
        _paths = paths : FilePath = exactPath : _store = New SilaActivationDurableFileStore(FilePath, Nothing)
    End Sub
    ''' <summary>
    ''' Returns the first unfinished journal whose main business or related scopes include the given
    ''' business, or Nothing. The file system sets the enumeration order, so when several journals
    ''' match, which one is returned is not fixed.
    ''' </summary>
    Friend Shared Function FindPendingForBusiness(paths As VelratoGroupedPaths, business As Guid) As VelratoActivationReplacementJournal
        ' An empty business id never matches, and a missing parent folder means no journal can
        ' exist yet.
        If business = Guid.Empty OrElse Not Directory.Exists(Path.GetDirectoryName(paths.ApplicationDirectory)) Then Return Nothing
        Dim prefix = Path.GetFileName(paths.ApplicationDirectory) & "."
        For Each candidatePath In Directory.EnumerateFiles(Path.GetDirectoryName(paths.ApplicationDirectory), prefix & "*.replace", SearchOption.TopDirectoryOnly)
            Dim name = Path.GetFileName(candidatePath)
            ' The name must be the prefix plus 32 uppercase hex characters plus ".replace" (8
            ' characters). Backup files such as ".replace.lkg" and names with other lengths fail
            ' this test and are skipped.
            If name.Length <> prefix.Length + 32 + 8 OrElse Not Text.RegularExpressions.Regex.IsMatch(name.Substring(prefix.Length, 32), "^[A-F0-9]{32}$") Then Continue For
            Dim journal = New VelratoActivationReplacementJournal(paths, candidatePath, True)
            Try
                Dim intent = journal.Read()
                ' Completed journals are ignored, so a finished replacement never blocks a new one
                ' for the same business.
                If intent IsNot Nothing AndAlso Not intent.Completed AndAlso (intent.BusinessId = business OrElse intent.RelatedBusinesses.Contains(business)) Then Return journal
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is Security.Cryptography.CryptographicException OrElse TypeOf ex Is FormatException
            End Try
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Every read and the Begin read-then-write sequence go through the store's lock on this file
    ''' path.
    ''' </summary>
    Friend Function WithLock(Of T)(operation As Func(Of T)) As T
        Return _store.ExecuteWithLock(operation)
    End Function
    Friend Function Read() As VelratoActivationReplacementIntent
        Return WithLock(Function()
                            ' Returns Nothing only when both the main file and the ".lkg" copy are
                            ' absent.
                            If Not File.Exists(FilePath) AndAlso Not File.Exists(FilePath & ".lkg") Then Return Nothing
                            ' If only the ".lkg" copy exists, ReadAllBytes throws
                            ' FileNotFoundException, which is an IOException, so the catch below
                            ' falls back to the copy. A bad Guid string read in Decode raises
                            ' FormatException and also falls back.
                            Try : Return Decode(File.ReadAllBytes(FilePath))
                            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is Security.Cryptography.CryptographicException OrElse TypeOf ex Is FormatException
                                ' Without a fallback copy, the original failure is rethrown
                                ' unchanged.
                                If Not File.Exists(FilePath & ".lkg") Then Throw
                                Return Decode(File.ReadAllBytes(FilePath & ".lkg"))
                            End Try
                        End Function)
    End Function
    ''' <summary>
    ''' Returns the existing record unchanged, with the same RequestId, when an unfinished
    ''' replacement already exists for the same normalized code and business. This lets a retry
    ''' resume the same server request. In every other case it starts a fresh record with a new
    ''' RequestId and overwrites whatever the file held before, including an unfinished record for a
    ''' different code.
    ''' </summary>
    Friend Function Begin(code As String, previousCode As String, business As Guid, previousBusiness As Guid, Optional related As IEnumerable(Of Guid) = Nothing) As VelratoActivationReplacementIntent
        Return WithLock(Function()
                            Dim current = Read()
                            If current IsNot Nothing AndAlso Not current.Completed AndAlso current.Code = VelratoActivationReplacementIntent.Normalize(code) AndAlso current.BusinessId = business Then Return current
                            Dim intent As New VelratoActivationReplacementIntent(Guid.NewGuid(), code, previousCode, business, previousBusiness, Date.UtcNow, False, False, related) : Save(intent) : Return intent
                        End Function)
    End Function
    ''' <summary>
    ''' Copies every field and sets ServerAccepted, leaving Completed false. An intent that was
    ''' already completed goes back to incomplete.
    ''' </summary>
    Friend Function MarkAccepted(value As VelratoActivationReplacementIntent) As VelratoActivationReplacementIntent
        Dim accepted As New VelratoActivationReplacementIntent(value.RequestId, value.Code, value.PreviousCode, value.BusinessId, value.PreviousBusinessId, value.CreatedUtc, True, False, value.RelatedBusinesses) : Save(accepted) : Return accepted
    End Function
    Friend Sub Complete(value As VelratoActivationReplacementIntent)
        ' The completed record drops the previous code, the previous business and all related
        ' scopes. After this, FindPendingForBusiness would skip it anyway because Completed is
        ' true.
        Save(New VelratoActivationReplacementIntent(value.RequestId, value.Code, Nothing, value.BusinessId, Nothing, value.CreatedUtc, True, True))
    End Sub
    Private Sub Save(value As VelratoActivationReplacementIntent)
        ' The purpose string "replacement-progress" must be the same one Decode passes to
        ' Unprotect for the bytes to be read back.
        Dim bytes = VelratoGroupedPersistence.Protect(_paths, "replacement-progress", Sub(w)
                                                                                    ' Format version 1. The fields below must stay in
                                                                                    ' exactly the order Decode reads them, and the Guids
                                                                                    ' are written as "D"-format strings that Decode
                                                                                    ' parses back.
                                                                                    w.Write(1)
                                                                                    w.Write(value.RequestId.ToString("D"))
                                                                                    w.Write(value.Code)
                                                                                    w.Write(value.PreviousCode)
                                                                                    w.Write(value.BusinessId.ToString("D"))
                                                                                    w.Write(value.PreviousBusinessId.ToString("D"))
                                                                                    VelratoGroupedPersistence.WriteUtc(w, value.CreatedUtc)
                                                                                    w.Write(value.ServerAccepted)
                                                                                    w.Write(value.Completed)
                                                                                    w.Write(value.RelatedBusinesses.Count)
                                                                                    For Each item In value.RelatedBusinesses
                                                                                        w.Write(item.ToString("D"))
                                                                                    Next
                                                                                End Sub)
        ' SaveAndVerify returns bytes, and decoding them makes Save throw if what was stored
        ' cannot be read back as a valid intent. The decoded value itself is thrown away.
        Call Decode(_store.SaveAndVerify(bytes))
    End Sub
    Private Function Decode(bytes() As Byte) As VelratoActivationReplacementIntent
        Return VelratoGroupedPersistence.Unprotect(Of VelratoActivationReplacementIntent)(_paths, "replacement-progress", bytes, Function(r)
                                                                                                                              ' Any version other than 1 is rejected instead of
                                                                                                                              ' being guessed at.
                                                                                                                              If r.ReadInt32() <> 1 Then Throw New InvalidDataException("Unsupported replacement progress.")
                                                                                                                              Dim requestId = Guid.Parse(r.ReadString()), code = r.ReadString(), previousCode = r.ReadString(), business = Guid.Parse(r.ReadString()), previousBusiness = Guid.Parse(r.ReadString()), created = VelratoGroupedPersistence.ReadUtc(r), accepted = r.ReadBoolean(), completed = r.ReadBoolean(), count = r.ReadInt32()
                                                                                                                              ' A negative or oversized count is refused before
                                                                                                                              ' any scopes are read, so corrupt data cannot
                                                                                                                              ' trigger a huge loop.
                                                                                                                              If count < 0 OrElse count > 1000 Then Throw New InvalidDataException("Invalid replacement scope count.")
                                                                                                                              Dim related As New List(Of Guid)()
                                                                                                                              For i = 1 To count
                                                                                                                                  Dim item = Guid.Parse(r.ReadString())
                                                                                                                                  ' An empty Guid or a repeated scope marks the record
                                                                                                                                  ' as invalid. A decoded list therefore holds at most
                                                                                                                                  ' 1000 distinct, non-empty business ids.
                                                                                                                                  If item = Guid.Empty OrElse related.Contains(item) Then Throw New InvalidDataException("Invalid replacement scope.")
                                                                                                                                  related.Add(item)
                                                                                                                              Next
                                                                                                                              ' Building the intent again runs the constructor's
                                                                                                                              ' checks on the decoded data, including its UTC and
                                                                                                                              ' length rules.
                                                                                                                              Return New VelratoActivationReplacementIntent(requestId, code, previousCode, business, previousBusiness, created, accepted, completed, related)
                                                                                                                          End Function)
    End Function
End Class
