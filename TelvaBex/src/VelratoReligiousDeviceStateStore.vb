' Keeps per-context device state and the offline package on disk, so that processes sharing one
' context directory see one consistent copy. Every file read, write and package swap runs inside
' ExecuteExclusive, which holds a session-local named mutex derived from the directory path.
' Writes go through SaveWithoutLock, which writes a flushed temporary file and swaps it in,
' keeping the previous file as a backup. Loading falls back from the state file to that backup and
' then to a fresh state, so a missing, unreadable or malformed file does not stop a load. The
' shared helpers build the context directory and the normalized keys that record each delivered
' event once.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

Public NotInheritable Class VelratoReligiousDeviceStateStore
    Private Const StateFileName As String = "device-state.json"
    Private Const PreviousStateFileName As String = "device-state.previous.json"
    Private Const CurrentPackageFileName As String = "current.package"
    Private Const PreviousPackageFileName As String = "previous.package"
    ''' <summary>
    ''' Derived from the full context path in the constructor, so every store instance for one
    ''' directory shares one lock.
    ''' </summary>
    Private ReadOnly _mutexName As String
    Private ReadOnly _contextDirectory As String

    Public Sub New(contextDirectory As String)
        If String.IsNullOrWhiteSpace(contextDirectory) Then
            Throw New ArgumentException("Context directory is required.", NameOf(contextDirectory))
        End If

        ' Resolved to a full path first, so relative spellings of the same folder give the same
        ' hash and mutex.
        _contextDirectory = Path.GetFullPath(contextDirectory)
        Directory.CreateDirectory(_contextDirectory)
        ' The "Local\" prefix scopes the mutex to the current session. The name takes the first 24
        ' hex characters of the SHA-256 of the path.
        _mutexName = "Local\VelratoReligious-" & ComputeSha256Hex(Encoding.UTF8.GetBytes(_contextDirectory)).Substring(0, 24)
    End Sub

    Public ReadOnly Property ContextDirectory As String
        Get
            Return _contextDirectory
        End Get
    End Property

    Public ReadOnly Property StatePath As String
        Get
            Return Path.Combine(ContextDirectory, StateFileName)
        End Get
    End Property

    Public ReadOnly Property PreviousStatePath As String
        Get
            Return Path.Combine(ContextDirectory, PreviousStateFileName)
        End Get
    End Property

    Public ReadOnly Property CurrentPackagePath As String
        Get
            Return Path.Combine(ContextDirectory, CurrentPackageFileName)
        End Get
    End Property

    Public ReadOnly Property PreviousPackagePath As String
        Get
            Return Path.Combine(ContextDirectory, PreviousPackageFileName)
        End Get
    End Property

    ''' <summary>
    ''' The folder hash covers the trimmed, lower-cased application, server and database names
    ''' joined by "|", using the first 32 hex characters. Any casing of the same three names
    ''' therefore maps to one directory under
    ''' root\VelratoTechnology\&lt;app&gt;\Religious\&lt;hash&gt;.
    ''' </summary>
    Public Shared Function BuildContextDirectory(programDataRoot As String, applicationName As String, serverName As String, databaseName As String) As String
        If String.IsNullOrWhiteSpace(programDataRoot) Then
            Throw New ArgumentException("ProgramData root is required.", NameOf(programDataRoot))
        End If

        Dim safeApp As String = SanitizePathSegment(applicationName)
        Dim identity As String = NormalizeIdentity(applicationName) & "|" & NormalizeIdentity(serverName) & "|" & NormalizeIdentity(databaseName)
        Dim contextHash As String = ComputeSha256Hex(Encoding.UTF8.GetBytes(identity)).Substring(0, 32)
        Dim fullRoot As String = Path.GetFullPath(programDataRoot)
        Dim fullPath As String = Path.GetFullPath(Path.Combine(fullRoot, "VelratoTechnology", safeApp, "Religious", contextHash))
        ' The trailing separator keeps a sibling such as "C:\DataX" from passing as inside the
        ' root "C:\Data". The comparison ignores case.
        Dim rootWithSeparator As String = fullRoot.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar

        If Not fullPath.StartsWith(rootWithSeparator, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("Religious context directory escaped ProgramData.")
        End If

        Return fullPath
    End Function

    Public Shared Function BuildDeviceEventKey(eventType As String, cityCode As String, localDate As Date, eventId As String) As String
        ' For example, "Adhan", " RUH " and "Fajr" give "adhan|ruh|<yyyy-MM-dd>|fajr", so keys
        ' that differ only in spacing or case collapse to one.
        Return NormalizeIdentity(eventType) & "|" & NormalizeIdentity(cityCode) & "|" & localDate.Date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "|" & NormalizeIdentity(eventId)
    End Function

    Public Shared Function BuildUserContentEventKey(userId As Integer, localDate As Date, contentId As String) As String
        ' The "content|" prefix and the invariant user number keep these keys apart from device
        ' event keys in the same delivered-event map.
        Return "content|" & userId.ToString(CultureInfo.InvariantCulture) & "|" & localDate.Date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "|" & NormalizeIdentity(contentId)
    End Function

    Public Function Load() As VelratoReligiousDeviceState
        Return ExecuteExclusive(Function()
                                    Directory.CreateDirectory(ContextDirectory)
                                    ' Order is current file, then backup, then a new empty state.
                                    ' Nothing is written here.
                                    Return If(TryLoadState(StatePath), If(TryLoadState(PreviousStatePath), New VelratoReligiousDeviceState()))
                                End Function)
    End Function

    Public Sub Save(state As VelratoReligiousDeviceState)
        If state Is Nothing Then Throw New ArgumentNullException(NameOf(state))
        ' Collections are normalized before the lock is taken, so the serialized dictionary always
        ' uses the case-insensitive comparer.
        EnsureCollections(state)
        ExecuteExclusive(Sub() SaveWithoutLock(state))
    End Sub

    ''' <summary>
    ''' Load, change and save happen under one mutex hold, so concurrent updaters cannot overwrite
    ''' each other's changes. If updateAction throws, nothing is saved, and the saved state is
    ''' returned.
    ''' </summary>
    Public Function UpdateAtomically(updateAction As Action(Of VelratoReligiousDeviceState)) As VelratoReligiousDeviceState
        If updateAction Is Nothing Then Throw New ArgumentNullException(NameOf(updateAction))

        Return ExecuteExclusive(Function()
                                    Dim state = If(TryLoadState(StatePath), If(TryLoadState(PreviousStatePath), New VelratoReligiousDeviceState()))
                                    EnsureCollections(state)
                                    updateAction(state)
                                    SaveWithoutLock(state)
                                    Return state
                                End Function)
    End Function


    Public Function TryMarkDeliveredEvent(eventKey As String, deliveredUtc As DateTimeOffset) As Boolean
        If String.IsNullOrWhiteSpace(eventKey) Then Throw New ArgumentException("Event key is required.", NameOf(eventKey))

        Return ExecuteExclusive(Function()
                                    Dim state = If(TryLoadState(StatePath), If(TryLoadState(PreviousStatePath), New VelratoReligiousDeviceState()))
                                    EnsureCollections(state)
                                    ' The check and the write share one lock, so only one caller
                                    ' for a key, in any casing, ever gets True. Later callers get
                                    ' False without writing.
                                    If state.DeliveredEvents.ContainsKey(eventKey) Then Return False
                                    state.DeliveredEvents(eventKey) = deliveredUtc.ToUniversalTime()
                                    ' Each successful delivery also moves LastTrustedUtc to the
                                    ' delivery time in UTC.
                                    state.LastTrustedUtc = deliveredUtc.ToUniversalTime()
                                    SaveWithoutLock(state)
                                    Return True
                                End Function)
    End Function
    ''' <summary>
    ''' The existence check runs before the lock. The containment check runs inside it, on the full
    ''' path and ignoring case.
    ''' </summary>
    Public Sub PromoteVerifiedPackage(incomingPath As String)
        If String.IsNullOrWhiteSpace(incomingPath) OrElse Not File.Exists(incomingPath) Then
            Throw New FileNotFoundException("Verified incoming package was not found.", incomingPath)
        End If

        ExecuteExclusive(Sub()
                             Directory.CreateDirectory(ContextDirectory)
                             Dim fullIncomingPath As String = Path.GetFullPath(incomingPath)
                             Dim contextRoot As String = ContextDirectory.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
                             If Not fullIncomingPath.StartsWith(contextRoot, StringComparison.OrdinalIgnoreCase) Then
                                 Throw New InvalidOperationException("Incoming package must be downloaded inside the religious context directory.")
                             End If

                             ' The current package becomes the previous one and the incoming file
                             ' becomes current. On the first promotion there is nothing to keep,
                             ' so the file is simply moved.
                             If File.Exists(CurrentPackagePath) Then
                                 ' Any older backup is deleted first, so File.Replace can write
                                 ' its backup under this name.
                                 If File.Exists(PreviousPackagePath) Then File.Delete(PreviousPackagePath)
                                 File.Replace(fullIncomingPath, CurrentPackagePath, PreviousPackagePath, True)
                             Else
                                 File.Move(fullIncomingPath, CurrentPackagePath)
                             End If
                         End Sub)
    End Sub
    ''' <summary>
    ''' Changes only the in-memory state, so the caller must save it afterwards, for example inside
    ''' UpdateAtomically. Entries exactly at keepFromUtc are kept.
    ''' </summary>
    Public Shared Sub PruneDeliveredEvents(state As VelratoReligiousDeviceState, keepFromUtc As DateTimeOffset)
        If state Is Nothing Then Return
        EnsureCollections(state)

        ' The keys are copied into a list first, because a dictionary cannot be changed while it
        ' is being enumerated.
        Dim expiredKeys As List(Of String) = state.DeliveredEvents.Where(Function(pair) pair.Value < keepFromUtc).Select(Function(pair) pair.Key).ToList()
        For Each key In expiredKeys
            state.DeliveredEvents.Remove(key)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing file, an I/O, access or JSON error, or content that
    ''' deserializes to Nothing, such as a literal null. Other exceptions propagate to the caller.
    ''' </summary>
    Private Function TryLoadState(pathValue As String) As VelratoReligiousDeviceState
        If Not File.Exists(pathValue) Then Return Nothing

        Try
            Dim state = JsonConvert.DeserializeObject(Of VelratoReligiousDeviceState)(File.ReadAllText(pathValue, Encoding.UTF8), SilaReligiousJson.Settings)
            If state Is Nothing Then Return Nothing
            EnsureCollections(state)
            Return state
        Catch e As IOException
            Return Nothing
        Catch e As UnauthorizedAccessException
            Return Nothing
        Catch e As JsonException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deserialized dictionaries may use the default case-sensitive comparer, so they are copied
    ''' into a case-insensitive one. The copy throws ArgumentException if two keys differ only in
    ''' case.
    ''' </summary>
    Private Shared Sub EnsureCollections(state As VelratoReligiousDeviceState)
        If state.DeliveredEvents Is Nothing Then
            state.DeliveredEvents = New Dictionary(Of String, DateTimeOffset)(StringComparer.OrdinalIgnoreCase)
        ElseIf state.DeliveredEvents.Comparer IsNot StringComparer.OrdinalIgnoreCase Then
            state.DeliveredEvents = New Dictionary(Of String, DateTimeOffset)(state.DeliveredEvents, StringComparer.OrdinalIgnoreCase)
        End If
    End Sub

    Private Shared Sub WriteUtf8WithFlush(pathValue As String, value As String)
        ' CreateNew fails if the path already exists. WriteThrough together with Flush(True) puts
        ' the bytes on disk before the file is swapped in. The text is written as UTF-8 without a
        ' byte-order mark.
        Using stream As New FileStream(pathValue, FileMode.CreateNew, FileAccess.Write, FileShare.None, 4096, FileOptions.WriteThrough)
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(value)
            stream.Write(bytes, 0, bytes.Length)
            stream.Flush(True)
        End Using
    End Sub

    ''' <summary>
    ''' Callers must already hold the mutex, which is why the locked methods call this instead of
    ''' Save.
    ''' </summary>
    Private Sub SaveWithoutLock(state As VelratoReligiousDeviceState)
        EnsureCollections(state)
        Directory.CreateDirectory(ContextDirectory)
        ' A new GUID per write gives each save its own temporary file in the same directory as the
        ' target.
        Dim temporaryPath As String = Path.Combine(ContextDirectory, "device-state.json." & Guid.NewGuid().ToString("N") & ".tmp")

        Try
            Dim content As String = JsonConvert.SerializeObject(state, Formatting.Indented, SilaReligiousJson.Settings)
            WriteUtf8WithFlush(temporaryPath, content)

            ' File.Replace swaps the new file in and keeps the old one as the backup that Load
            ' falls back to. The first save has no file to replace, so it moves the temporary file
            ' instead.
            If File.Exists(StatePath) Then
                If File.Exists(PreviousStatePath) Then File.Delete(PreviousStatePath)
                File.Replace(temporaryPath, StatePath, PreviousStatePath, True)
            Else
                File.Move(temporaryPath, StatePath)
            End If
        Finally
            ' A failed write or swap leaves the temporary file behind, and this removes it. After
            ' a successful Replace or Move it no longer exists.
            If File.Exists(temporaryPath) Then File.Delete(temporaryPath)
        End Try
    End Sub

    ''' <summary>
    ''' Waits up to 10 seconds and throws TimeoutException if the lock is not acquired.
    ''' AbandonedMutexException means a previous owner exited without releasing, and the wait still
    ''' grants ownership.
    ''' </summary>
    Private Function ExecuteExclusive(Of T)(action As Func(Of T)) As T
        Using mutex As New Mutex(False, _mutexName)
            Dim hasHandle As Boolean

            Try
                hasHandle = mutex.WaitOne(TimeSpan.FromSeconds(10))
            Catch e As AbandonedMutexException
                hasHandle = True
            End Try

            If Not hasHandle Then
                Throw New TimeoutException("Timed out waiting for religious device-state storage.")
            End If

            Try
                Return action()
            Finally
                ' The release runs even when the action throws, so a failed operation does not
                ' block later callers.
                If hasHandle Then mutex.ReleaseMutex()
            End Try
        End Using
    End Function

    Private Sub ExecuteExclusive(action As Action)
        ' Wraps the action with a dummy Boolean result so both overloads share one locking path.
        ExecuteExclusive(Of Boolean)(Function()
                                         action()
                                         Return True
                                     End Function)
    End Sub

    Private Shared Function NormalizeIdentity(value As String) As String
        ' Null becomes empty, then the value is trimmed and lower-cased invariantly: " Server01 "
        ' gives "server01".
        Return If(value, String.Empty).Trim().ToLowerInvariant()
    End Function

    ''' <summary>
    ''' Empty or null becomes "TelvaBex"; each invalid file-name character becomes "_". For example,
    ''' "My:App" gives "My_App".
    ''' </summary>
    Private Shared Function SanitizePathSegment(value As String) As String
        Dim result As String = If(value, String.Empty).Trim()
        If result = String.Empty Then result = "TelvaBex"

        ' The invalid file-name characters include the directory separator, so the name always
        ' stays a single folder segment.
        For Each ch As Char In Path.GetInvalidFileNameChars()
            result = result.Replace(ch, "_"c)
        Next

        Return result
    End Function

    Private Shared Function ComputeSha256Hex(value As Byte()) As String
        Using sha As SHA256 = SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(value)
            ' Each byte becomes two lowercase hex digits, giving 64 characters. Callers take a
            ' fixed-length prefix of this string.
            Return String.Concat(hash.Select(Function(item) item.ToString("x2", CultureInfo.InvariantCulture)))
        End Using
    End Function
End Class
