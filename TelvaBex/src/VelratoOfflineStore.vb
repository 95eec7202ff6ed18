Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
''' The branch outbox. Sealed entries are <c>docs/{seq}-{device}.doc</c>; per-capture
''' statuses are <c>state/{seq}-{device}.st</c>, a separately protected JSON record, so a
''' status change never touches the entry itself. Status files are derived data: rebuilt
''' from the docs when missing or unreadable.
''' 
''' Every file is written whole and replaced atomically. Recovery at open is deterministic:
''' orphan temps removed, invalid files moved to corrupt/, sequence gaps filled with gap
''' markers, status files rebuilt. One store per company under
''' %LocalAppData%\VelratoTechnology\TelvaBex\Offline\{company-key}\, guarded by a
''' cross-process mutex. Device key, company identity and signing keys live inside the
''' store's protected device file.
''' </summary>
Public NotInheritable Class VelratoOfflineStore
    Implements IDisposable

    ''' <summary>
    ''' The largest distance between the last valid entry and the reserved sequence that
    ''' recovery accepts; a larger jump is rejected rather than filled with gap markers.
    ''' </summary>
    Public Const MaxGapMarkers As Integer = 10000

    ''' <summary>
    ''' The longest void reason the store accepts: 200 characters. The store trims surrounding
    ''' whitespace, rejects an empty reason or one longer than this, and rejects text that is
    ''' not valid Unicode rather than storing it.
    ''' </summary>
    Public Const MaxVoidReasonLength As Integer = 200

    ''' <summary>
    ''' The reason a replacement writes into the void entry of the replaced capture; {0} is the
    ''' reference of the new entry.
    ''' </summary>
    Public Const ReplaceReasonFormat As String = "عُدّل المستند وحُفظ برقم {0}."

    ''' <summary>
    ''' The seq is 1 to 15 digits, so it always fits in a Long. The device code is 2 or 3
    ''' digits.
    ''' </summary>
    Private Shared ReadOnly DocName As Regex = New Regex("^([0-9]{1,15})-([0-9]{2,3})\.doc$", RegexOptions.CultureInvariant)
    Private Shared ReadOnly StateName As Regex = New Regex("^([0-9]{1,15})-([0-9]{2,3})\.st$", RegexOptions.CultureInvariant)
    ''' <summary>
    ''' A quarantined name keeps its original seq, device and .doc or .st, followed by a dot, so
    ''' recovery still counts that seq as used.
    ''' </summary>
    Private Shared ReadOnly CorruptName As Regex = New Regex("^([0-9]{1,15})-[0-9]{2,3}\.(doc|st)\.", RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Letters and digits only, so the company folder name cannot hold a separator or a
    ''' relative step.
    ''' </summary>
    Private Shared ReadOnly CompanyKeyRule As Regex = New Regex("^[0-9A-Za-z]{1,64}$", RegexOptions.CultureInvariant)
    Private Shared ReadOnly ProtectedNameRule As Regex = New Regex("^(snapshot|login)[\\/][0-9A-Za-z_\-]{1,64}\.(snap|vrf)$", RegexOptions.CultureInvariant)

    ' The folder that receives a signed .sof copy of each captured entry; empty when no
    ' mirror is configured.
    Public Property MirrorFolder As String = String.Empty
    Public Property MachineScope As Boolean
    Private ReadOnly _dir As String
    Private ReadOnly _docsDir As String
    Private ReadOnly _stateDir As String
    Private ReadOnly _corruptDir As String
    Private ReadOnly _machineHash As String
    Private ReadOnly _clock As Func(Of Date)
    Private ReadOnly _options As SilaOfflineStoreOptions
    Private ReadOnly _gate As New Object()
    Private ReadOnly _corruptFiles As New List(Of String)

    ' Pending void marks: targetSeq → bySeq. A void entry is durable once written; the
    ' visible mark on the target's state file is best-effort. A mark that failed to write
    ' is retried at the next capture and heal pass, and is overlaid in memory on every read
    ' meanwhile. Memory only. All access happens under _gate.
    Private ReadOnly _pendingVoidMarks As New Dictionary(Of Long, Long)
    Private _holder As SilaOfflineMutexHolder
    Private _device As DeviceData
    ''' <summary>
    ''' Invariant: _reserved &gt;= _lastSeq. The difference is seqs that were reserved but have
    ''' no doc yet, which FillGaps turns into markers.
    ''' </summary>
    Private _reserved As Long
    Private _lastSeq As Long
    ''' <summary>
    ''' The seal of the chain tip. ZeroSeal while the store holds no entry.
    ''' </summary>
    Private _lastSeal As String = SilaOfflineSeal.ZeroSeal
    Private _lastUtc As Date = Date.MinValue
    Private _gapsFilled As Integer
    Private _statesRebuilt As Integer
    Private _tempsCleaned As Integer
    Private _disposed As Boolean
    ''' <summary>
    ''' Set after a failed or half-finished replacement, or while void marks are pending. The
    ''' next capture, replace or list runs the heal first.
    ''' </summary>
    Private _healNeeded As Boolean

    Private ReadOnly _sealMachine As Boolean
    Private ReadOnly _fileMirrors As String()
    Private _fileMirrorFailures As Integer

    Private Sub New(dir As String, machineHash As String, clock As Func(Of Date), options As SilaOfflineStoreOptions, holder As SilaOfflineMutexHolder)
        _dir = dir
        _docsDir = Path.Combine(dir, "docs")
        _stateDir = Path.Combine(dir, "state")
        _corruptDir = Path.Combine(dir, "corrupt")
        _machineHash = machineHash
        _clock = clock
        _options = options
        _holder = holder
        MirrorFolder = If(options.MirrorFolder, String.Empty)
        ' One machine-scope switch per store decides how every protected file is sealed.
        _sealMachine = options.MachineScope
        ' The write-through mirror set: mirror 1, and mirror 2 when configured.
        Dim list As New List(Of String)()
        ' Blank mirror settings are ignored. Set values are trimmed, with mirror 1 first.
        If Not String.IsNullOrWhiteSpace(options.FileMirrorFolder) Then list.Add(options.FileMirrorFolder.Trim())
        If Not String.IsNullOrWhiteSpace(options.FileMirrorFolder2) Then list.Add(options.FileMirrorFolder2.Trim())
        _fileMirrors = list.ToArray()
    End Sub

    ''' <summary>
    ''' Number of write-through mirror copy failures observed in this instance. The source
    ''' file is already durable, so a failure here never rolls the write back.
    ''' </summary>
    Public ReadOnly Property FileMirrorFailures As Integer
        Get
            Return _fileMirrorFailures
        End Get
    End Property

    ''' <summary>
    ''' Mirrors one file of this store: a committed file is copied into each mirror folder
    ''' under the same relative name. Runs after every atomic replace. Corrupt files,
    ''' temps and the heal marker files are not copied.
    ''' </summary>
    Private Sub TryMirrorFile(filePath As String)
        If _fileMirrors.Length = 0 Then Return
        ' The trailing separator makes the prefix test match whole folder names only. Files
        ' outside the store, such as the .sof copies TryWriteMirror writes into MirrorFolder,
        ' return here without being copied.
        Dim root As String = _dir.TrimEnd("\"c) & "\"
        If Not filePath.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then Return
        Dim rel As String = filePath.Substring(root.Length)
        ' Quarantined files, temps and the heal marker files are local to this store and are
        ' never copied.
        If rel.StartsWith("corrupt\", StringComparison.OrdinalIgnoreCase) OrElse _
           rel.EndsWith(".tmp", StringComparison.OrdinalIgnoreCase) OrElse _
           rel.Equals("void-heal.marker", StringComparison.OrdinalIgnoreCase) OrElse _
           rel.Equals("heal.running", StringComparison.OrdinalIgnoreCase) Then Return
        For i As Integer = 0 To _fileMirrors.Length - 1
            Dim dest As String = Path.Combine(_fileMirrors(i), rel)
            ' Checked per mirror folder, since each mirror may hold a different copy of the
            ' doc.
            If MarkerOverRealDocument(rel, _fileMirrors(i)) Then
                ' A gap marker never overwrites a real document in the mirror folder.
                Trace.WriteLine("Branch outbox second copy: a gap marker was not mirrored over a real document")
            ElseIf i = 0 Then
                ' The first mirror is copied immediately.
                Try
                    SilaOfflineSecondCopy.CopyNow(filePath, dest)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                    _fileMirrorFailures += 1
                End Try
            Else
                ' The second mirror is queued; a failure to queue is counted like a failed copy.
                If Not SilaOfflineSecondCopy.Enqueue(filePath, dest) Then
                    _fileMirrorFailures += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Whether the file at filePath holds a sealed gap marker (its text names the
    ''' desktop.gap kind). A file that will not decrypt is not a marker.
    ''' </summary>
    Private Shared Function IsGapText(filePath As String) As Boolean
        Try
            ' The check is a plain text search for the kind name in the decrypted bytes, not a
            ' parse of the entry.
            Return Encoding.UTF8.GetString(VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(filePath))).IndexOf("desktop.gap", StringComparison.Ordinal) >= 0
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is VelratoOfflineCryptoException OrElse TypeOf ex Is DecoderFallbackException OrElse TypeOf ex Is ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when this write carries a gap marker for a capture whose mirror copy is a real
    ''' document: the docs or state file of a seq whose branch doc is a gap marker while the
    ''' mirror doc is not. Such a mirror write is skipped.
    ''' </summary>
    Private Function MarkerOverRealDocument(relative As String, mirrorFolder As String) As Boolean
        Try
            ' Only document and state files are considered.
            Dim docRelative As String
            If relative.StartsWith("docs\", StringComparison.OrdinalIgnoreCase) Then
                docRelative = relative
            ElseIf relative.StartsWith("state\", StringComparison.OrdinalIgnoreCase) AndAlso relative.EndsWith(".st", StringComparison.OrdinalIgnoreCase) Then
                docRelative = "docs\" & Path.GetFileNameWithoutExtension(relative) & ".doc"
            Else
                Return False
            End If
            Dim branchFile As String = Path.Combine(_dir, docRelative)
            Dim mirrorFile As String = Path.Combine(mirrorFolder, docRelative)
            ' When either side has no doc there is nothing to protect, and the copy goes
            ' ahead.
            If Not File.Exists(mirrorFile) OrElse Not File.Exists(branchFile) Then Return False
            Return IsGapText(branchFile) AndAlso Not IsGapText(mirrorFile)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

    ' Every file this store protects is sealed through this one door with the store's
    ' machine-scope switch.
    Private Function Seal(plain As Byte()) As Byte()
        Return VelratoOfflineCrypto.Protect(plain, _sealMachine)
    End Function

    ''' <summary>The store key for (server, database, company): sha256 of the length-prefixed, trimmed, lower-case triple.</summary>
    Public Shared Function CompanyKey(server As String, database As String, companyId As String) As String
        Using ms As New MemoryStream()
            VelratoOfflineCrypto.WritePrefixed(ms, Encoding.UTF8.GetBytes(If(server, String.Empty).Trim().ToLowerInvariant()))
            VelratoOfflineCrypto.WritePrefixed(ms, Encoding.UTF8.GetBytes(If(database, String.Empty).Trim().ToLowerInvariant()))
            VelratoOfflineCrypto.WritePrefixed(ms, Encoding.UTF8.GetBytes(If(companyId, String.Empty).Trim().ToLowerInvariant()))
            Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(ms.ToArray()))
        End Using
    End Function

    ''' <summary>
    ''' Normalizes a server name that points at this machine: ".", "(local)", "localhost",
    ''' "127.0.0.1" and this machine's name (with an optional "tcp:" prefix) collapse to ".",
    ''' keeping any instance or port suffix. Anything else comes back trimmed but otherwise
    ''' untouched.
    ''' </summary>
    Public Shared Function NormalizeLocalServer(server As String) As String
        Dim serverPrefix As String = (If(server, String.Empty)).Trim()
        Try
            Dim core As String = serverPrefix
            If core.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then core = core.Substring(4)
            Dim cut As Integer = core.IndexOfAny(New Char() {"\"c, ","c})
            Dim hostPart As String = (If(cut >= 0, core.Substring(0, cut), core)).Trim()
            Dim rest As String = If(cut >= 0, core.Substring(cut), String.Empty) ' an instance or port suffix
            If (hostPart = "." OrElse String.Equals(hostPart, "(local)", StringComparison.OrdinalIgnoreCase) OrElse _
                String.Equals(hostPart, "localhost", StringComparison.OrdinalIgnoreCase) OrElse _
                hostPart = "127.0.0.1" OrElse _
                String.Equals(hostPart, System.Environment.MachineName, StringComparison.OrdinalIgnoreCase)) AndAlso hostPart.Length > 0 Then
                Return "." & rest
            End If
        Catch
            ' treat any parse trouble as not-local
        End Try
        Return serverPrefix
    End Function

    ''' <summary>The default root above the company folders.</summary>
    Public Shared Function DefaultRoot() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "VelratoTechnology", "TelvaBex", "Offline")
    End Function

    ''' <summary>
    ''' Opens (or creates) the store under rootFolder\companyKey. A store held by another
    ''' process yields InUse; an existing store of another machine hash is refused; otherwise
    ''' recovery runs completely before the store is returned.
    ''' </summary>
    Public Shared Function Open(rootFolder As String, companyKey As String, machineHash As String, clock As Func(Of Date), Optional options As SilaOfflineStoreOptions = Nothing) As SilaOfflineOpenResult
        If String.IsNullOrWhiteSpace(rootFolder) OrElse companyKey Is Nothing OrElse Not CompanyKeyRule.IsMatch(companyKey) OrElse String.IsNullOrEmpty(machineHash) OrElse clock Is Nothing Then
            Throw New ArgumentException("open arguments")
        End If
        Dim opts As SilaOfflineStoreOptions = If(options, New SilaOfflineStoreOptions())
        Dim result As New SilaOfflineOpenResult()
        Dim dir As String = Path.Combine(Path.GetFullPath(rootFolder), companyKey)
        Dim holder As SilaOfflineMutexHolder = Nothing
        Dim store As VelratoOfflineStore = Nothing
        Try
            Directory.CreateDirectory(dir)
            ' The mutex is taken before anything in the store folder is read or written. A
            ' negative wait is treated as 0.
            holder = SilaOfflineMutexHolder.TryAcquire(StoreMutexName(dir), Math.Max(0, opts.MutexWaitMs), opts.MachineScope)
            If holder Is Nothing Then
                result.Status = VelratoOfflineOpenStatus.InUse
                result.Detail = "another process holds this store"
                Return result
            End If
            store = New VelratoOfflineStore(dir, machineHash, clock, opts, holder)
            store.Initialize(result)
        Catch ex As Exception
            result.Status = VelratoOfflineOpenStatus.Failed
            result.Detail = ex.GetType().Name & ": " & ex.Message
        End Try
        ' Only a store that opened Ok is returned. Otherwise the store is disposed, which
        ' releases its mutex, or the mutex alone is released when no store was built.
        If result.Status = VelratoOfflineOpenStatus.Ok AndAlso store IsNot Nothing Then
            result.Store = store
        ElseIf store IsNot Nothing Then
            store.Dispose()
        ElseIf holder IsNot Nothing Then
            holder.Dispose()
        End If
        Return result
    End Function

    ''' <summary>The store mutex name: "VelratoOfflineStore-" plus the first 32 hex of SHA256(lower(folder without trailing separator)).</summary>
    Public Shared Function StoreMutexName(storeFolder As String) As String
        ' Trimming a trailing backslash and lower-casing make C:\X\ and c:\x use the same
        ' mutex. 32 hex characters cover the first 16 bytes of the digest.
        Dim full As String = storeFolder.TrimEnd("\"c).ToLowerInvariant()
        Return "VelratoOfflineStore-" & VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(full))).Substring(0, 32)
    End Function

    Private Sub Initialize(result As SilaOfflineOpenResult)
        result.Status = VelratoOfflineOpenStatus.Ok
        Dim devicePath As String = Path.Combine(_dir, "device.dat")
        ' Without device.dat the store opens Ok but unprovisioned, and recovery does not run.
        ' Provision creates the folders.
        If File.Exists(devicePath) Then
            Try
                _device = LoadDevice(devicePath)
            Catch ex As Exception When Not TypeOf ex Is IOException
                ' An unreadable device file is reported, never repaired automatically.
                result.Status = VelratoOfflineOpenStatus.DeviceFileUnreadable
                result.Detail = "device.dat cannot be read"
                Return
            End Try
            If Not String.Equals(_device.Machine, _machineHash, StringComparison.Ordinal) Then
                ' The device is cleared so the store stays unusable, and Open then disposes
                ' it.
                _device = Nothing
                result.Status = VelratoOfflineOpenStatus.MachineMismatch
                result.Detail = "this store belongs to another machine"
                Return
            End If
            EnsureFolders()
            Recover()
            result.CorruptMoved = _corruptFiles.Count
            result.GapsFilled = _gapsFilled
            result.StatesRebuilt = _statesRebuilt
            result.TempsCleaned = _tempsCleaned
        End If
    End Sub

    Private Function LoadDevice(filePath As String) As DeviceData
        Dim raw As Byte() = File.ReadAllBytes(filePath)
        Dim jo As JObject = LoadObject(StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(raw)))
        Dim d As New DeviceData() With { _
            .DeviceKey = jo.Value(Of String)("device_key"), _
            .DeviceCode = jo.Value(Of String)("device_code"), _
            .Machine = jo.Value(Of String)("machine"), _
            .SignPublic = jo.Value(Of String)("sign_public"), _
            .SignPrivate = jo.Value(Of String)("sign_private"), _
            .CompanyPublic = jo.Value(Of String)("company_public"), _
            .ProvisionedUtc = jo.Value(Of String)("provisioned_utc"), _
            .FirstSeq = jo.Value(Of Long)("first_seq")}
        ' A missing first_seq reads as 0 and fails the FirstSeq < 1 test. Device key and
        ' provisioned time are not checked.
        If Not SilaOfflineSeal.IsValidDeviceCode(d.DeviceCode) OrElse String.IsNullOrEmpty(d.Machine) OrElse String.IsNullOrEmpty(d.SignPrivate) OrElse String.IsNullOrEmpty(d.SignPublic) OrElse String.IsNullOrEmpty(d.CompanyPublic) OrElse d.FirstSeq < 1 Then
            Throw New InvalidDataException("device")
        End If
        Return d
    End Function

    Private Shared Function LoadObject(text As String) As JObject
        Using reader As New Newtonsoft.Json.JsonTextReader(New StringReader(text))
            ' Date-like strings stay as text, so times are never reparsed or reformatted on
            ' load.
            reader.DateParseHandling = Newtonsoft.Json.DateParseHandling.None
            reader.MaxDepth = 8
            Dim jo As JObject = JObject.Load(reader)
            ' Any token after the root object, such as a second object, rejects the whole
            ' text.
            If reader.Read() Then Throw New InvalidDataException("trailing")
            Return jo
        End Using
    End Function

    Private Sub EnsureFolders()
        Directory.CreateDirectory(_docsDir)
        Directory.CreateDirectory(_stateDir)
        Directory.CreateDirectory(_corruptDir)
    End Sub

    ''' <summary>The store folder path.</summary>
    Public ReadOnly Property Folder As String
        Get
            Return _dir
        End Get
    End Property

    Public ReadOnly Property IsProvisioned As Boolean
        Get
            Return _device IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Device As SilaOfflineDeviceInfo
        Get
            If _device Is Nothing Then Return Nothing
            ' The copy carries the public keys only. The private signing key is left out.
            Return New SilaOfflineDeviceInfo() With {.DeviceKey = _device.DeviceKey, .DeviceCode = _device.DeviceCode, .SignPublicKey = _device.SignPublic, .CompanyPublicKey = _device.CompanyPublic, .FirstSeq = _device.FirstSeq, .ProvisionedUtc = _device.ProvisionedUtc}
        End Get
    End Property

    ''' <summary>
    ''' The device's own private signing key, for callers inside this assembly; Nothing when
    ''' the store is not provisioned.
    ''' </summary>
    Friend ReadOnly Property DeviceSigningPrivateKey As String
        Get
            Return If(_device Is Nothing, Nothing, _device.SignPrivate)
        End Get
    End Property

    Public ReadOnly Property ReservedSeq As Long
        Get
            Return _reserved
        End Get
    End Property

    Public ReadOnly Property LastSeq As Long
        Get
            Return _lastSeq
        End Get
    End Property

    Public ReadOnly Property LastSeal As String
        Get
            Return _lastSeal
        End Get
    End Property

    Public ReadOnly Property CorruptMoved As Integer
        Get
            Return _corruptFiles.Count
        End Get
    End Property

    Public ReadOnly Property CorruptFiles As IList(Of String)
        Get
            Return _corruptFiles.AsReadOnly()
        End Get
    End Property

    Private Sub FaultPoint(name As String)
        ' A caller-supplied hook runs at each named step. Steps named Nothing never invoke it.
        If name IsNot Nothing AndAlso _options.Fault IsNot Nothing Then _options.Fault.Invoke(name)
    End Sub

    ' The single write door: full content on a temp file, flushed to disk, then one
    ' File.Replace onto the target — or a move onto a fresh name; a failure deletes the
    ' temp and surfaces to the caller.
    Private Sub WriteAtomic(filePath As String, data As Byte(), newOnly As Boolean, pointTemp As String, pointDone As String)
        ' The full content goes to filePath.tmp with write-through and Flush(True) before the
        ' rename, so the target name only ever holds a complete file. A crash leaves at most
        ' an orphan temp, which recovery removes.
        Dim tmp As String = filePath & ".tmp"
        Using fs As New FileStream(tmp, FileMode.Create, FileAccess.Write, FileShare.None, 4096, FileOptions.WriteThrough)
            fs.Write(data, 0, data.Length)
            fs.Flush(True)
        End Using
        FaultPoint(pointTemp)
        Try
            ' File.Replace swaps an existing target in one step, with no backup copy kept.
            ' newOnly, or a missing target, uses File.Move, which fails if the target already
            ' exists.
            If Not newOnly AndAlso File.Exists(filePath) Then
                File.Replace(tmp, filePath, Nothing)
            Else
                File.Move(tmp, filePath)
            End If
        Catch ex As IOException
            Try
                File.Delete(tmp)
            Catch ex2 As Exception When TypeOf ex2 Is IOException OrElse TypeOf ex2 Is UnauthorizedAccessException
                ' best effort
            End Try
            Throw
        End Try
        ' Mirroring runs only after the rename, so mirrors receive committed files only. By
        ' this point the source is durable, and mirror failures are counted, not thrown back.
        TryMirrorFile(filePath)
        FaultPoint(pointDone)
    End Sub

    ' A bad file is moved out of the live folders whole, under its name plus the UTC moment
    ' of the move and a short random suffix — never deleted.
    Private Sub MoveToCorrupt(filePath As String)
        Try
            Directory.CreateDirectory(_corruptDir)
            ' The name is the original name followed by a yyyyMMddHHmmssfff UTC stamp, an
            ' 8-hex random suffix and .bad, for example 7-01.doc.{stamp}-{suffix}.bad. The
            ' random part keeps two moves of the same name within one millisecond apart.
            Dim name As String = Path.Combine(_corruptDir, Path.GetFileName(filePath) & "." & _clock().ToUniversalTime().ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture) & "-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".bad")
            File.Move(filePath, name)
            _corruptFiles.Add(Path.GetFileName(name))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            ' the file is recorded as not moved
            _corruptFiles.Add(Path.GetFileName(filePath) & " (could not be moved)")
        End Try
    End Sub

    Private Function DocPath(seq As Long) As String
        Return Path.Combine(_docsDir, seq.ToString(CultureInfo.InvariantCulture) & "-" & _device.DeviceCode & ".doc")
    End Function

    Private Function StatePath(seq As Long) As String
        Return Path.Combine(_stateDir, seq.ToString(CultureInfo.InvariantCulture) & "-" & _device.DeviceCode & ".st")
    End Function

    Private Function SeqJson(reserved As Long) As Byte()
        Dim jo As New JObject()
        jo("v") = New JValue(1L)
        jo("floor") = New JValue(_device.FirstSeq)
        jo("reserved") = New JValue(reserved)
        jo("last_seq") = New JValue(_lastSeq)
        jo("last_seal") = New JValue(_lastSeal)
        jo("last_utc") = New JValue(If(_lastUtc = Date.MinValue, String.Empty, SilaOfflineSeal.FormatUtc(_lastUtc)))
        Return Seal(Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(jo)))
    End Function

    ' The reservation lives in both seq.dat and seq.alt, each written whole.
    Private Sub WriteSeqFiles(reserved As Long, pointTemp As String, pointMain As String, pointAlt As String)
        Dim content As Byte() = SeqJson(reserved)
        ' Two copies are written one after the other. Recovery takes the higher of the two
        ' that read, so a crash between them loses nothing.
        WriteAtomic(Path.Combine(_dir, "seq.dat"), content, False, pointTemp, pointMain)
        WriteAtomic(Path.Combine(_dir, "seq.alt"), content, False, Nothing, pointAlt)
    End Sub

    Private Enum SeqRead
        Missing
        Ok
        Bad
    End Enum

    Private Function ReadSeqFile(filePath As String, ByRef reserved As Long) As SeqRead
        reserved = 0
        If Not File.Exists(filePath) Then Return SeqRead.Missing
        ' The read is outside the Try, so an I/O failure propagates to Open. Only unreadable
        ' content is moved to corrupt/.
        Dim raw As Byte() = File.ReadAllBytes(filePath)
        Try
            Dim jo As JObject = LoadObject(StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(raw)))
            Dim r As Long = jo.Value(Of Long)("reserved")
            ' A missing or sub-1 floor marks the file bad. Only reserved is taken from it; the
            ' other fields written by SeqJson are not read back.
            If r < 0 OrElse jo.Value(Of Long)("floor") < 1 Then Throw New InvalidDataException("seq")
            reserved = r
            Return SeqRead.Ok
        Catch ex As Exception When Not TypeOf ex Is IOException
            MoveToCorrupt(filePath)
            Return SeqRead.Bad
        End Try
    End Function

    ''' <summary>
    ''' The deterministic startup recovery: orphan temps removed, seq files validated, docs
    ''' of other devices or bad names moved to corrupt/, the chain tip taken from the highest
    ''' valid doc, the reserved maximum raised from every surviving file name including
    ''' corrupt/, gap markers filling every hole, status files rebuilt from the docs where
    ''' they are missing, then void marks and an interrupted replacement healed.
    ''' </summary>
    Private Sub Recover()
        ' orphan temps beside the docs
        For Each t As String In Directory.GetFiles(_docsDir, "*.tmp")
            MoveToCorrupt(t)
            ' MoveToCorrupt always appends one name, whether or not the move succeeded, so
            ' removing the last item takes back exactly that one.
            _corruptFiles.RemoveAt(_corruptFiles.Count - 1)
            _tempsCleaned += 1
        Next
        ' orphan temps in state, company root and the protected-file folders
        For Each folder As String In {_stateDir, _dir, Path.Combine(_dir, "snapshot"), Path.Combine(_dir, "login")}
            If Directory.Exists(folder) Then
                ' Temps outside docs carry no seq, so they are deleted outright.
                For Each t As String In Directory.GetFiles(folder, "*.tmp")
                    File.Delete(t)
                    _tempsCleaned += 1
                Next
            End If
        Next

        Dim pSeq As Long
        Dim aSeq As Long
        Dim pRes As SeqRead = ReadSeqFile(Path.Combine(_dir, "seq.dat"), pSeq)
        Dim aRes As SeqRead = ReadSeqFile(Path.Combine(_dir, "seq.alt"), aSeq)

        Dim seqs As New List(Of Long)()
        For Each f As String In Directory.GetFiles(_docsDir)
            Dim mn As Match = DocName.Match(Path.GetFileName(f))
            ' Docs with a malformed name, or belonging to another device code, are quarantined
            ' before the tip is searched.
            If Not mn.Success OrElse mn.Groups(2).Value <> _device.DeviceCode Then
                MoveToCorrupt(f)
            Else
                seqs.Add(Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture))
            End If
        Next
        seqs.Sort()
        Dim maxValid As Long = _device.FirstSeq - 1
        Dim maxSeal As String = SilaOfflineSeal.ZeroSeal
        Dim maxUtc As Date = Date.MinValue
        ' Walks down from the highest seq. Each doc that fails to load is moved to corrupt/ by
        ' TryLoadDoc, and the first one that loads becomes the chain tip. With no valid doc
        ' the tip stays at FirstSeq - 1 with ZeroSeal, which is where a fresh store starts.
        For i As Integer = seqs.Count - 1 To 0 Step -1
            Dim e As SilaOfflineEntry = Nothing
            If TryLoadDoc(DocPath(seqs(i)), seqs(i), e) Then
                maxValid = e.Seq
                maxSeal = e.Seal
                maxUtc = e.CapturedUtc
                Exit For
            End If
        Next
        _lastSeq = maxValid
        _lastSeal = maxSeal
        _lastUtc = maxUtc

        ' The reserved seq is the highest number seen anywhere: the valid tip, both seq files,
        ' and every doc, state and corrupt file name. For example, with docs 5, 6 and 7 where
        ' 7 failed to load, 7 is now in corrupt/, the tip is 6 and reserved is still 7, so
        ' FillGaps writes a gap marker at 7 instead of reusing it.
        Dim reserved As Long = Math.Max(maxValid, _device.FirstSeq - 1)
        If pRes = SeqRead.Ok Then reserved = Math.Max(reserved, pSeq)
        If aRes = SeqRead.Ok Then reserved = Math.Max(reserved, aSeq)
        For Each f As String In Directory.GetFiles(_docsDir)
            Dim mn As Match = DocName.Match(Path.GetFileName(f))
            If mn.Success Then reserved = Math.Max(reserved, Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture))
        Next
        For Each f As String In Directory.GetFiles(_stateDir)
            Dim mn As Match = StateName.Match(Path.GetFileName(f))
            If mn.Success Then reserved = Math.Max(reserved, Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture))
        Next
        For Each f As String In Directory.GetFiles(_corruptDir)
            Dim mn As Match = CorruptName.Match(Path.GetFileName(f))
            If mn.Success Then reserved = Math.Max(reserved, Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture))
        Next
        _reserved = reserved
        ' A jump of more than MaxGapMarkers past the valid tip is refused before any gap
        ' marker is written.
        If _reserved - _lastSeq > MaxGapMarkers Then Throw New InvalidDataException("sequence jump too large")

        ' Order matters here. Gaps are filled first so the chain is contiguous and every doc
        ' exists. Missing states are then rebuilt from those docs, and only after that do the
        ' void and replacement heals read states.
        FillGaps()
        ReconcileStates()
        ' Re-mark the target of the latest entry when it is a void.
        HealVoidMark()
        ' A full sweep over every void state file runs when configured or when the heal
        ' marker file is present; the marker is removed afterwards.
        Dim healMarker As String = Path.Combine(_dir, "void-heal.marker")
        If _options.HealAllVoids OrElse File.Exists(healMarker) Then
            HealAllVoidMarks()
            If File.Exists(healMarker) Then File.Delete(healMarker)
        End If
        ' A crash between a replacement's two appends is repaired here.
        HealReplacement()

        ' Both seq files are rewritten when either one was missing or bad, or when either
        ' differs from the recovered reservation, for example after a crash between the
        ' seq.dat and seq.alt writes.
        If pRes <> SeqRead.Ok OrElse aRes <> SeqRead.Ok OrElse pSeq <> _reserved OrElse aSeq <> _reserved Then
            WriteSeqFiles(_reserved, Nothing, Nothing, Nothing)
        End If
    End Sub

    ' A status file missing for a doc is rebuilt from that doc.
    Private Sub ReconcileStates()
        Dim haveSt As New HashSet(Of Long)()
        For Each f As String In Directory.GetFiles(_stateDir)
            Dim mn As Match = StateName.Match(Path.GetFileName(f))
            If mn.Success Then haveSt.Add(Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture))
        Next
        For Each f As String In Directory.GetFiles(_docsDir)
            Dim mn As Match = DocName.Match(Path.GetFileName(f))
            If Not mn.Success Then Continue For
            Dim seq As Long = Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture)
            If Not haveSt.Contains(seq) Then ReadState(seq)
        Next
    End Sub

    ' Every reserved seq without an entry becomes a sealed gap marker, keeping the chain whole.
    Private Sub FillGaps()
        ' A doc already renamed into place beyond the tip is an entry, not a gap: the tip
        ' catches up over it first.
        CatchUpDocs()
        ' Each marker chains onto the previous tip. For example, tip 6 with reserved 9 gives
        ' markers at 7, 8 and 9.
        While _lastSeq < _reserved
            WriteGapMarker(_lastSeq + 1)
        End While
    End Sub

    ' One sealed gap marker at seq: doc plus state, stamped like a capture. Caller holds
    ' _gate or runs inside construction.
    Private Sub WriteGapMarker(seq As Long)
        Dim adjusted As Boolean
        Dim stamp As Date = NextStamp(adjusted)
        Dim payload As New JObject()
        payload("gap_seq") = New JValue(seq)
        payload("reason") = New JValue("reserved_without_entry")
        ' A marker carries a fresh random request id, user and branch 0, and a local date
        ' taken from its own stamp.
        Dim entry As SilaOfflineEntry = SilaOfflineSeal.Build(_device.DeviceCode, seq, "desktop.gap", Guid.NewGuid().ToString("D"), 0, 0, stamp, stamp.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), VelratoOfflineCanonicalJson.Write(payload), "offline-store", _lastSeal, _device.SignPrivate)
        WriteAtomic(DocPath(seq), Seal(Encoding.UTF8.GetBytes(entry.ToJson())), True, "gap.doc.temp", "gap.doc.renamed")
        ' The tip moves as soon as the marker doc is durable. The state file written next can
        ' always be rebuilt from that doc.
        _lastSeq = seq
        _lastSeal = entry.Seal
        _lastUtc = stamp
        _gapsFilled += 1
        WriteState(seq, StateFor(entry), "gap.state.temp", "gap.state.renamed")
    End Sub

    ' When the clock has stepped back, the new stamp becomes last_utc + 1 s so stamps never
    ' go backwards along the chain.
    Private Function NextStamp(ByRef adjusted As Boolean) As Date
        Dim stamp As Date = SilaOfflineSeal.TruncateToSecond(_clock())
        adjusted = False
        ' Stamps never go backwards along the chain. For example, with the last stamp at
        ' 10:00:05 and the clock reading 09:59:58, the stamp becomes 10:00:06 and adjusted is
        ' True. An empty store, with _lastUtc at MinValue, takes the clock as is.
        If _lastUtc <> Date.MinValue AndAlso stamp < _lastUtc Then
            stamp = _lastUtc.AddSeconds(1)
            adjusted = True
        End If
        Return stamp
    End Function

    ' A doc is taken for a valid entry only when it decrypts, parses, and sits on the
    ' expected seq of this device. Otherwise the file is moved to corrupt/.
    Private Function TryLoadDoc(filePath As String, expectedSeq As Long, ByRef entry As SilaOfflineEntry) As Boolean
        entry = Nothing
        ' The read is outside the Try, so an I/O failure propagates and the file stays where
        ' it is.
        Dim raw As Byte() = File.ReadAllBytes(filePath)
        Dim e As SilaOfflineEntry = Nothing
        Dim ok As Boolean = False
        Try
            Dim plain As String = StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(raw))
            Dim problem As String = String.Empty
            ' The entry must name the same seq and device as its file name, so a doc copied or
            ' renamed to another seq is rejected.
            If SilaOfflineSeal.TryParse(plain, e, problem) Then ok = e.Seq = expectedSeq AndAlso e.Device = _device.DeviceCode
        Catch ex As Exception When TypeOf ex Is VelratoOfflineCryptoException OrElse TypeOf ex Is DecoderFallbackException OrElse TypeOf ex Is ArgumentException
            ok = False
        End Try
        If Not ok Then
            MoveToCorrupt(filePath)
            Return False
        End If
        entry = e
        Return True
    End Function

    Private Function EnsureUsable() As DeviceData
        If _disposed Then Throw New ObjectDisposedException("VelratoOfflineStore")
        If _device Is Nothing Then Throw New InvalidOperationException("The store is not provisioned.")
        Return _device
    End Function

    ''' <summary>
    ''' Every valid entry of the store joined with its state, ascending by seq; invalid docs
    ''' are moved to corrupt/ on the way.
    ''' </summary>
    Public Function ReadAll() As List(Of SilaOfflineStoredEntry)
        SyncLock _gate
            EnsureUsable()
            Dim seqs As New List(Of Long)()
            For Each f As String In Directory.GetFiles(_docsDir)
                Dim mn As Match = DocName.Match(Path.GetFileName(f))
                If Not mn.Success OrElse mn.Groups(2).Value <> _device.DeviceCode Then
                    ' A temp beside the docs is left for recovery at the next open instead of
                    ' being quarantined here.
                    If Not f.EndsWith(".tmp", StringComparison.OrdinalIgnoreCase) Then MoveToCorrupt(f)
                Else
                    seqs.Add(Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture))
                End If
            Next
            seqs.Sort()
            Dim result As New List(Of SilaOfflineStoredEntry)()
            For Each s As Long In seqs
                Dim e As SilaOfflineEntry = Nothing
                If TryLoadDoc(DocPath(s), s, e) Then result.Add(New SilaOfflineStoredEntry() With {.Entry = e, .State = ReadState(s)})
            Next
            Return result
        End SyncLock
    End Function

    Public Function VerifyChain() As SilaOfflineVerifyResult
        Dim entries As New List(Of SilaOfflineEntry)()
        For Each se As SilaOfflineStoredEntry In ReadAll()
            entries.Add(se.Entry)
        Next
        ' Verification starts from ZeroSeal at FirstSeq. Gap markers keep the seqs contiguous.
        Return SilaOfflineSeal.VerifyChain(entries, SilaOfflineSeal.ZeroSeal, _device.FirstSeq, _device.SignPublic)
    End Function

    ''' <summary>
    ''' Provisions the store for a device: device.dat is written last of the identity, and
    ''' its presence with a matching machine is the condition for capture.
    ''' </summary>
    Public Sub Provision(deviceKey As String, deviceCode As String, signKeys As VelratoOfflineKeyPair, companyPublicKey As String, nextSeq As Long)
        SyncLock _gate
            If _disposed Then Throw New ObjectDisposedException("VelratoOfflineStore")
            If _device IsNot Nothing OrElse File.Exists(Path.Combine(_dir, "device.dat")) Then Throw New InvalidOperationException("The store is already provisioned.")
            If String.IsNullOrEmpty(deviceKey) OrElse Not SilaOfflineSeal.IsValidDeviceCode(deviceCode) OrElse signKeys Is Nothing OrElse String.IsNullOrEmpty(companyPublicKey) OrElse nextSeq < 1 Then Throw New ArgumentException("provision arguments")
            Dim probe As Byte() = Encoding.ASCII.GetBytes("probe")
            ' A sign-and-verify round trip proves the key pair belongs together before
            ' anything is written.
            If Not VelratoOfflineCrypto.Verify(probe, VelratoOfflineCrypto.Sign(probe, signKeys.PrivateKey), signKeys.PublicKey) Then Throw New ArgumentException("signing key pair")
            Dim data As New DeviceData() With { _
                .DeviceKey = deviceKey, _
                .DeviceCode = deviceCode, _
                .Machine = _machineHash, _
                .SignPublic = signKeys.PublicKey, _
                .SignPrivate = signKeys.PrivateKey, _
                .CompanyPublic = companyPublicKey, _
                .ProvisionedUtc = SilaOfflineSeal.FormatUtc(_clock()), _
                .FirstSeq = nextSeq}
            Dim jo As New JObject()
            jo("v") = New JValue(1L)
            jo("device_key") = New JValue(data.DeviceKey)
            jo("device_code") = New JValue(data.DeviceCode)
            jo("machine") = New JValue(data.Machine)
            jo("sign_public") = New JValue(data.SignPublic)
            jo("sign_private") = New JValue(data.SignPrivate)
            jo("company_public") = New JValue(data.CompanyPublic)
            jo("provisioned_utc") = New JValue(data.ProvisionedUtc)
            jo("first_seq") = New JValue(data.FirstSeq)
            EnsureFolders()
            ' device.dat is written with newOnly, so one that appears meanwhile makes this
            ' fail instead of being replaced. If a crash follows before the seq files exist,
            ' the next open finds them missing and writes them.
            WriteAtomic(Path.Combine(_dir, "device.dat"), Seal(Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(jo))), True, Nothing, Nothing)
            _device = data
            ' The tip sits just below the first seq. For example, nextSeq 501 makes the first
            ' capture 501, chained onto ZeroSeal.
            _lastSeq = nextSeq - 1
            _reserved = nextSeq - 1
            _lastSeal = SilaOfflineSeal.ZeroSeal
            _lastUtc = Date.MinValue
            WriteSeqFiles(_reserved, Nothing, Nothing, Nothing)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Captures one entry: reserve the seq, stamp the time, seal the entry, write doc and
    ''' state atomically, write the mirror copy. A failure after the reservation leaves a
    ''' gap that is filled with a marker later. Oversized payloads, invalid input and control
    ''' kinds are rejected before any file is touched.
    ''' </summary>
    Public Function Capture(kind As String, payloadText As String, requestId As String, userNo As Integer, branchId As Integer, localDate As String, appVersion As String) As SilaOfflineCaptureResult
        ' Checked before the lock and before any file is touched. 2097152 bytes is 2 MiB of
        ' UTF-8, measured in encoded bytes, not characters.
        If payloadText Is Nothing OrElse SilaOfflineSeal.IsControlKind(kind) OrElse Encoding.UTF8.GetByteCount(payloadText) > 2097152 Then Throw New ArgumentException("capture arguments")
        SyncLock _gate
            Return CaptureCore(kind, Function(s As Long, t As Date) payloadText, requestId, userNo, branchId, localDate, appVersion, 0L)
        End SyncLock
    End Function

    ''' <summary>
    ''' Capture whose payload function is applied to the real reserved seq and stamp inside
    ''' the lock, before the doc is sealed.
    ''' </summary>
    Public Function CaptureWith(kind As String, payloadFor As Func(Of Long, Date, String), requestId As String, userNo As Integer, branchId As Integer, localDate As String, appVersion As String) As SilaOfflineCaptureResult
        If payloadFor Is Nothing OrElse SilaOfflineSeal.IsControlKind(kind) Then Throw New ArgumentException("capture arguments")
        Dim wrapped As Func(Of Long, Date, String) = Function(s As Long, t As Date) As String
                                                         Dim p As String = payloadFor(s, t)
                                                         ' This size check runs inside CaptureCore, after the
                                                         ' seq has already been reserved. A rejected payload
                                                         ' therefore leaves a gap that the next capture fills
                                                         ' with a marker.
                                                         If p Is Nothing OrElse Encoding.UTF8.GetByteCount(p) > 2097152 Then Throw New ArgumentException("capture payload")
                                                         Return p
                                                     End Function
        SyncLock _gate
            Return CaptureCore(kind, wrapped, requestId, userNo, branchId, localDate, appVersion, 0L)
        End SyncLock
    End Function

    ' Caller holds _gate. voidTargetSeq > 0 adds the best-effort void mark of that target
    ' after the capture.
    Private Function CaptureCore(kind As String, payloadFor As Func(Of Long, Date, String), requestId As String, userNo As Integer, branchId As Integer, localDate As String, appVersion As String, voidTargetSeq As Long) As SilaOfflineCaptureResult
        Dim dev As DeviceData = EnsureUsable()
        If Not SilaOfflineSeal.IsValidKind(kind) OrElse Not SilaOfflineSeal.IsValidRequestId(requestId) OrElse Not SilaOfflineSeal.IsValidLocalDate(localDate) OrElse Not SilaOfflineSeal.IsValidApp(appVersion) Then Throw New ArgumentException("capture arguments")
        ' A seq reserved by an earlier capture that failed before its doc was written is
        ' turned into a gap marker first, so the new entry chains onto a contiguous tip.
        If _reserved > _lastSeq Then FillGaps()
        RetryVoidMarks()
        HealIfNeeded()
        FaultPoint("capture.begin")
        ' The new seq is reserved and persisted to both seq files before the entry is built.
        ' After a crash from here on, recovery still sees this seq as used and fills it with a
        ' gap marker instead of reissuing it.
        Dim seq As Long = _reserved + 1
        _reserved = seq
        WriteSeqFiles(seq, "reserve.temp", "reserve.main", "reserve.alt")
        Dim adjusted As Boolean
        Dim stamp As Date = NextStamp(adjusted)
        ' The entry is chained onto _lastSeal, the seal of the current tip, which is ZeroSeal
        ' for the first entry. The payload function is called only here, after the seq and
        ' stamp are final. If it throws, the reserved seq is left without a doc and becomes a
        ' gap marker at the next capture.
        Dim entry As SilaOfflineEntry = SilaOfflineSeal.Build(dev.DeviceCode, seq, kind, requestId, userNo, branchId, stamp, localDate, payloadFor(seq, stamp), appVersion, _lastSeal, dev.SignPrivate)
        ' newOnly: a doc file is created once and never replaced, so an existing doc at this
        ' seq makes the move fail instead of overwriting it.
        WriteAtomic(DocPath(seq), Seal(Encoding.UTF8.GetBytes(entry.ToJson())), True, "doc.temp", "doc.renamed")
        ' The tip advances only after the doc is durable. If a step after the rename throws
        ' first, the doc sits on disk beyond the tip, and CatchUpDocs picks it up at the next
        ' heal.
        _lastSeq = seq
        _lastSeal = entry.Seal
        _lastUtc = stamp
        ' The .sof mirror copy is written before the state file so that the state can record
        ' whether it landed. A false result is picked up later by FlushMirror.
        Dim mirrored As Boolean = TryWriteMirror(entry)
        FaultPoint("capture.mirrored")
        Try
            Dim info As SilaOfflineStateInfo = StateFor(entry)
            info.MirrorWritten = mirrored
            WriteState(seq, info, "state.temp", "state.renamed")
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            ' the doc is durable; the state file is rebuilt from it later
        End Try
        ' The void mark is best-effort. If writing it fails, the target is registered in
        ' _pendingVoidMarks, overlaid on reads and retried at the start of the next capture.
        If voidTargetSeq > 0 Then
            Try
                MarkVoided(voidTargetSeq, seq, "void.mark.temp", "void.mark.renamed")
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                ' the mark is retried on the next pass
                _pendingVoidMarks(voidTargetSeq) = seq
            End Try
        End If
        FaultPoint("capture.end")
        Return New SilaOfflineCaptureResult() With {.Entry = entry, .ClockAdjusted = adjusted, .MirrorWritten = mirrored}
    End Function

    ''' <summary>
    ''' Voids a capture: a signed desktop.void entry naming the target and the given reason.
    ''' The void entry is durable once written; the visible void mark on the target is
    ''' best-effort.
    ''' </summary>
    Public Function CaptureVoid(targetSeq As Long, reasonText As String, userNo As Integer, branchId As Integer, localDate As String, appVersion As String) As SilaOfflineVoidResult
        SyncLock _gate
            EnsureUsable()
            If Not SilaOfflineSeal.IsValidLocalDate(localDate) OrElse Not SilaOfflineSeal.IsValidApp(appVersion) Then Throw New ArgumentException("void arguments")
            Dim result As New SilaOfflineVoidResult()
            Dim reason As String = If(reasonText, String.Empty).Trim()
            ' The checks run in this order: empty after trimming, then longer than
            ' MaxVoidReasonLength in UTF-16 characters, then not writable as canonical JSON.
            If reason.Length = 0 Then
                result.Status = VelratoOfflineVoidStatus.ReasonEmpty
                Return result
            End If
            If reason.Length > MaxVoidReasonLength Then
                result.Status = VelratoOfflineVoidStatus.ReasonTooLong
                Return result
            End If
            ' Text that is not valid Unicode is refused rather than stored altered.
            Try
                VelratoOfflineCanonicalJson.Write(New JValue(reason))
            Catch ex As VelratoOfflineCanonicalException
                result.Status = VelratoOfflineVoidStatus.ReasonInvalid
                Return result
            End Try
            Dim target As SilaOfflineStoredEntry = ReadEntry(targetSeq)
            If target Is Nothing Then
                result.Status = VelratoOfflineVoidStatus.TargetNotFound
                Return result
            End If
            If SilaOfflineSeal.IsControlKind(target.Entry.Kind) Then
                result.Status = VelratoOfflineVoidStatus.TargetIsControl
                Return result
            End If
            ' ReadEntry overlays pending marks, so a void whose mark is not yet written
            ' already counts as voided here.
            If target.State.Voided Then
                result.Status = VelratoOfflineVoidStatus.AlreadyVoided
                Return result
            End If
            Dim capture As SilaOfflineCaptureResult = CaptureVoidOf(target.Entry, targetSeq, reason, userNo, branchId, localDate, appVersion)
            result.Status = VelratoOfflineVoidStatus.Ok
            result.Entry = capture.Entry
            result.ClockAdjusted = capture.ClockAdjusted
            Return result
        End SyncLock
    End Function

    ' The void-entry capture shared by a void and a replacement's second step. Caller
    ' holds _gate.
    Private Function CaptureVoidOf(targetEntry As SilaOfflineEntry, targetSeq As Long, reason As String, userNo As Integer, branchId As Integer, localDate As String, appVersion As String) As SilaOfflineCaptureResult
        Dim deviceCode As String = _device.DeviceCode
        ' The payload is built inside CaptureCore with the void entry's own seq and stamp. Its
        ' ref has the same seq-device form as the doc file name.
        Return CaptureCore("desktop.void", Function(s As Long, t As Date) As String
                                               Dim offline As JObject = New JObject()
                                               offline("ref") = New JValue(s.ToString(CultureInfo.InvariantCulture) & "-" & deviceCode)
                                               offline("device") = New JValue(deviceCode)
                                               offline("captured_utc") = New JValue(SilaOfflineSeal.FormatUtc(t))
                                               Dim jo As New JObject()
                                               jo("offline") = offline
                                               jo("target_ref") = New JValue(targetEntry.Ref)
                                               jo("target_request_id") = New JValue(targetEntry.RequestId)
                                               jo("target_kind") = New JValue(targetEntry.Kind)
                                               jo("reason") = New JValue(reason)
                                               Return VelratoOfflineCanonicalJson.Write(jo)
                                           End Function, Guid.NewGuid().ToString("D"), userNo, branchId, localDate, appVersion, targetSeq)
    End Function

    Private Shared Function ReplaceReason(newRef As String) As String
        ' InvariantCulture formatting. For example, new ref "42-07" is inserted at {0}.
        Return String.Format(CultureInfo.InvariantCulture, ReplaceReasonFormat, newRef)
    End Function

    ''' <summary>
    ''' The deterministic request id of a replacement record: the first 80 bits of
    ''' SHA256("VELRATO-OFFLINE-REPLACE-V1" + prefixed target request id + u64_be(target seq)),
    ''' followed by the low 48 bits of the target seq, formatted as a GUID.
    ''' </summary>
    Public Shared Function ReplacementRequestId(targetRequestId As String, targetSeq As Long) As String
        ' The seq must fit in the 48 bits it is stored in: 1 to 281474976710655, which is 2^48
        ' - 1. A null target id is refused.
        If targetRequestId Is Nothing OrElse targetSeq < 1 OrElse targetSeq > 281474976710655L Then Throw New ArgumentException("replacement id")
        Dim digest As Byte()
        Using ms As New MemoryStream()
            Dim tag As Byte() = Encoding.ASCII.GetBytes("VELRATO-OFFLINE-REPLACE-V1")
            ms.Write(tag, 0, tag.Length)
            ' Length-prefixing the request id keeps the id bytes and the following seq bytes
            ' from running into each other.
            VelratoOfflineCrypto.WritePrefixed(ms, Encoding.UTF8.GetBytes(targetRequestId))
            ms.Write(VelratoOfflineCrypto.UInt64BE(CULng(targetSeq)), 0, 8)
            digest = VelratoOfflineCrypto.Sha256Bytes(ms.ToArray())
        End Using
        Dim b(15) As Byte
        Buffer.BlockCopy(digest, 0, b, 0, 10) ' 80 bits
        ' the last 48 bits carry the original seq itself, so ReplacedSeqOf can recover it
        Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(targetSeq)), 2, b, 10, 6)
        Dim hex As String = VelratoOfflineCrypto.ToHex(b)
        ' The 32 hex digits are split 8-4-4-4-12, so the id has the 36-character shape
        ' ReplacedSeqOf expects.
        Return hex.Substring(0, 8) & "-" & hex.Substring(8, 4) & "-" & hex.Substring(12, 4) & "-" & hex.Substring(16, 4) & "-" & hex.Substring(20, 12)
    End Function

    ''' <summary>
    ''' The original seq carried in the last 48 bits of a replacement request id. Zero when
    ''' the id does not have that shape.
    ''' </summary>
    Public Shared Function ReplacedSeqOf(requestId As String) As Long
        ' Anything that is not 36 characters long yields 0, which is below every valid
        ' FirstSeq.
        If requestId Is Nothing OrElse requestId.Length <> 36 Then Return 0
        Dim s As Long
        ' Characters 24 to 35 are the last group of the 8-4-4-4-12 layout. AllowHexSpecifier
        ' accepts either letter case.
        If Long.TryParse(requestId.Substring(24, 12), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, s) Then Return s
        Return 0
    End Function

    ''' <summary>
    ''' Replaces a pending capture: a new entry of the same kind whose request id is derived
    ''' from the target's, followed by the void entry of the target naming the new entry's
    ''' reference. The payload comes from payloadFor(newSeq, newStamp).
    ''' </summary>
    Public Function Replace(targetSeq As Long, kind As String, payloadFor As Func(Of Long, Date, String), userNo As Integer, branchId As Integer, localDate As String, appVersion As String) As SilaOfflineReplaceResult
        If payloadFor Is Nothing OrElse SilaOfflineSeal.IsControlKind(kind) Then Throw New ArgumentException("replace arguments")
        Dim wrapped As Func(Of Long, Date, String) = Function(s As Long, t As Date) As String
                                                         Dim p As String = payloadFor(s, t)
                                                         If p Is Nothing OrElse Encoding.UTF8.GetByteCount(p) > 2097152 Then Throw New ArgumentException("replace payload")
                                                         Return p
                                                     End Function
        SyncLock _gate
            EnsureUsable()
            If Not SilaOfflineSeal.IsValidLocalDate(localDate) OrElse Not SilaOfflineSeal.IsValidApp(appVersion) Then Throw New ArgumentException("replace arguments")
            ' A replacement left half-finished earlier is completed before this one starts, so
            ' only the newest record can be an unfinished replacement.
            HealIfNeeded()
            Dim result As New SilaOfflineReplaceResult()
            Dim target As SilaOfflineStoredEntry = ReadEntry(targetSeq)
            If target Is Nothing Then
                result.Status = VelratoOfflineReplaceStatus.TargetNotFound
                Return result
            End If
            If SilaOfflineSeal.IsControlKind(target.Entry.Kind) Then
                result.Status = VelratoOfflineReplaceStatus.TargetIsControl
                Return result
            End If
            If target.State.Voided Then
                result.Status = VelratoOfflineReplaceStatus.AlreadyVoided
                Return result
            End If
            ' Only a pending capture can be replaced. A capture that is merely voided-eligible
            ' still goes through CaptureVoid, which does not check the status.
            If target.State.State <> "pending" Then
                result.Status = VelratoOfflineReplaceStatus.NotPending
                Return result
            End If
            If target.Entry.Kind <> kind Then
                result.Status = VelratoOfflineReplaceStatus.KindMismatch
                Return result
            End If
            Try
                ' First append: the new entry; second append: the void entry of the
                ' original. A crash between them is repaired at the next open.
                Dim capture As SilaOfflineCaptureResult = CaptureCore(kind, wrapped, ReplacementRequestId(target.Entry.RequestId, targetSeq), userNo, branchId, localDate, appVersion, 0L)
                Dim voidCapture As SilaOfflineCaptureResult = CaptureVoidOf(target.Entry, targetSeq, ReplaceReason(capture.Entry.Ref), userNo, branchId, localDate, appVersion)
                result.Status = VelratoOfflineReplaceStatus.Ok
                result.Entry = capture.Entry
                result.VoidEntry = voidCapture.Entry
                result.ClockAdjusted = capture.ClockAdjusted OrElse voidCapture.ClockAdjusted
                result.MirrorWritten = capture.MirrorWritten
                ' a void mark still pending is written by the next heal pass
                If _pendingVoidMarks.ContainsKey(targetSeq) Then _healNeeded = True
                Return result
            Catch
                ' a half-finished replacement is completed by the next heal pass
                _healNeeded = True
                Throw
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' The state of the replacement of a target capture: the later entry whose request id
    ''' is the id derived from the target's request id and seq. Nothing when the capture was
    ''' never replaced, or the target is missing, has no summary or is a control entry.
    ''' </summary>
    Public Function FindReplacement(targetSeq As Long) As SilaOfflineStateInfo
        SyncLock _gate
            EnsureUsable()
            Dim states As List(Of SilaOfflineStateInfo) = ListStates()
            Dim target As SilaOfflineStateInfo = states.FirstOrDefault(Function(x As SilaOfflineStateInfo) x.Seq = targetSeq)
            ' A target without a summary or of a control kind is never replaced, so there is
            ' nothing to search for.
            If target Is Nothing OrElse Not target.HasSummary OrElse SilaOfflineSeal.IsControlKind(target.Kind) Then Return Nothing
            Dim targetRequestId As String = ReplacementRequestId(target.RequestId, targetSeq)
            ' Only a later seq can be the replacement, and it is matched by exact request id.
            Return states.FirstOrDefault(Function(x As SilaOfflineStateInfo) x.Seq > targetSeq AndAlso x.RequestId = targetRequestId)
        End SyncLock
    End Function

    ' When a heal is due: catch up docs appended beyond the chain tip, retry pending void
    ' marks, heal the latest void mark and an interrupted replacement. A failure leaves the
    ' heal due for the next call. Caller holds _gate.
    Private Sub HealIfNeeded()
        If _healNeeded Then
            Try
                ' The flag is cleared before the work and set again on failure, or while marks
                ' remain pending, so the next call tries again.
                _healNeeded = False
                CatchUpDocs()
                RetryVoidMarks()
                HealVoidMark()
                HealReplacement()
                ' Marks that are still pending keep the heal due for the next call.
                If _pendingVoidMarks.Count > 0 Then _healNeeded = True
            Catch
                _healNeeded = True
                Throw
            End Try
        End If
    End Sub

    ' Advances the chain tip over valid docs that already exist beyond it, up to the
    ' reserved seq. Caller holds _gate.
    Private Sub CatchUpDocs()
        ' This covers docs that were renamed into place while the in-memory tip did not
        ' advance. It stops at the first missing seq, or at a doc that fails to load (which is
        ' moved to corrupt/). For example, with tip 10, reserved 12 and doc 11 valid, the tip
        ' becomes 11 and 12 is left for FillGaps.
        While _lastSeq < _reserved AndAlso File.Exists(DocPath(_lastSeq + 1))
            Dim e As SilaOfflineEntry = Nothing
            If Not TryLoadDoc(DocPath(_lastSeq + 1), _lastSeq + 1, e) Then Exit While
            _lastSeq = e.Seq
            _lastSeal = e.Seal
            _lastUtc = e.CapturedUtc
        End While
    End Sub

    ' Overlays a pending void mark on a state read, so the mark shows before it is written.
    Private Sub OverlayPendingMark(info As SilaOfflineStateInfo)
        ' The info passed in is changed in place.
        If info Is Nothing OrElse _pendingVoidMarks.Count = 0 Then Return
        Dim by As Long
        If _pendingVoidMarks.TryGetValue(info.Seq, by) Then
            info.Voided = True
            info.VoidedBySeq = by
        End If
    End Sub

    ' Completes a replacement whose void entry is missing: the newest non-gap entry is taken
    ' as the new record; when its request id derives from an older, unvoided, non-control
    ' entry, the void entry of that older one is appended. Caller holds _gate.
    Private Function HealReplacement() As Boolean
        ' The flag is cleared up front. HealIfNeeded sets it again afterwards while void marks
        ' are still pending.
        _healNeeded = False
        If _lastSeq < _device.FirstSeq Then Return False
        Dim i As Long = _lastSeq
        Dim newInfo As SilaOfflineStateInfo = Nothing
        ' Gap markers and seqs without a summary (no readable doc) are skipped. Only the
        ' newest real entry is examined as a possible replacement. For example, with the tip
        ' at 20 being a gap marker and 19 a sale whose request id derives from 12, 19 becomes
        ' the new record.
        While i >= _device.FirstSeq
            Dim s As SilaOfflineStateInfo = ReadState(i)
            If s.HasSummary AndAlso s.Kind <> "desktop.gap" Then
                newInfo = s
                Exit While
            End If
            i -= 1
        End While
        ' A control entry at the top is not a replacement, so there is nothing to heal.
        If newInfo Is Nothing OrElse SilaOfflineSeal.IsControlKind(newInfo.Kind) Then Return False
        ' the new record's request id carries the original seq
        Dim oldSeq As Long = ReplacedSeqOf(newInfo.RequestId)
        ' The original has to be older than the new record and still have its doc.
        If oldSeq < _device.FirstSeq OrElse oldSeq >= i OrElse Not File.Exists(DocPath(oldSeq)) Then Return False
        Dim oldState As SilaOfflineStateInfo = ReadState(oldSeq)
        If Not oldState.HasSummary OrElse SilaOfflineSeal.IsControlKind(oldState.Kind) OrElse oldState.Voided Then Return False
        ' This confirms that the new record really is the replacement of oldSeq. An ordinary
        ' random request id will not match the recomputed one.
        If Not String.Equals(ReplacementRequestId(oldState.RequestId, oldSeq), newInfo.RequestId, StringComparison.Ordinal) Then Return False
        Dim newEntry As SilaOfflineEntry = Nothing
        Dim oldEntry As SilaOfflineEntry = Nothing
        If Not TryLoadDoc(DocPath(i), i, newEntry) OrElse Not TryLoadDoc(DocPath(oldSeq), oldSeq, oldEntry) Then Return False
        ' The void entry reuses the new record's user, branch, local date and app version, so
        ' the completed pair looks as it would have without the crash. It becomes the new tip.
        CaptureVoidOf(oldEntry, oldSeq, ReplaceReason(newEntry.Ref), newEntry.UserNo, newEntry.BranchId, newEntry.LocalDate, newEntry.App)
        Return True
    End Function

    ' Writes the voided/voided_by mark into targetSeq's state; an equal mark is not
    ' rewritten. Caller holds _gate.
    Private Sub MarkVoided(targetSeq As Long, bySeq As Long, pointTemp As String, pointDone As String)
        Dim info As SilaOfflineStateInfo = ReadState(targetSeq)
        ' An identical mark is not rewritten. A mark naming a different voiding seq is
        ' overwritten.
        If info.Voided AndAlso info.VoidedBySeq = bySeq Then Return
        info.Voided = True
        info.VoidedBySeq = bySeq
        WriteState(targetSeq, info, pointTemp, pointDone)
    End Sub

    ' Retry pass over the pending void marks: a success writes the mark and drops the
    ' registration; a failure keeps it for the next retry. Caller holds _gate.
    Private Sub RetryVoidMarks()
        If _pendingVoidMarks.Count = 0 Then Return
        ' The loop runs over a copy, because successful marks are removed from the dictionary
        ' during the pass.
        For Each pending As KeyValuePair(Of Long, Long) In _pendingVoidMarks.ToList()
            Try
                MarkVoided(pending.Key, pending.Value, Nothing, Nothing)
                _pendingVoidMarks.Remove(pending.Key)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                ' still unreachable; the registration stays for the next retry
            End Try
        Next
    End Sub

    ' Full sweep: every desktop.void state file whose target doc exists gets that target's
    ' void mark written. Caller holds _gate.
    Private Sub HealAllVoidMarks()
        For Each st As String In Directory.GetFiles(_stateDir)
            Dim mn As Match = StateName.Match(Path.GetFileName(st))
            If Not mn.Success Then Continue For
            Dim sSeq As Long = Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture)
            Dim info As SilaOfflineStateInfo = ReadState(sSeq)
            ' Only void entries whose target doc still exists get their target marked.
            If info.VoidTargetSeq > 0 AndAlso info.Kind = "desktop.void" AndAlso File.Exists(DocPath(info.VoidTargetSeq)) Then MarkVoided(info.VoidTargetSeq, sSeq, Nothing, Nothing)
        Next
    End Sub

    ' When the latest entry is a void, its target's void mark is written (again).
    Private Sub HealVoidMark()
        If _lastSeq >= _device.FirstSeq Then
            Dim info As SilaOfflineStateInfo = ReadState(_lastSeq)
            ' This covers a crash between a void entry's doc and its target's mark, when that
            ' void is the newest entry.
            If info.VoidTargetSeq > 0 AndAlso info.Kind = "desktop.void" AndAlso File.Exists(DocPath(info.VoidTargetSeq)) Then MarkVoided(info.VoidTargetSeq, _lastSeq, Nothing, Nothing)
        End If
    End Sub

    Private Shared Function StateFor(e As SilaOfflineEntry) As SilaOfflineStateInfo
        ' OwnerApproved is read from the payload text. Status fields keep their defaults.
        Dim info As New SilaOfflineStateInfo() With {.Seq = e.Seq, .HasSummary = True, .Kind = e.Kind, .Ref = e.Ref, .Device = e.Device, .UserNo = e.UserNo, .BranchId = e.BranchId, .CapturedUtc = e.CapturedUtc, .LocalDate = e.LocalDate, .RequestId = e.RequestId, .OwnerApproved = OwnerApprovedOf(e.Payload)}
        If e.Kind = "desktop.void" Then
            Try
                Dim po As JObject = JObject.Parse(e.Payload)
                Dim tr As String = po.Value(Of String)("target_ref")
                Dim dash As Integer = tr.IndexOf("-"c)
                Dim ts As Long
                ' target_ref has the form seq-device, so "12-07" gives 12. NumberStyles.None
                ' rejects signs and spaces. An unparseable ref leaves VoidTargetSeq at 0,
                ' which every heal skips.
                If dash > 0 AndAlso Long.TryParse(tr.Substring(0, dash), NumberStyles.None, CultureInfo.InvariantCulture, ts) Then info.VoidTargetSeq = ts
            Catch ex As Exception When TypeOf ex Is Newtonsoft.Json.JsonException OrElse TypeOf ex Is NullReferenceException
                info.VoidTargetSeq = 0
            End Try
        End If
        Return info
    End Function

    ''' <summary>
    ''' Whether a capture payload carries the owner's approval: true only when the raw payload
    ''' text contains "approve":true.
    ''' </summary>
    Friend Shared Function OwnerApprovedOf(payload As String) As Boolean
        ' This is a substring test on the raw text: only the exact spelling "approve":true,
        ' with no space after the colon, counts as approved.
        Return payload IsNot Nothing AndAlso payload.IndexOf("""approve"":true", StringComparison.Ordinal) >= 0
    End Function

    ''' <summary>
    ''' The JSON of a state file; the entry summary fields are written only when the state
    ''' carries a summary.
    ''' </summary>
    Private Shared Function StateJson(info As SilaOfflineStateInfo, updated As Date) As JObject
        Dim jo As New JObject()
        jo("v") = New JValue(1L)
        jo("state") = New JValue(info.State)
        jo("result_code") = New JValue(info.ResultCode)
        jo("official_no") = New JValue(info.OfficialNo)
        jo("attempts") = New JValue(CLng(info.Attempts))
        jo("mirror") = New JValue(info.MirrorWritten)
        jo("updated_utc") = New JValue(SilaOfflineSeal.FormatUtc(updated))
        ' The summary fields are written only for states that carry one.
        If info.HasSummary Then
            jo("kind") = New JValue(info.Kind)
            jo("ref") = New JValue(info.Ref)
            jo("device") = New JValue(info.Device)
            jo("user_no") = New JValue(CLng(info.UserNo))
            jo("branch_id") = New JValue(CLng(info.BranchId))
            jo("captured_utc") = New JValue(SilaOfflineSeal.FormatUtc(info.CapturedUtc))
            jo("local_date") = New JValue(info.LocalDate)
            jo("request_id") = New JValue(info.RequestId)
            jo("voided") = New JValue(info.Voided)
            jo("voided_by") = New JValue(info.VoidedBySeq)
            jo("void_target") = New JValue(info.VoidTargetSeq)
            jo("owner_approved") = New JValue(info.OwnerApproved)
        End If
        Return jo
    End Function

    Private Sub WriteState(seq As Long, info As SilaOfflineStateInfo, pointTemp As String, pointDone As String)
        Dim jo As JObject = StateJson(info, _clock())
        ' A state file is replaced in place. Its updated_utc is the time of this write.
        WriteAtomic(StatePath(seq), Seal(Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(jo))), False, pointTemp, pointDone)
    End Sub

    Private Shared Function ParseTime(text As String) As Date
        Dim d As Date
        ' Only the whole-second form yyyy-MM-ddTHH:mm:ssZ is read. Anything else becomes
        ' Date.MinValue rather than an error.
        If Date.TryParseExact(text, "yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, d) Then Return d
        Return Date.MinValue
    End Function

    Private Shared Function ParseState(seq As Long, text As String) As SilaOfflineStateInfo
        Return ParseStateObject(seq, LoadObject(text))
    End Function

    Private Shared Function ParseStateObject(seq As Long, jo As JObject) As SilaOfflineStateInfo
        Dim info As New SilaOfflineStateInfo() With {.Seq = seq, .State = jo.Value(Of String)("state"), .ResultCode = jo.Value(Of String)("result_code"), .OfficialNo = jo.Value(Of String)("official_no"), .Attempts = CInt(jo.Value(Of Long)("attempts")), .MirrorWritten = jo.Value(Of Boolean)("mirror"), .UpdatedUtc = ParseTime(jo.Value(Of String)("updated_utc"))}
        ' The status has to be a known state, and result_code and official_no have to be
        ' present, even if empty. A missing key reads as Nothing and is rejected.
        If Not SilaOfflineStates.IsValid(info.State) OrElse info.ResultCode Is Nothing OrElse info.OfficialNo Is Nothing Then Throw New InvalidDataException("state")
        ' The presence of "kind" decides whether the file carries a summary. Once it does,
        ' kind, ref and request_id are required.
        If jo("kind") IsNot Nothing Then
            info.HasSummary = True
            info.Kind = jo.Value(Of String)("kind")
            info.Ref = jo.Value(Of String)("ref")
            info.Device = jo.Value(Of String)("device")
            info.UserNo = CInt(jo.Value(Of Long)("user_no"))
            info.BranchId = CInt(jo.Value(Of Long)("branch_id"))
            info.CapturedUtc = ParseTime(jo.Value(Of String)("captured_utc"))
            info.LocalDate = jo.Value(Of String)("local_date")
            info.RequestId = jo.Value(Of String)("request_id")
            info.Voided = jo.Value(Of Boolean)("voided")
            info.VoidedBySeq = jo.Value(Of Long)("voided_by")
            info.VoidTargetSeq = jo.Value(Of Long)("void_target")
            info.OwnerApproved = jo.Value(Of Boolean)("owner_approved")
            If info.Kind Is Nothing OrElse info.Ref Is Nothing OrElse info.RequestId Is Nothing Then Throw New InvalidDataException("state")
        End If
        Return info
    End Function

    ''' <summary>
    ''' The state of a capture by its seq; a missing or unreadable state file is rebuilt from
    ''' its doc first.
    ''' </summary>
    Public Function GetState(seq As Long) As SilaOfflineStateInfo
        SyncLock _gate
            EnsureUsable()
            Return ReadState(seq)
        End SyncLock
    End Function

    Private Function ReadState(seq As Long) As SilaOfflineStateInfo
        Dim statePathText As String = StatePath(seq)
        Dim info As SilaOfflineStateInfo = Nothing
        ' The state file is read first. A file that parses but carries no summary falls
        ' through, to be rebuilt with its status fields kept.
        If File.Exists(statePathText) Then
            Dim raw As Byte() = File.ReadAllBytes(statePathText)
            Try
                info = ParseState(seq, StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(raw)))
                If info.HasSummary Then Return info
            Catch ex As Exception When Not TypeOf ex Is IOException
                MoveToCorrupt(statePathText)
            End Try
        End If
        ' A state file is derived data: rebuilt from a valid doc, keeping any status fields
        ' already read. Without a valid doc the read state (or an empty one) is returned.
        Dim doc As SilaOfflineEntry = Nothing
        ' The summary always comes from the doc. Status fields survive only from a state that
        ' parsed; a state moved to corrupt/ is rebuilt with default status.
        If File.Exists(DocPath(seq)) AndAlso TryLoadDoc(DocPath(seq), seq, doc) Then
            Dim rebuilt As SilaOfflineStateInfo = StateFor(doc)
            If info IsNot Nothing Then
                rebuilt.State = info.State
                rebuilt.ResultCode = info.ResultCode
                rebuilt.OfficialNo = info.OfficialNo
                rebuilt.Attempts = info.Attempts
                rebuilt.MirrorWritten = info.MirrorWritten
            End If
            WriteState(seq, rebuilt, Nothing, Nothing)
            ' Only a state that was missing or unreadable counts as rebuilt. Refreshing a
            ' summary-less state does not.
            If info Is Nothing Then _statesRebuilt += 1
            Return rebuilt
        End If
        ' Without a valid doc, the result has no summary: either the read state or an empty
        ' info holding only the seq.
        Return If(info IsNot Nothing, info, New SilaOfflineStateInfo() With {.Seq = seq})
    End Function

    ''' <summary>
    ''' One info per capture with a summary, ascending by seq. A summary cache keyed by file
    ''' length and write time speeds this up; the state files remain the authority.
    ''' </summary>
    Public Function ListStates() As List(Of SilaOfflineStateInfo)
        SyncLock _gate
            EnsureUsable()
            HealIfNeeded()
            Dim cache As Dictionary(Of Long, SummaryCacheItem) = LoadSummaryCache()
            Dim files As New Dictionary(Of Long, FileInfo)()
            For Each f As FileInfo In New DirectoryInfo(_stateDir).GetFiles("*.st")
                Dim mn As Match = StateName.Match(f.Name)
                If mn.Success AndAlso mn.Groups(2).Value = _device.DeviceCode Then
                    files(Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture)) = f
                End If
            Next
            ' Docs whose state file is missing are added too, so ReadState rebuilds their
            ' state in this pass.
            Dim seqs As New SortedSet(Of Long)(files.Keys)
            For Each f As String In Directory.GetFiles(_docsDir)
                Dim mn As Match = DocName.Match(Path.GetFileName(f))
                If mn.Success AndAlso mn.Groups(2).Value = _device.DeviceCode Then seqs.Add(Long.Parse(mn.Groups(1).Value, CultureInfo.InvariantCulture))
            Next

            Dim result As New List(Of SilaOfflineStateInfo)(seqs.Count)
            Dim nextItems As New List(Of SummaryCacheItem)(seqs.Count)
            Dim cacheStale As Boolean = cache Is Nothing
            Dim reused As Integer = 0
            For Each seq As Long In seqs
                Dim stateFile As FileInfo = Nothing
                Dim hit As SummaryCacheItem = Nothing
                ' A cached summary is reused only while the state file's length and last write
                ' time are both unchanged. Anything else is read from disk through ReadState,
                ' which may rebuild it.
                If files.TryGetValue(seq, stateFile) AndAlso cache IsNot Nothing AndAlso cache.TryGetValue(seq, hit) AndAlso hit.Length = stateFile.Length AndAlso hit.Ticks = stateFile.LastWriteTimeUtc.Ticks Then
                    result.Add(hit.Info)
                    nextItems.Add(hit)
                    reused += 1
                    Continue For
                End If
                cacheStale = True
                Dim info As SilaOfflineStateInfo = ReadState(seq)
                If info.HasSummary Then
                    Dim current As New FileInfo(StatePath(seq))
                    result.Add(info)
                    If current.Exists Then nextItems.Add(New SummaryCacheItem() With {.Info = info, .Length = current.Length, .Ticks = current.LastWriteTimeUtc.Ticks})
                End If
            Next
            ' A cache holding seqs that were not reused, for example seqs whose files are
            ' gone, is rewritten even when every listed item was a hit.
            If cache IsNot Nothing AndAlso cache.Count <> reused Then cacheStale = True
            If cacheStale Then WriteSummaryCache(nextItems)
            ' Pending marks are overlaid only after the cache is written, so a mark not yet on
            ' disk never enters the cache file.
            If _pendingVoidMarks.Count > 0 Then
                For Each listed As SilaOfflineStateInfo In result
                    OverlayPendingMark(listed)
                Next
            End If
            Return result
        End SyncLock
    End Function

    Private Function LoadSummaryCache() As Dictionary(Of Long, SummaryCacheItem)
        Dim cachePath As String = Path.Combine(_dir, "summary.cache")
        If Not File.Exists(cachePath) Then Return Nothing
        Try
            Dim jo As JObject = LoadObject(StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(cachePath))))
            ' A cache of another version or another device is ignored, and the list is rebuilt
            ' from the state files.
            If jo.Value(Of Long)("v") <> 1 OrElse jo.Value(Of String)("device") <> _device.DeviceCode Then Return Nothing
            Dim result As New Dictionary(Of Long, SummaryCacheItem)()
            For Each entry As JObject In DirectCast(jo("items"), JArray)
                Dim seq As Long = entry.Value(Of Long)("seq")
                Dim info As SilaOfflineStateInfo = ParseStateObject(seq, entry)
                ' One cached item without a summary discards the whole cache.
                If Not info.HasSummary Then Return Nothing
                result(seq) = New SummaryCacheItem() With {.Info = info, .Length = entry.Value(Of Long)("len"), .Ticks = entry.Value(Of Long)("ticks")}
            Next
            Return result
        Catch ex As Exception When Not TypeOf ex Is System.OutOfMemoryException
            Return Nothing
        End Try
    End Function

    Private Sub WriteSummaryCache(items As List(Of SummaryCacheItem))
        Try
            Dim arr As New JArray()
            For Each item As SummaryCacheItem In items
                ' The cached copy keeps each state's own updated time, not the time the cache
                ' was written.
                Dim jo As JObject = StateJson(item.Info, item.Info.UpdatedUtc)
                jo("seq") = New JValue(item.Info.Seq)
                jo("len") = New JValue(item.Length)
                jo("ticks") = New JValue(item.Ticks)
                arr.Add(jo)
            Next
            Dim root As New JObject()
            root("v") = New JValue(1L)
            root("device") = New JValue(_device.DeviceCode)
            root("items") = arr
            WriteAtomic(Path.Combine(_dir, "summary.cache"), Seal(Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(root))), False, Nothing, Nothing)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            ' A cache failure leaves state files and docs intact; the next list rebuilds it.
        End Try
    End Sub

    Private NotInheritable Class SummaryCacheItem
        Public Info As SilaOfflineStateInfo
        Public Length As Long
        Public Ticks As Long
    End Class

    ''' <summary>Every pending valid entry joined with its state, ascending by seq.</summary>
    Public Iterator Function Pending() As IEnumerable(Of SilaOfflineStoredEntry)
        ' No lock is held across yields. ListStates and ReadEntry each take _gate on their
        ' own.
        For Each info As SilaOfflineStateInfo In ListStates()
            ' The listed status may be cached. Each entry is read again, and its status
            ' checked again, before it is yielded.
            If info.State <> "pending" Then Continue For
            Dim stored As SilaOfflineStoredEntry = ReadEntry(info.Seq)
            If stored Is Nothing OrElse stored.State.State <> "pending" Then Continue For
            Yield stored
        Next
    End Function

    ''' <summary>One entry of the store by its seq, joined with its state.</summary>
    Public Function ReadEntry(seq As Long) As SilaOfflineStoredEntry
        SyncLock _gate
            EnsureUsable()
            ' A seq below 1 or without a doc reads as absent. An invalid doc is quarantined
            ' and also reads as absent.
            If seq < 1 OrElse Not File.Exists(DocPath(seq)) Then Return Nothing
            Dim e As SilaOfflineEntry = Nothing
            If Not TryLoadDoc(DocPath(seq), seq, e) Then Return Nothing
            ' the stored state with any pending void mark overlaid
            Dim info As SilaOfflineStateInfo = ReadState(seq)
            OverlayPendingMark(info)
            Return New SilaOfflineStoredEntry() With {.Entry = e, .State = info}
        End SyncLock
    End Function

    ''' <summary>
    ''' Updates the status of a capture in its protected state file; the capture doc is never
    ''' touched. A missing state file is rebuilt from the doc first.
    ''' </summary>
    Public Sub SetState(seq As Long, state As String, resultCode As String, officialNo As String, attempts As Integer)
        SyncLock _gate
            EnsureUsable()
            ' The result code allows 0 to 64 letters, digits, underscores, dots and hyphens.
            ' The official number allows up to 100 characters with no control characters.
            ' Nothing counts as empty.
            If Not SilaOfflineStates.IsValid(state) OrElse attempts < 0 OrElse Not SafeText.IsMatch(If(resultCode, String.Empty)) OrElse Not OfficialNoText.IsMatch(If(officialNo, String.Empty)) Then Throw New ArgumentException("state arguments")
            If Not File.Exists(DocPath(seq)) Then Throw New ArgumentException("no such entry")
            ' ReadState keeps the summary and void mark, so only the four status fields
            ' change.
            Dim info As SilaOfflineStateInfo = ReadState(seq)
            info.State = state
            info.ResultCode = If(resultCode, String.Empty)
            info.OfficialNo = If(officialNo, String.Empty)
            info.Attempts = attempts
            WriteState(seq, info, "setstate.temp", "setstate.replaced")
        End SyncLock
    End Sub

    ''' <summary>Allowed characters and length of a result code and of an official number.</summary>
    Private Shared ReadOnly SafeText As Regex = New Regex("^[0-9A-Za-z_.\-]{0,64}$", RegexOptions.CultureInvariant)
    Private Shared ReadOnly OfficialNoText As Regex = New Regex("^[^\x00-\x1F\x7F]{0,100}$", RegexOptions.CultureInvariant)
    Private Shared ReadOnly StrictUtf8 As New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True)

    ''' <summary>
    ''' Writes a protected non-document file (a snapshot or the offline login cache): sealed
    ''' and written atomically like the documents.
    ''' </summary>
    Public Sub WriteProtected(name As String, data As Byte())
        SyncLock _gate
            EnsureUsable()
            ' The name rule allows only snapshot/ or login/ followed by a base name without
            ' dots or separators and a .snap or .vrf extension, so the path stays under the
            ' store folder. For example, snapshot/branches.snap.
            If name Is Nothing OrElse Not ProtectedNameRule.IsMatch(name) OrElse data Is Nothing Then Throw New ArgumentException("protected file name")
            Dim fullPath As String = Path.Combine(_dir, name.Replace("/"c, "\"c))
            Directory.CreateDirectory(Path.GetDirectoryName(fullPath))
            WriteAtomic(fullPath, Seal(data), False, Nothing, Nothing)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads a file written by WriteProtected: Nothing when none exists; a file that does
    ''' not open is moved to corrupt/ and read as absent.
    ''' </summary>
    Public Function ReadProtected(name As String) As Byte()
        SyncLock _gate
            EnsureUsable()
            If name Is Nothing OrElse Not ProtectedNameRule.IsMatch(name) Then Throw New ArgumentException("protected file name")
            Dim fullPath As String = Path.Combine(_dir, name.Replace("/"c, "\"c))
            If Not File.Exists(fullPath) Then Return Nothing
            Dim raw As Byte() = File.ReadAllBytes(fullPath)
            Try
                ' Only a decryption failure moves the file to corrupt/. I/O errors propagate
                ' to the caller.
                Return VelratoOfflineCrypto.Unprotect(raw)
            Catch ex As VelratoOfflineCryptoException
                MoveToCorrupt(fullPath)
                Return Nothing
            End Try
        End SyncLock
    End Function

    Private Function BuildFile(entries As IEnumerable(Of SilaOfflineEntry)) As Byte()
        Dim dev As DeviceData = EnsureUsable()
        Dim arr As New JArray()
        For Each e As SilaOfflineEntry In entries
            arr.Add(e.ToJObject())
        Next
        Dim root As New JObject()
        root("v") = New JValue(1L)
        root("device") = New JValue(dev.DeviceCode)
        root("entries") = arr
        Dim encrypted As Byte() = VelratoOfflineCrypto.EncryptFor(dev.CompanyPublic, Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(root)))
        ' The signature covers the ciphertext, so a receiver can check the device signature
        ' before decrypting anything.
        Dim sig As Byte() = VelratoOfflineCrypto.Sign(encrypted, dev.SignPrivate)
        Using ms As New MemoryStream()
            ' Bundle layout: four header bytes, the ciphertext length as a big-endian u32, the
            ' ciphertext, the signature length as a big-endian u16, then the signature. For
            ' example, 1000 ciphertext bytes and a 64-byte signature give 4 + 4 + 1000 + 2 +
            ' 64 = 1074 bytes.
            ms.Write(New Byte() {&H53, &H4F, &H46, 1}, 0, 4)
            Dim lb As Byte() = VelratoOfflineCrypto.UInt32BE(CUInt(encrypted.Length))
            ms.Write(lb, 0, 4)
            ms.Write(encrypted, 0, encrypted.Length)
            ' Only the low 16 bits of the signature length are stored, so signatures have to
            ' stay below 65536 bytes.
            ms.WriteByte(CByte((sig.Length >> 8) And &HFF))
            ms.WriteByte(CByte(sig.Length And &HFF))
            ms.Write(sig, 0, sig.Length)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>Builds a signed, encrypted .sof bundle of the given entries.</summary>
    Public Function Export(entries As IEnumerable(Of SilaOfflineEntry)) As Byte()
        SyncLock _gate
            If entries Is Nothing Then Throw New ArgumentException("entries")
            Return BuildFile(entries)
        End SyncLock
    End Function

    Private Function MirrorPath(entry As SilaOfflineEntry) As String
        Return Path.Combine(MirrorFolder, entry.Seq.ToString(CultureInfo.InvariantCulture) & "-" & entry.Device & ".sof")
    End Function

    ' Writes the .sof copy of one entry into the mirror folder. False when no mirror is
    ' configured, the folder does not exist, or the write fails for any reason.
    Private Function TryWriteMirror(entry As SilaOfflineEntry) As Boolean
        Dim folder As String = MirrorFolder
        If String.IsNullOrWhiteSpace(folder) Then Return False
        Try
            ' The mirror folder is never created here. A folder that does not exist means no
            ' copy, and any exception means False.
            If Not Directory.Exists(folder) Then Return False
            ' The target is outside the store root, so WriteAtomic does not copy it again to
            ' the file mirrors.
            WriteAtomic(MirrorPath(entry), BuildFile(New SilaOfflineEntry() {entry}), False, Nothing, Nothing)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A retry pass over the mirror: every entry whose mirror copy is still missing is
    ''' written now and its state file updated. Returns the number written; 0 when the mirror
    ''' folder is not configured or does not exist.
    ''' </summary>
    Public Function FlushMirror() As Integer
        SyncLock _gate
            EnsureUsable()
            If String.IsNullOrWhiteSpace(MirrorFolder) OrElse Not Directory.Exists(MirrorFolder) Then Return 0
            Dim done As Integer = 0
            For Each info As SilaOfflineStateInfo In ListStates()
                ' Entries whose state already records a mirror copy are skipped. Each new copy
                ' is recorded in that entry's state file.
                If info.MirrorWritten Then Continue For
                Dim stored As SilaOfflineStoredEntry = ReadEntry(info.Seq)
                If stored IsNot Nothing AndAlso TryWriteMirror(stored.Entry) Then
                    info.MirrorWritten = True
                    WriteState(info.Seq, info, Nothing, Nothing)
                    done += 1
                End If
            Next
            Return done
        End SyncLock
    End Function

    ''' <summary>
    ''' Unwraps an exported .sof bundle with the company's private key: the signature is
    ''' checked first, then every entry of the bundle gets its full seal check. Any single
    ''' failure yields a status naming the problem and no entries.
    ''' </summary>
    Public Shared Function ReadEnvelope(fileBytes As Byte(), companyPrivateKey As String, devicePublicKey As String) As SilaOfflineEnvelopeResult
        Dim result As New SilaOfflineEnvelopeResult()
        ' 10 bytes is the smallest possible header: 4 marker bytes, 4 length bytes and 2
        ' signature-length bytes.
        If fileBytes Is Nothing OrElse fileBytes.Length < 10 OrElse fileBytes(0) <> &H53 OrElse fileBytes(1) <> &H4F OrElse fileBytes(2) <> &H46 OrElse fileBytes(3) <> 1 Then
            result.Status = VelratoOfflineEnvelopeStatus.BadFormat
            Return result
        End If
        ' Kept as Long so that 8 + encLen cannot overflow for lengths near the u32 maximum.
        ' After the bounds check, the CInt conversions below are in range.
        Dim encLen As Long = VelratoOfflineCrypto.ReadUInt32BE(fileBytes, 4)
        If encLen <= 0 OrElse 8 + encLen + 2 > fileBytes.Length Then
            result.Status = VelratoOfflineEnvelopeStatus.BadFormat
            Return result
        End If
        Dim sigOffset As Integer = CInt(8 + encLen)
        Dim sigLen As Integer = (CInt(fileBytes(sigOffset)) << 8) Or CInt(fileBytes(sigOffset + 1))
        ' The signature has to end exactly at the end of the file, so trailing bytes are
        ' rejected. In the 1074-byte example, encLen 1000 puts the signature length at offset
        ' 1008, and 1008 + 2 + 64 = 1074.
        If sigLen <= 0 OrElse sigOffset + 2 + sigLen <> fileBytes.Length Then
            result.Status = VelratoOfflineEnvelopeStatus.BadFormat
            Return result
        End If
        Dim encrypted As Byte() = New Byte(CInt(encLen) - 1) {}
        Buffer.BlockCopy(fileBytes, 8, encrypted, 0, CInt(encLen))
        Dim sig As Byte() = New Byte(sigLen - 1) {}
        Buffer.BlockCopy(fileBytes, sigOffset + 2, sig, 0, sigLen)
        ' The signature is checked before the company key is used to decrypt.
        If Not VelratoOfflineCrypto.Verify(encrypted, sig, devicePublicKey) Then
            result.Status = VelratoOfflineEnvelopeStatus.BadSignature
            Return result
        End If
        Dim plain As Byte() = Nothing
        If Not VelratoOfflineCrypto.TryDecryptWith(companyPrivateKey, encrypted, plain) Then
            result.Status = VelratoOfflineEnvelopeStatus.BadEnvelope
            Return result
        End If
        Try
            Dim jo As JObject = LoadObject(StrictUtf8.GetString(plain))
            Dim arr As JArray = TryCast(jo("entries"), JArray)
            Dim dev As String = jo.Value(Of String)("device")
            If arr Is Nothing OrElse jo.Value(Of Long)("v") <> 1 OrElse Not SilaOfflineSeal.IsValidDeviceCode(dev) Then
                result.Status = VelratoOfflineEnvelopeStatus.BadEntry
                Return result
            End If
            ' Each entry is re-serialised canonically, parsed, tied to the bundle's device
            ' code and seal-checked on its own. One failure empties the result.
            For Each tok As JToken In arr
                Dim e As SilaOfflineEntry = Nothing
                Dim problem As String = String.Empty
                If Not SilaOfflineSeal.TryParse(VelratoOfflineCanonicalJson.Write(tok), e, problem) OrElse e.Device <> dev OrElse Not SilaOfflineSeal.VerifyEntry(e, devicePublicKey).Ok Then
                    result.Entries.Clear()
                    result.Status = VelratoOfflineEnvelopeStatus.BadEntry
                    Return result
                End If
                result.Entries.Add(e)
            Next
        Catch ex As Exception
            result.Entries.Clear()
            result.Status = VelratoOfflineEnvelopeStatus.BadEntry
            Return result
        End Try
        result.Status = VelratoOfflineEnvelopeStatus.Ok
        Return result
    End Function

    ''' <summary>
    ''' Closes the instance and releases the store mutex. Pending void marks are not flushed;
    ''' the open-time heal writes the mark of the latest void again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock _gate
            ' A second Dispose does nothing. Afterwards every public operation fails in
            ' EnsureUsable, and nothing on disk is removed.
            If _disposed Then Return
            _disposed = True
            If _holder IsNot Nothing Then _holder.Dispose()
            _holder = Nothing
        End SyncLock
    End Sub

    Private NotInheritable Class DeviceData
        Public DeviceKey As String
        Public DeviceCode As String
        Public Machine As String
        Public SignPublic As String
        Public SignPrivate As String
        Public CompanyPublic As String
        Public ProvisionedUtc As String
        Public FirstSeq As Long
    End Class
End Class
