' Finds each company's store folder on this machine and opens the store. It also moves stores out
' of the legacy per-company layout into a shared per-machine root, and keeps the store files
' copied to a local mirror folder and, when one is chosen and connected, to a second disk.
' TryOpen, FolderFor and HasProvisionedStore each call EnsureMigrated first, because the mirror
' logic only looks under Root(). EnsureMirror then heals the main store from the mirrors and
' pushes the main store back out to them. Process-wide caches guarded by MirrorGate remember
' verified stores, disk presence and retry back-off. Note files in NoteFolder carry full-check
' stamps, watermarks and restore, gap and health messages between processes.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' تخزين الفرع الطرفي على الجهاز: مجلد واحد لكل جهاز في جذر مشترك، مشفّر بمفتاح الجهاز، ومخزن
''' واحد لكل شركة داخله. هذه الوحدة مسؤولة عن الجذر والنقل من التخطيط القديم؛ وكل فتح لمخزن
''' الشركة يمر من هنا.
''' </summary>
Public NotInheritable Class VelratoBranchMachineStore

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' مسار جذر مخزن الأجهزة. للاختبارات فقط: فارغ في التشغيل العادي.
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Property RootOverride As String

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' جذر التخطيط القديم المستخدم للترحيل. للاختبارات فقط: فارغ في التشغيل العادي.
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Property LegacyRootOverride As String


    ' اللاحقة التي يأخذها مجلد التخطيط القديم بعد نجاح نقله إلى مخزن الجهاز. لا يُحذف المجلد
    ' القديم مطلقاً: ما بقي داخله قابل للاستعادة يدوياً.
    Public Const MovedSuffix As String = ".moved-to-machine"


    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' المجلد الأساسي للفرع الطرفي. للاختبارات فقط: فارغ في التشغيل العادي.
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Property BaseFolderOverride As String

    ''' <summary>
    ''' Every member is Shared, so the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' المجلد الأساسي للفرع الطرفي
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Function BaseFolder() As String
        ' The override wins whenever it holds non-whitespace text; a blank override counts as
        ' unset.
        If Not String.IsNullOrWhiteSpace(BaseFolderOverride) Then Return BaseFolderOverride
        ' CommonApplicationData is machine-wide rather than per user profile, which is what lets
        ' one store folder serve every local account.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            "Velrato Technology", "TelvaBex", "Branch")
    End Function

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' جذر جميع مخازن الأجهزة: مجلد واحد لكل جهاز داخله
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Function Root() As String
        If Not String.IsNullOrWhiteSpace(RootOverride) Then Return RootOverride
        ' RootOverride replaces the whole root, not just the "Offline" subfolder, and NoteFolder
        ' also reads it.
        Return Path.Combine(BaseFolder(), "Offline")
    End Function

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' جذر التخطيط القديم الذي كانت تُخزَّن فيه مخازن الشركات مباشرةً
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Function LegacyRoot() As String
        If Not String.IsNullOrWhiteSpace(LegacyRootOverride) Then Return LegacyRootOverride
        ' When not overridden, the legacy location is whatever VelratoOfflineStore.DefaultRoot
        ' returns; only the per-company subfolders under it are ever moved.
        Return VelratoOfflineStore.DefaultRoot()
    End Function


    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' إنشاء المجلد إن لم يوجد وجعله قابلاً للكتابة لمستخدمي الجهاز المحليين.
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Sub EnsureSharedFolder(folder As String)
        ' Only a folder this call creates gets the extra access rule; an existing folder returns
        ' here with its permissions unchanged.
        If Directory.Exists(folder) Then Return
        Directory.CreateDirectory(folder)
        Try
            ' Grants the built-in Users group Modify, inherited by subfolders and files, so
            ' processes running under any local account can write the store and note files.
            Dim ds = Directory.GetAccessControl(folder)
            Dim inherit = Security.AccessControl.InheritanceFlags.ContainerInherit Or
                          Security.AccessControl.InheritanceFlags.ObjectInherit
            ds.AddAccessRule(New Security.AccessControl.FileSystemAccessRule(
                New Security.Principal.SecurityIdentifier(Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing),
                Security.AccessControl.FileSystemRights.Modify, inherit, Security.AccessControl.PropagationFlags.None,
                Security.AccessControl.AccessControlType.Allow))
            Directory.SetAccessControl(folder, ds)
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                               TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is IO.IOException
            ' تعذرت تهيئة الصلاحيات. يبقى المجلد ضمن إتاحة المجلد الأب.
        End Try
    End Sub

    ''' <summary>
    ''' ينشئ الجذر ويضمن أنه مُشارك، ويرجع مساره
    ''' </summary>
    Private Shared Function EnsureRoot() As String
        Dim rootPath = Root()
        ' Cheap on repeat calls, since EnsureSharedFolder returns at once when the folder already
        ' exists.
        EnsureSharedFolder(rootPath)
        Return rootPath
    End Function

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' مجلد مخزن شركة بعينها على هذا الجهاز. فإن تعذر نقله من التخطيط القديم يُرجع مجلد
    ''' التخطيط القديم.
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Function FolderFor(storeKey As String) As String
        ' Only a "failed" migration falls back to the legacy folder, so existing data stays
        ' reachable; "none", "already" and "moved" all resolve under the machine root.
        If EnsureMigrated(storeKey) = "failed" Then Return Path.Combine(LegacyRoot(), storeKey)
        Return Path.Combine(EnsureRoot(), storeKey)
    End Function

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' هل المخزن موجود في أي من التخطيطين؟ على الجهاز وليس مرتبطاً بحساب مستخدم
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Function KeyExists(storeKey As String) As Boolean
        Try
            ' A read-only probe of both layouts that neither migrates nor creates anything; any
            ' exception, such as invalid path characters in the key, reads as absent.
            Return Directory.Exists(Path.Combine(Root(), storeKey)) OrElse
                   Directory.Exists(Path.Combine(LegacyRoot(), storeKey))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' هل لهذا المخزن هوية جهاز موجودة على القرص؟
    ''' </summary>
    Public Shared Function HasProvisionedStore(storeKey As String) As Boolean
        ' These are the same two preconditions TryOpen enforces, so this check never reports a
        ' store TryOpen would reject for lack of a key or machine hash.
        If String.IsNullOrEmpty(storeKey) OrElse String.IsNullOrEmpty(SilaOfflineDesk.MachineHash()) Then Return False
        Try
            ' A legacy store is moved first and then judged at its new location; if the move
            ' fails, the answer is False even when the legacy folder holds device.dat.
            If EnsureMigrated(storeKey) = "failed" Then Return False
            Dim idFile = Path.Combine(Root(), storeKey, "device.dat")
            ' إن غاب ملف الهوية يُحاول استرجاعه من النسخة الثانية.
            If Not File.Exists(idFile) Then EnsureMirror(storeKey)
            ' EnsureMirror can copy device.dat in from a provisioned mirror when the main folder
            ' lacks it, so this second check may succeed where the first failed.
            Return File.Exists(idFile)
        Catch
            Return False
        End Try
    End Function

    '''-------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' فتح مخزن شركة بعينها على هذا الجهاز.
    ''' </summary>
    '''-------------------------------------------------------------------------------------------------------------
    Public Shared Function TryOpen(storeKey As String, ByRef reason As String,
                                   requireProvisioned As Boolean) As VelratoOfflineStore
        ' The reason on failure is one of "no-company", "machine", "move-failed", "folder", the
        ' open status name or "not-provisioned"; it stays empty when a store is returned.
        reason = String.Empty
        If String.IsNullOrEmpty(storeKey) Then
            reason = "no-company"
            Return Nothing
        End If
        Dim machine = SilaOfflineDesk.MachineHash()
        If String.IsNullOrEmpty(machine) Then
            reason = "machine"
            Return Nothing
        End If
        Dim rootPath As String
        Try
            ' Unlike FolderFor, opening does not fall back to the legacy folder; a failed move
            ' refuses the open outright.
            If EnsureMigrated(storeKey) = "failed" Then
                reason = "move-failed"
                Return Nothing
            End If
            rootPath = EnsureRoot()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            reason = "folder"
            Return Nothing
        End Try
        ' قبل الفتح: تُكمَل النسخة الثانية ويُسترجع منها ما فات المخزن.
        EnsureMirror(storeKey)
        ' Index 0 is the local mirror, or the override folder under tests; a second entry exists
        ' only while the chosen disk is connected and resolves to a different folder.
        Dim mirrors = MirrorFolders(storeKey)
        ' إن كان المخزن مقفلاً وعليه شفاء جارٍ يُعاد الفتح بعد ثانية، ست مرات على الأكثر.
        Dim res As SilaOfflineOpenResult = Nothing
        ' A retry happens only when the store is InUse and the heal.running marker that
        ' EnsureMirror writes is present. Each Open is given a MutexWaitMs of 3000, and there is
        ' one second of sleep after each such attempt. Any other status ends the loop at once.
        For attempt As Integer = 1 To 6
            res = VelratoOfflineStore.Open(rootPath, storeKey, machine, Function() DateTime.UtcNow,
                                        New SilaOfflineStoreOptions With {
                                            .MutexWaitMs = 3000, .MachineScope = True,
                                            .FileMirrorFolder = mirrors(0), .FileMirrorFolder2 = If(mirrors.Count > 1, mirrors(1), String.Empty)})
            If res.Status <> VelratoOfflineOpenStatus.InUse Then Exit For
            If Not File.Exists(Path.Combine(rootPath, storeKey, "heal.running")) Then Exit For
            Threading.Thread.Sleep(1000)
        Next
        ' res holds the last attempt, so a store still busy after six tries is reported as
        ' "InUse".
        If res.Status <> VelratoOfflineOpenStatus.Ok Then
            reason = res.Status.ToString()
            Return Nothing
        End If
        ' The caller owns any store returned; a store rejected here is disposed so its handle is
        ' not left open.
        If requireProvisioned AndAlso Not res.Store.IsProvisioned Then
            res.Store.Dispose()
            reason = "not-provisioned"
            Return Nothing
        End If
        Return res.Store
    End Function

    ' ---------------------------------------------------------------------------------------------
    ' النسخة الثانية من المخزن
    ' ---------------------------------------------------------------------------------------------

    Public Shared Property MirrorRootOverride As String

    ''' <summary>
    ''' Name of the local mirror folder under NoteFolder; MirrorBase and MirrorFolders both build on
    ''' it.
    ''' </summary>
    Public Const MirrorFolderName As String = "outbox-mirror"
    ''' <summary>
    ''' Name of the pointer file in NoteFolder that holds the chosen second-disk path.
    ''' </summary>
    Private Const SecondDiskFile As String = "outbox-mirror.path"
    ''' <summary>
    ''' Subfolder created under the chosen second-disk path to hold mirrored stores.
    ''' </summary>
    Private Const SecondDiskSubfolder As String = "VelratoOutboxMirror"
    ''' <summary>
    ''' A full-check stamp counts as fresh for under six hours: a stamp written at 00:00 UTC is
    ''' fresh at 05:59 and stale at 06:00.
    ''' </summary>
    Public Const FullCheckHours As Integer = 6

    ''' <summary>
    ''' Entries take the form "storeKey|mirror0|mirror1". Plugging in or unplugging the second disk
    ''' changes the key, which forces a fresh pass for that store.
    ''' </summary>
    Private Shared ReadOnly MirrorDone As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Store keys whose last catch-up reached every mirror without a failed or refused copy.
    ''' </summary>
    Private Shared ReadOnly CleanKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Maps a drive root to the UTC time it was probed and whether it was present; a result is
    ''' reused for 60 seconds.
    ''' </summary>
    Private Shared ReadOnly PresenceCache As New Dictionary(Of String, KeyValuePair(Of DateTime, Boolean))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The single lock guarding all four in-memory collections.
    ''' </summary>
    Private Shared ReadOnly MirrorGate As New Object()
    ''' <summary>
    ''' Earliest UTC time at which an armed store may run another full pass after an unclean one.
    ''' </summary>
    Private Shared ReadOnly RetryAfter As New Dictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' For example, an unclean pass at 10:00 blocks further armed passes for that store until
    ''' 10:02.
    ''' </summary>
    Public Const RetryMinutes As Integer = 2
    ''' <summary>
    ''' User-facing warning text that NoteMirrorHealth writes into the health note and
    ''' ReadMirrorWarning returns.
    ''' </summary>
    Public Const MirrorFailingText As String = "النسخة الثانية متعثرة"
    Public Const DiskAwayText As String = "القرص الثاني غير متصل"

    ''' <summary>
    ''' The shared constructor runs once, on first use of the class, and hooks process exit.
    ''' </summary>
    Shared Sub New()
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf OnProcessExit
    End Sub

    Private Shared Sub OnProcessExit(sender As Object, e As EventArgs)
        Try
            ' When queued second-disk copies are still pending or failures went unreported, the
            ' stamps of every store are deleted. The next process then runs a full check instead
            ' of trusting a stamp written before those copies finished.
            If SilaOfflineSecondCopy.Pending OrElse SilaOfflineSecondCopy.UnreportedFailures > 0 Then
                For Each p In Directory.GetFiles(NoteFolder(), "outbox-fullcheck-*.txt")
                    File.Delete(p)
                Next
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is DirectoryNotFoundException
        End Try
    End Sub

    ''' <summary>
    ''' Note-file names use at most the first 16 characters of the key; for example, a 20-character
    ''' key keeps its first 16, and Nothing becomes an empty tag.
    ''' </summary>
    Private Shared Function KeyTag(storeKey As String) As String
        Dim k = If(storeKey, String.Empty)
        Return If(k.Length <= 16, k, k.Substring(0, 16))
    End Function

    ''' <summary>
    ''' مسار القرص الثاني المختار، كما دوّنه البرنامج في ملف مؤشّر صغير على القرص المحلي.
    ''' </summary>
    Private Shared Function ChosenDisk() As String
        ' Returns an empty string when the pointer file is missing, blank, relative or unreadable;
        ' only a rooted path counts as a chosen disk.
        Try
            Dim p = PointerPath()
            If IO.File.Exists(p) Then
                ' مسار مطلق وإلا فلا يُعتدّ به.
                Dim drv = IO.File.ReadAllText(p, Encoding.UTF8).Trim()
                If drv.Length > 0 AndAlso IO.Path.IsPathRooted(drv) Then Return drv
            End If
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            ' تعذّر قراءة المؤشّر ليس اختياراً
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' هل القرص المختار متصل الآن؟ يُفحص بمهلة قصيرة وتُحفظ النتيجة دقيقة.
    ''' </summary>
    Private Shared Function ChosenDiskPresent(chosen As String) As Boolean
        Dim rootPath As String
        Try
            ' The cache is keyed by drive root, for example "E:\" for "E:\Backups", so all stores
            ' on one drive share a single probe.
            rootPath = IO.Path.GetPathRoot(chosen)
        Catch ex As ArgumentException
            ' المسار غير صالح.
            Return False
        End Try
        If String.IsNullOrEmpty(rootPath) Then Return False
        SyncLock MirrorGate
            Dim known As KeyValuePair(Of DateTime, Boolean) = Nothing
            ' A probe from under 60 seconds ago is reused without touching the drive.
            If PresenceCache.TryGetValue(rootPath, known) AndAlso (DateTime.UtcNow - known.Key).TotalSeconds < 60 Then
                Return known.Value
            End If
        End SyncLock
        Dim present = False
        Dim probe As Threading.Tasks.Task(Of Boolean) = Nothing
        Try
            ' The existence check runs on a worker task with a 1500 ms cap, so a slow or
            ' disconnected drive cannot stall the caller. A probe that does not finish in time
            ' counts as absent and is cached as such for 60 seconds.
            probe = Threading.Tasks.Task.Run(Function() IO.Directory.Exists(rootPath))
            If probe.Wait(1500) Then present = probe.Result
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            present = False
        End Try
        SyncLock MirrorGate
            PresenceCache(rootPath) = New KeyValuePair(Of DateTime, Boolean)(DateTime.UtcNow, present)
        End SyncLock
        Return present
    End Function

    ''' <summary>
    ''' أين مسار النسخة الثانية: التجاوز الصريح (للاختبارات)، ثم القرص المختار إن كان متصلاً،
    ''' وإلا مجلد على قرص الجهاز.
    ''' </summary>
    Public Shared Function MirrorBase() As String
        ' Gives the base folder that holds all mirrored stores, not the folder of one store: the
        ' override, then the connected chosen disk, then the local mirror folder.
        If Not String.IsNullOrWhiteSpace(MirrorRootOverride) Then Return MirrorRootOverride
        Dim chosen = ChosenDisk()
        If chosen.Length > 0 AndAlso ChosenDiskPresent(chosen) Then Return Path.Combine(chosen, SecondDiskSubfolder)
        Return Path.Combine(NoteFolder(), MirrorFolderName)
    End Function

    ''' <summary>
    ''' مجلدات النسخة الثانية لمخزن: الأول على قرص الجهاز، والثاني على القرص المختار إن وُجد.
    ''' </summary>
    Public Shared Function MirrorFolders(storeKey As String) As List(Of String)
        Dim result As New List(Of String)
        ' Under an override there is exactly one mirror, which also serves as index 0 everywhere
        ' else in the class.
        If Not String.IsNullOrWhiteSpace(MirrorRootOverride) Then
            result.Add(Path.Combine(MirrorRootOverride, storeKey))
            Return result
        End If
        ' الأولى على قرص الجهاز: التعافي السريع بلا عبور أي قرص.
        result.Add(Path.Combine(NoteFolder(), MirrorFolderName, storeKey))
        Dim chosen = ChosenDisk()
        If chosen.Length > 0 AndAlso ChosenDiskPresent(chosen) Then
            Dim secondFolder = Path.Combine(chosen, SecondDiskSubfolder, storeKey)
            ' Comparing full paths keeps the same folder from being listed twice when the chosen
            ' disk resolves to the local mirror location.
            If Not String.Equals(Path.GetFullPath(secondFolder), Path.GetFullPath(result(0)), StringComparison.OrdinalIgnoreCase) Then result.Add(secondFolder)
        End If
        Return result
    End Function

    ''' <summary>
    ''' المسار الأول: على قرص الجهاز المحلي.
    ''' </summary>
    Public Shared Function MirrorFolderFor(storeKey As String) As String
        ' Safe to index, since MirrorFolders puts an entry at position 0 before any return.
        Return MirrorFolders(storeKey)(0)
    End Function

    ''' <summary>
    ''' Clears only the in-memory caches; the on-disk stamps and watermarks survive.
    ''' </summary>
    Public Shared Sub ForgetProcessMemory()
        SyncLock MirrorGate
            MirrorDone.Clear()
            CleanKeys.Clear()
            PresenceCache.Clear()
            RetryAfter.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Also deletes every full-check stamp on disk, so the next EnsureMirror for any store skips
    ''' the quick path and runs a full pass.
    ''' </summary>
    Public Shared Sub ForgetMirrorState()
        SyncLock MirrorGate
            MirrorDone.Clear()
            CleanKeys.Clear()
            PresenceCache.Clear()
            RetryAfter.Clear()
        End SyncLock
        Try
            For Each p In Directory.GetFiles(NoteFolder(), "outbox-fullcheck-*.txt")
                File.Delete(p)
            Next
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Normally BaseFolder, the parent of Root; under RootOverride the notes share the overridden
    ''' root with the stores.
    ''' </summary>
    Friend Shared Function NoteFolder() As String
        If Not String.IsNullOrWhiteSpace(RootOverride) Then Return RootOverride
        Return BaseFolder()
    End Function

    Private Shared Function PointerPath() As String
        Return Path.Combine(NoteFolder(), SecondDiskFile)
    End Function

    ''' <summary>
    ''' يدوّن مسار القرص الثاني في ملف المؤشّر، أو يحذفه إن كان المسار فارغاً.
    ''' </summary>
    Public Shared Sub NoteSecondDisk(secondBackupPath As String)
        Try
            Dim pointer = PointerPath()
            ' Nothing is treated as empty, and the comparison ignores case, so a path that differs
            ' only in case leaves the pointer file as it is.
            Dim wanted = If(secondBackupPath, String.Empty).Trim()
            Dim current = If(File.Exists(pointer), File.ReadAllText(pointer, Encoding.UTF8).Trim(), String.Empty)
            If String.Equals(wanted, current, StringComparison.OrdinalIgnoreCase) Then Return
            EnsureSharedFolder(NoteFolder())
            If wanted.Length = 0 Then
                ' An empty path removes the pointer, which leaves the local mirror as the only
                ' mirror.
                File.Delete(pointer)
            Else
                File.WriteAllText(pointer, wanted, New UTF8Encoding(False))
            End If
            SyncLock MirrorGate
                ' Dropping the presence cache makes the next call probe the newly noted disk
                ' instead of reusing an answer up to 60 seconds old.
                PresenceCache.Clear()
            End SyncLock
        Catch ex As Exception When TypeOf ex Is IOException OrElse
                               TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            Trace.WriteLine("Branch mirror folder note: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' هل يُقرأ الملف ويُفك تشفيره؟
    ''' </summary>
    Private Shared Function IsReadable(filePath As String) As Boolean
        ' Readable here means non-empty and decryptable by Unprotect without throwing; any
        ' exception other than OutOfMemory counts as unreadable.
        Try
            Dim blob = File.ReadAllBytes(filePath)
            If blob.Length = 0 Then Return False
            VelratoOfflineCrypto.Unprotect(blob)
            Return True
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    Private Shared Function PlainText(filePath As String) As String
        Try
            ' Returns an empty string on any failure, so the text searches in callers treat an
            ' unreadable file as carrying no markers.
            Return Encoding.UTF8.GetString(VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(filePath)))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Relative paths use backslashes. Temporary files, anything under corrupt\, and the three
    ''' local bookkeeping files are left out of indexing, so they are neither healed nor mirrored.
    ''' </summary>
    Private Shared Function IsStoreFile(relative As String) As Boolean
        If relative.EndsWith(".tmp", StringComparison.OrdinalIgnoreCase) Then Return False
        If relative.StartsWith("corrupt\", StringComparison.OrdinalIgnoreCase) Then Return False
        If relative.Equals("summary.cache", StringComparison.OrdinalIgnoreCase) OrElse
           relative.Equals("void-heal.marker", StringComparison.OrdinalIgnoreCase) OrElse
           relative.Equals("heal.running", StringComparison.OrdinalIgnoreCase) Then Return False
        Return True
    End Function

    Private Shared Sub CopyInto(source As String, target As String)
        SilaOfflineSecondCopy.CopyNow(source, target)
    End Sub

    Public Shared Sub MirrorLooseFile(storeFolder As String, filePath As String)
        Try
            ' The store key is the last segment of the store folder: "...\Offline\ACME\" gives
            ' "ACME". Folders outside Root() are ignored.
            Dim storeKey = Path.GetFileName(storeFolder.TrimEnd("\"c))
            If storeKey.Length = 0 OrElse
               Not Path.GetFullPath(storeFolder).StartsWith(Path.GetFullPath(Root()).TrimEnd("\"c) & "\", StringComparison.OrdinalIgnoreCase) Then Return
            Dim mirrors = MirrorFolders(storeKey)
            For i As Integer = 0 To mirrors.Count - 1
                ' The file goes to the top level of each mirror under its bare file name. The
                ' local mirror copy is synchronous; the second-disk copy is queued.
                Dim target = Path.Combine(mirrors(i), Path.GetFileName(filePath))
                If i = 0 Then
                    CopyInto(filePath, target)
                Else
                    SilaOfflineSecondCopy.Enqueue(filePath, target)
                End If
            Next
        Catch ex As Exception When TypeOf ex Is IOException OrElse
                               TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            Trace.WriteLine("Branch outbox second copy (link): " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function RelativeOf(rootFolder As String, fullPath As String) As String
        ' Assumes fullPath lies under rootFolder: root "C:\S\" and "C:\S\docs\7-a.doc" give
        ' "docs\7-a.doc".
        Return fullPath.Substring(rootFolder.TrimEnd("\"c).Length).TrimStart("\"c)
    End Function

    Private Shared Function SeqOfName(fileName As String) As Long
        ' Reads the number before the first dash: "42-x.doc" gives 42. A name with no dash, a dash
        ' in first position or a non-numeric prefix gives -1, and NumberStyles.None rejects signs
        ' and spaces.
        Dim dash = fileName.IndexOf("-"c)
        Dim value As Long
        If dash > 0 AndAlso Long.TryParse(fileName.Substring(0, dash), NumberStyles.None,
                CultureInfo.InvariantCulture, value) Then Return value
        Return -1
    End Function

    Private Shared Function FullCheckPath(storeKey As String) As String
        Return Path.Combine(NoteFolder(), "outbox-fullcheck-" & KeyTag(storeKey) & ".txt")
    End Function

    Private Shared Function FullCheckFresh(storeKey As String) As Boolean
        Try
            Dim stamp As Long
            If IO.File.Exists(FullCheckPath(storeKey)) AndAlso
               Long.TryParse(IO.File.ReadAllText(FullCheckPath(storeKey)).Trim(), NumberStyles.None,
                             CultureInfo.InvariantCulture, stamp) Then
                ' The stamp holds UTC ticks written by StampFullCheck. A missing file, unparsable
                ' text or ticks outside the DateTime range all count as not fresh.
                Return (DateTime.UtcNow - New DateTime(stamp, DateTimeKind.Utc)).TotalHours < FullCheckHours
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                   TypeOf ex Is ArgumentOutOfRangeException
        End Try
        Return False
    End Function

    Private Shared Sub StampFullCheck(storeKey As String)
        Try
            EnsureSharedFolder(NoteFolder())
            IO.File.WriteAllText(FullCheckPath(storeKey), DateTime.UtcNow.Ticks.ToString(CultureInfo.InvariantCulture), New UTF8Encoding(False))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Besides the stamp, this drops every MirrorDone entry for the key whatever the mirror set, so
    ''' the next EnsureMirror cannot take the fast path.
    ''' </summary>
    Private Shared Sub ForgetFullCheck(storeKey As String)
        Try
            If IO.File.Exists(FullCheckPath(storeKey)) Then IO.File.Delete(FullCheckPath(storeKey))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
        SyncLock MirrorGate
            MirrorDone.RemoveWhere(Function(t) t.StartsWith(storeKey & "|", StringComparison.OrdinalIgnoreCase))
        End SyncLock
    End Sub

    Friend Shared Function LastCatchUpClean(storeKey As String) As Boolean
        SyncLock MirrorGate
            Return CleanKeys.Contains(storeKey)
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the number of documents restored into the main store, or 0 when nothing ran or any
    ''' unexpected error occurred. It runs in four stages: a quick skip check, healing main from
    ''' provisioned mirrors under the store mutex, catching every mirror up from main, and then
    ''' recording the outcome in the caches and note files.
    ''' </summary>
    Friend Shared Function EnsureMirror(storeKey As String) As Integer
        Try
            If String.IsNullOrEmpty(storeKey) Then Return 0
            Dim mirrors = MirrorFolders(storeKey)
            Dim main = Path.Combine(Path.GetFullPath(Root()), storeKey)
            ' The store is armed when the main folder already holds device.dat; an unarmed store
            ' can have its identity restored from a mirror.
            Dim armed = File.Exists(Path.Combine(main, "device.dat"))
            Dim doneKey = storeKey & "|" & String.Join("|", mirrors)
            SyncLock MirrorGate
                ' A pass already completed in this process for the same mirror set is not
                ' repeated.
                If armed AndAlso MirrorDone.Contains(doneKey) Then Return 0
            End SyncLock
            Dim targets = New List(Of String)()
            For Each mirror In mirrors
                ' Only mirrors that hold their own device.dat are trusted as sources for healing.
                If File.Exists(Path.Combine(mirror, "device.dat")) Then targets.Add(mirror)
            Next
            If Not armed AndAlso targets.Count = 0 Then Return 0
            If targets.Count = 0 AndAlso Not Directory.Exists(main) Then Return 0

            SyncLock MirrorGate
                ' Back-off applies only to armed stores; a store missing device.dat always tries
                ' to restore it.
                If armed AndAlso RetryAfter.ContainsKey(storeKey) AndAlso
                   RetryAfter(storeKey) > DateTime.UtcNow Then Return 0
            End SyncLock

            ' The quick path applies when every mirror is provisioned, the stamp is fresh and the
            ' last five sequence numbers match. It marks the store done and clean with no full
            ' heal or catch-up. While the breaker is open, the tail is checked only against the
            ' local mirror.
            If armed AndAlso targets.Count = mirrors.Count AndAlso FullCheckFresh(storeKey) AndAlso
               TailOk(main, If(SilaOfflineSecondCopy.BreakerOpen, mirrors.Take(1).ToList(), mirrors)) Then
                SyncLock MirrorGate
                    MirrorDone.Add(doneKey)
                    CleanKeys.Add(storeKey)
                End SyncLock
                Return 0
            End If

            ' While the breaker is open, healing draws only from the local mirror.
            If SilaOfflineSecondCopy.BreakerOpen Then targets.RemoveAll(Function(m) Not String.Equals(m, mirrors(0), StringComparison.OrdinalIgnoreCase))
            ' Sorts by seq.dat write time, newest first, so the most recent mirror heals first.
            ' Later mirrors only fill what is still missing, since each pass updates the shared
            ' main index.
            targets.Sort(Function(x, y) NewestOf(y).CompareTo(NewestOf(x)))
            Dim documents = 0
            Dim files = 0
            Dim gapLeft = False
            Dim mainIndex As Dictionary(Of String, FileInfo) = Nothing
            ' This is the same mutex name VelratoOfflineStore derives for the store folder. If it
            ' cannot be had within 3000 ms, the pass is skipped with no change to stamps, retry
            ' state or caches.
            Using mainMutex As SilaOfflineMutexHolder = SilaOfflineMutexHolder.TryAcquire(
                VelratoOfflineStore.StoreMutexName(main), 3000, True)
                If mainMutex Is Nothing Then Return 0
                Const healMarker As String = "heal.running"
                Dim healMarkerPath = Path.Combine(main, healMarker)
                Try
                    Directory.CreateDirectory(main)
                    ' While this marker exists, TryOpen keeps retrying an InUse store instead of
                    ' failing at once.
                    File.WriteAllText(healMarkerPath, "1")
                    If Not armed Then
                        ' The unarmed store takes its identity from the newest provisioned mirror.
                        CopyInto(Path.Combine(targets(0), "device.dat"), Path.Combine(main, "device.dat"))
                        files += 1
                    End If
                    ' The index is taken after any device.dat copy, and HealFromMirror keeps it
                    ' updated, so later targets and the catch-up see restored files.
                    mainIndex = IndexOf(main)
                    For Each target In targets
                        HealFromMirror(storeKey, target, main, mainIndex, documents, files, gapLeft,
                                       String.Equals(target, mirrors(0), StringComparison.OrdinalIgnoreCase))
                    Next
                Finally
                    Try
                        If files > 0 Then
                            ' Written whenever any file was copied into main; IsStoreFile keeps
                            ' this marker out of the mirrors.
                            File.WriteAllText(Path.Combine(main, "void-heal.marker"), "1")
                        End If
                    Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    End Try
                    Try
                        ' Sits in the Finally, so the marker is removed even when healing throws.
                        File.Delete(healMarkerPath)
                    Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    End Try
                End Try
                ' The gap note is cleared only when no target in this pass left a gap.
                If Not gapLeft Then WriteGapNote(storeKey, String.Empty)
            End Using
            Dim mirrorsClean = True
            ' Catch-up runs after the mutex is released and covers every mirror, including ones
            ' without device.dat, so an unprovisioned mirror is filled from main.
            For Each mirror In mirrors
                If Not CatchUpMirror(mainIndex, mirror, String.Equals(mirror, mirrors(0), StringComparison.OrdinalIgnoreCase)) Then
                    mirrorsClean = False
                End If
            Next
            ' Failures reported by queued copies also make the pass unclean.
            If SilaOfflineSecondCopy.TakeAsyncFailures() > 0 Then
                mirrorsClean = False
            End If
            SyncLock MirrorGate
                If mirrorsClean Then
                    RetryAfter.Remove(storeKey)
                Else
                    RetryAfter(storeKey) = DateTime.UtcNow.AddMinutes(RetryMinutes)
                End If
            End SyncLock
            ' A restore note is written only when at least one document came back, for
            ' TakeRestoreNote to report later.
            If documents > 0 Then WriteRestoreNote(storeKey, documents)
            SyncLock MirrorGate
                If mirrorsClean Then
                    MirrorDone.Add(doneKey)
                    CleanKeys.Add(storeKey)
                Else
                    CleanKeys.Remove(storeKey)
                End If
            End SyncLock
            If mirrorsClean Then
                ' A clean pass stamps the full check so the next quick-path test may succeed; an
                ' unclean pass drops the stamp and the done entries.
                StampFullCheck(storeKey)
            Else
                ForgetFullCheck(storeKey)
            End If
            Return documents
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox second copy: " & ex.GetType().Name)
            Return 0
        End Try
    End Function

    Private Shared Function NewestOf(mirror As String) As DateTime
        Try
            Dim s = Path.Combine(mirror, "seq.dat")
            ' A mirror without seq.dat gets MinValue and sorts last.
            Return If(File.Exists(s), File.GetLastWriteTimeUtc(s), DateTime.MinValue)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return DateTime.MinValue
        End Try
    End Function

    Private Shared Function WatermarkPath(storeKey As String) As String
        ' The watermark is the highest sequence number that healing has confirmed as contiguous
        ' and terminal.
        Return Path.Combine(NoteFolder(), "outbox-verified-" & KeyTag(storeKey) & ".txt")
    End Function

    Private Shared Function ReadWatermark(storeKey As String) As Long
        Try
            Dim value As Long
            If File.Exists(WatermarkPath(storeKey)) AndAlso
               Long.TryParse(File.ReadAllText(WatermarkPath(storeKey)).Trim(), NumberStyles.None,
                             CultureInfo.InvariantCulture, value) Then Return value
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
        ' -1 means no usable watermark; HealFromMirror then derives a starting point from the
        ' mirror's lowest document.
        Return -1
    End Function

    Private Shared Function LastSeqOf(seqFile As String) As Long
        ' Decrypts seq.dat and takes the "reserved" number: text containing "reserved":57 gives
        ' 57. An unreadable file yields empty text and therefore -1.
        Dim m = Regex.Match(PlainText(seqFile), """reserved"":(\d+)")
        Dim value As Long
        If m.Success AndAlso Long.TryParse(m.Groups(1).Value, NumberStyles.None, CultureInfo.InvariantCulture, value) Then Return value
        Return -1
    End Function

    Private Shared Function SameBytes(firstPath As String, secondPath As String) As Boolean
        Try
            ' Whole-file byte comparison; an IO or access error counts as different.
            Return File.ReadAllBytes(firstPath).SequenceEqual(File.ReadAllBytes(secondPath))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

    Private Shared Function DocOf(folder As String, seq As Long) As String
        Dim docsFolder = Path.Combine(folder, "docs")
        If Not Directory.Exists(docsFolder) Then Return Nothing
        ' Returns the first file named "<seq>-*.doc" in docs, or Nothing when the folder or a
        ' match is missing.
        Return Directory.GetFiles(docsFolder, seq.ToString(CultureInfo.InvariantCulture) & "-*.doc").FirstOrDefault()
    End Function

    Private Shared Function TailOk(main As String, mirrors As List(Of String)) As Boolean
        Try
            Dim last = LastSeqOf(Path.Combine(main, "seq.dat"))
            If last < 0 Then Return False
            ' Checks at most the last five sequence numbers, from max(1, last-4) to last: last 57
            ' gives 53 to 57, and last 2 gives 1 to 2.
            For seq = Math.Max(1, last - 4) To last
                Dim mainDoc = DocOf(main, seq)
                For Each mirror In mirrors
                    Dim mirrorDoc = DocOf(mirror, seq)
                    ' A sequence number missing from main must be missing from every mirror too;
                    ' one present in main must be byte-identical in each mirror.
                    If mainDoc Is Nothing Then
                        If mirrorDoc Is Nothing Then Continue For
                        Return False
                    End If
                    If mirrorDoc Is Nothing OrElse Not SameBytes(mirrorDoc, mainDoc) Then Return False
                Next
                If mainDoc IsNot Nothing Then
                    Dim st = Path.Combine(main, "state", Path.GetFileNameWithoutExtension(mainDoc) & ".st")
                    If Not File.Exists(st) Then Return False
                    ' The document needs a state file, and a document not in a terminal state must
                    ' also decrypt.
                    If Not IsTerminal(PlainText(st)) AndAlso Not IsReadable(mainDoc) Then Return False
                End If
            Next
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

    Private Shared Function IndexLimited(rootFolder As String, isLocal As Boolean) As Dictionary(Of String, FileInfo)
        ' The local mirror is indexed without a time limit; other mirrors get 5000 ms, and a
        ' timeout or error yields Nothing.
        If isLocal Then Return IndexOf(rootFolder)
        Try
            Dim indexTask = Threading.Tasks.Task.Run(Function() IndexOf(rootFolder))
            If indexTask.Wait(5000) Then Return indexTask.Result
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Return Nothing
    End Function

    Private Shared Function IndexOf(rootFolder As String) As Dictionary(Of String, FileInfo)
        Dim result As New Dictionary(Of String, FileInfo)(StringComparer.OrdinalIgnoreCase)
        ' Maps each store file's relative path to its FileInfo, recursively; a missing folder
        ' gives an empty map.
        If Not Directory.Exists(rootFolder) Then Return result
        For Each f In New DirectoryInfo(rootFolder).EnumerateFiles("*", SearchOption.AllDirectories)
            Dim relative = RelativeOf(rootFolder, f.FullName)
            If IsStoreFile(relative) Then result(relative) = f
        Next
        Return result
    End Function

    Private Shared Function IsTerminal(stateText As String) As Boolean
        ' A raw substring test on the decrypted JSON text: a done, failed or voided state counts
        ' as terminal, and empty text does not.
        Return stateText.IndexOf("""state"":""done""", StringComparison.Ordinal) >= 0 OrElse
               stateText.IndexOf("""state"":""failed""", StringComparison.Ordinal) >= 0 OrElse
               stateText.IndexOf("""voided"":true", StringComparison.Ordinal) >= 0
    End Function

    Private Shared Sub HealFromMirror(storeKey As String, mirror As String, main As String,
                                      ma As Dictionary(Of String, FileInfo), ByRef documents As Integer,
                                      ByRef files As Integer, ByRef gapLeft As Boolean,
                                      isLocal As Boolean)
        ' A mirror that cannot be indexed in time is skipped for healing.
        Dim mi = IndexLimited(mirror, isLocal)
        If mi Is Nothing Then Return
        ' marker is the highest sequence number among main's documents, or -1 when main has none.
        Dim marker = -1L
        For Each relative In ma.Keys
            If relative.StartsWith("docs\", StringComparison.OrdinalIgnoreCase) Then
                marker = Math.Max(marker, SeqOfName(Path.GetFileName(relative)))
            End If
        Next
        Dim mirrorDocs As New SortedDictionary(Of Long, String)
        For Each relative In mi.Keys
            If relative.StartsWith("docs\", StringComparison.OrdinalIgnoreCase) Then
                Dim seq = SeqOfName(Path.GetFileName(relative))
                ' Documents are walked in ascending sequence order; if two files share a number,
                ' the last one enumerated wins.
                If seq >= 0 Then mirrorDocs(seq) = relative
            End If
        Next
        Dim watermark = ReadWatermark(storeKey)
        ' Without a stored watermark, the walk starts just below the mirror's lowest document:
        ' lowest 12 gives 11, and no documents gives 0.
        If watermark < 0 Then watermark = If(mirrorDocs.Count > 0, mirrorDocs.Keys.First() - 1, 0L)
        Dim verified = watermark
        Dim contiguous = True
        For Each doc In mirrorDocs
            Dim seq = doc.Key
            Dim relative = doc.Value
            Dim mirrorPath = Path.Combine(mirror, relative)
            Dim mainPath = Path.Combine(main, relative)
            Dim statePath = "state\" & Path.GetFileNameWithoutExtension(relative) & ".st"
            Dim mainState = Path.Combine(main, statePath)
            Dim mirrorState = Path.Combine(mirror, statePath)
            ' A document missing from main is copied in and breaks contiguity, so the watermark
            ' stops advancing for the rest of this walk.
            If Not ma.ContainsKey(relative) Then
                CopyInto(mirrorPath, mainPath)
                ma(relative) = New FileInfo(mainPath)
                documents += 1
                files += 1
                contiguous = False
            ElseIf seq > watermark Then
                ' Uses main's state file when indexed, otherwise the mirror's.
                Dim terminal = IsTerminal(PlainText(If(ma.ContainsKey(statePath), mainState, mirrorState)))
                ' Sizes are always compared, but bytes only for the newest few. With marker 57,
                ' documents 53 and above get a full byte comparison.
                Dim mirrorDiffers = mi(relative).Length <> ma(relative).Length OrElse
                                    (seq >= marker - 4 AndAlso Not SameBytes(mirrorPath, mainPath))
                If Not terminal OrElse mirrorDiffers Then
                    ' A main copy that fails to decrypt is moved aside and replaced, but only when
                    ' the mirror copy decrypts.
                    If Not IsReadable(mainPath) Then
                        If IsReadable(mirrorPath) Then
                            Aside(main, mainPath)
                            CopyInto(mirrorPath, mainPath)
                            ma(relative) = New FileInfo(mainPath)
                            documents += 1
                            files += 1
                            contiguous = False
                        End If
                    ElseIf mirrorDiffers AndAlso
                           PlainText(mainPath).IndexOf("desktop.gap", StringComparison.Ordinal) >= 0 AndAlso
                           PlainText(mirrorPath).IndexOf("desktop.gap", StringComparison.Ordinal) < 0 Then
                        Dim mirrorPending = PlainText(mirrorState).IndexOf("""state"":""pending""", StringComparison.Ordinal) >= 0
                        Dim statePending = ma.ContainsKey(statePath) AndAlso
                                           PlainText(mainState).IndexOf("""state"":""pending""", StringComparison.Ordinal) >= 0
                        If seq = marker AndAlso mirrorPending AndAlso statePending Then
                            Aside(main, mainPath)
                            CopyInto(mirrorPath, mainPath)
                            ma(relative) = New FileInfo(mainPath)
                            ' The mirror's state file goes along with the swapped document when it
                            ' is indexed and readable.
                            If mi.ContainsKey(statePath) AndAlso IsReadable(mirrorState) Then
                                CopyInto(mirrorState, mainState)
                            End If
                            documents += 1
                            files += 1
                        Else
                            Trace.WriteLine("Branch outbox second copy: a gap marker at " &
                                            seq.ToString(CultureInfo.InvariantCulture) &
                                            " is not swapped (not the newest entry, or already delivered)")
                            gapLeft = True
                            WriteGapNote(storeKey, "بقي في سجل الإرسال موضع ناقص")
                        End If
                    End If
                End If
                ' A non-terminal document also stops the watermark from advancing.
                If Not terminal Then contiguous = False
            End If
            ' The watermark moves up by exactly one at a time. With watermark 10 and terminal
            ' documents 11, 12 and 14 already in main, verified ends at 12, since 14 does not
            ' follow 12.
            If contiguous AndAlso seq = verified + 1 Then verified = seq
        Next
        ' Non-document files are copied in when main lacks them. They replace main's file only
        ' when sizes differ, main's copy fails to decrypt and the mirror's copy decrypts.
        For Each pair In mi
            If Not pair.Key.StartsWith("docs\", StringComparison.OrdinalIgnoreCase) Then
                Dim target = Path.Combine(main, pair.Key)
                Dim mainFile As FileInfo = Nothing
                If Not ma.TryGetValue(pair.Key, mainFile) Then
                    CopyInto(pair.Value.FullName, target)
                    ma(pair.Key) = New FileInfo(target)
                    files += 1
                ElseIf pair.Value.Length <> mainFile.Length AndAlso
                        Not IsReadable(target) AndAlso IsReadable(pair.Value.FullName) Then
                    Aside(main, target)
                    CopyInto(pair.Value.FullName, target)
                    ma(pair.Key) = New FileInfo(target)
                    files += 1
                End If
            End If
        Next
        Try
            ' The file is read again so the watermark is only ever raised, never lowered, by this
            ' write.
            If verified > ReadWatermark(storeKey) Then
                File.WriteAllText(WatermarkPath(storeKey), verified.ToString(CultureInfo.InvariantCulture), New UTF8Encoding(False))
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub

    Private Shared Sub Aside(main As String, target As String)
        Dim corrupt = Path.Combine(main, "corrupt")
        Directory.CreateDirectory(corrupt)
        ' The damaged file goes to corrupt\<name>.<UTC time to milliseconds>.bad; IsStoreFile
        ' excludes that folder from indexing and mirroring.
        File.Move(target, Path.Combine(corrupt,
            Path.GetFileName(target) & "." & DateTime.UtcNow.ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture) & ".bad"))
    End Sub

    Private Shared Function CatchUpMirror(ma As Dictionary(Of String, FileInfo), mirror As String, isLocal As Boolean) As Boolean
        ' A missing main index counts as clean, since there is nothing to push.
        If ma Is Nothing Then Return True
        ' While the breaker is open, non-local mirrors are reported unclean without being touched.
        If Not isLocal AndAlso SilaOfflineSecondCopy.BreakerOpen Then Return False
        Dim mi = IndexLimited(mirror, isLocal)
        If mi Is Nothing Then Return False
        Dim clean = True
        For Each pair In ma
            Try
                Dim mirrorFile As FileInfo = Nothing
                Dim needsCopy = Not mi.TryGetValue(pair.Key, mirrorFile)
                If Not needsCopy Then
                    ' A present file is copied again when its size differs or main is over 2 s
                    ' newer, and only if main's copy decrypts; a file missing from the mirror is
                    ' copied without that test.
                    needsCopy = (pair.Value.Length <> mirrorFile.Length OrElse
                                 pair.Value.LastWriteTimeUtc > mirrorFile.LastWriteTimeUtc.AddSeconds(2)) AndAlso
                                IsReadable(pair.Value.FullName)
                End If
                If needsCopy AndAlso File.Exists(pair.Value.FullName) Then
                    If isLocal Then
                        CopyInto(pair.Value.FullName, Path.Combine(mirror, pair.Key))
                    ElseIf Not SilaOfflineSecondCopy.Enqueue(pair.Value.FullName, Path.Combine(mirror, pair.Key)) Then
                        clean = False
                        Exit For
                    End If
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Trace.WriteLine("Branch outbox second copy catch-up: " & ex.GetType().Name)
                clean = False
            End Try
        Next
        Return clean
    End Function

    Private Shared Sub WriteRestoreNote(storeKey As String, documents As Integer)
        Try
            EnsureSharedFolder(NoteFolder())
            Dim notePath = Path.Combine(NoteFolder(), "outbox-restored-" & KeyTag(storeKey) & ".note")
            ' The note holds "count|ISO UTC time" and is overwritten by each restore.
            File.WriteAllText(notePath, documents.ToString(CultureInfo.InvariantCulture) & "|" & DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture), New UTF8Encoding(False))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Trace.WriteLine("Branch outbox restore note: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Read-once: the note is deleted after reading. A count of 0 or unparsable text gives the
    ''' generic message, and a missing note or IO error gives an empty string.
    ''' </summary>
    Public Shared Function TakeRestoreNote(storeKey As String) As String
        Try
            Dim notePath = Path.Combine(NoteFolder(), "outbox-restored-" & KeyTag(storeKey) & ".note")
            If Not File.Exists(notePath) Then Return String.Empty
            Dim documents As Integer
            Integer.TryParse(File.ReadAllText(notePath, Encoding.UTF8).Split("|"c)(0), NumberStyles.None,
                             CultureInfo.InvariantCulture, documents)
            File.Delete(notePath)
            Return If(documents > 0,
                      "استُرجع من النسخة الثانية: " & SilaBranchReconcile.DocumentsPhrase(documents),
                      "استُرجعت مستندات من النسخة الثانية")
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is IndexOutOfRangeException
            Return String.Empty
        End Try
    End Function

    Private Shared Function HealthPath(storeKey As String) As String
        Return Path.Combine(NoteFolder(), "outbox-mirror-warn-" & KeyTag(storeKey) & ".txt")
    End Function

    Private Shared Function GapNotePath(storeKey As String) As String
        Return Path.Combine(NoteFolder(), "outbox-mirror-gap-" & KeyTag(storeKey) & ".txt")
    End Function

    ''' <summary>
    ''' Empty text deletes the file, so the absence of a note file means no message.
    ''' </summary>
    Private Shared Sub WriteNoteFile(path1 As String, text As String)
        Try
            EnsureSharedFolder(NoteFolder())
            If String.IsNullOrEmpty(text) Then
                If File.Exists(path1) Then File.Delete(path1)
            Else
                File.WriteAllText(path1, text, New UTF8Encoding(False))
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub

    Private Shared Sub WriteGapNote(storeKey As String, text As String)
        WriteNoteFile(GapNotePath(storeKey), text)
    End Sub

    Private Shared Function ReadNoteFile(path1 As String) As String
        Try
            Return If(File.Exists(path1), File.ReadAllText(path1, Encoding.UTF8).Trim(), String.Empty)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Copy failures, including queued ones, set the failing warning and drop the full check. A
    ''' chosen disk that is absent sets the disk-away warning. Otherwise an existing warning is
    ''' cleared only after a fresh pass ends clean.
    ''' </summary>
    Public Shared Sub NoteMirrorHealth(storeKey As String, failures As Integer)
        Dim previous = ReadNoteFile(HealthPath(storeKey))
        Dim completeFailures = failures + SilaOfflineSecondCopy.TakeAsyncFailures()
        If completeFailures > 0 Then
            WriteNoteFile(HealthPath(storeKey), MirrorFailingText)
            ForgetFullCheck(storeKey)
            Return
        End If
        Dim driv = ChosenDisk()
        If driv.Length > 0 AndAlso Not ChosenDiskPresent(driv) _
                               AndAlso String.IsNullOrWhiteSpace(MirrorRootOverride) Then
            WriteNoteFile(HealthPath(storeKey), DiskAwayText)
            Return
        End If
        ' With no earlier warning and no new problem, nothing is rewritten.
        If previous.Length = 0 Then Return
        SyncLock MirrorGate
            ' While back-off is in force, the earlier warning stays as it is.
            If RetryAfter.ContainsKey(storeKey) AndAlso RetryAfter(storeKey) > DateTime.UtcNow Then Return
            CleanKeys.Remove(storeKey)
        End SyncLock
        ForgetFullCheck(storeKey)
        ' The pass cannot take a fast path here, since CleanKeys and the done entries were just
        ' cleared, so cleanliness comes from this run alone.
        EnsureMirror(storeKey)
        If LastCatchUpClean(storeKey) Then WriteNoteFile(HealthPath(storeKey), String.Empty)
    End Sub


    Public Shared Function ReadMirrorWarning(storeKey As String) As String
        ' The health warning takes priority over the gap note.
        Dim warning = ReadNoteFile(HealthPath(storeKey))
        If warning.Length > 0 Then Return warning
        Return ReadNoteFile(GapNotePath(storeKey))
    End Function

    ' ---------------------------------------------------------------------------------------------
    ' نقل مخزن التخطيط القديم إلى مخزن الجهاز
    ' ---------------------------------------------------------------------------------------------

    ''' <summary>
    ''' ينقل مخزن التخطيط القديم إلى مخزن الجهاز إن لم يكن قد نُقل. أي ظرف استثنائي يرجع
    ''' "failed" ولا يمس النسخة القديمة.
    ''' </summary>
    Public Shared Function EnsureMigrated(storeKey As String) As String
        Try
            Dim legacy = Path.Combine(LegacyRoot(), storeKey)
            If Not Directory.Exists(legacy) Then Return "none"
            Dim machine = Path.Combine(Root(), storeKey)
            ' A machine store that already holds device.dat wins, and the legacy folder is left as
            ' it is.
            If File.Exists(Path.Combine(machine, "device.dat")) Then Return "already"
            ' A legacy folder with neither device.dat nor company-link.dat is not worth moving.
            If Not File.Exists(Path.Combine(legacy, "device.dat")) AndAlso
               Not File.Exists(Path.Combine(legacy, "company-link.dat")) Then Return "none"
            ' The mutex name is built from the key's Base64 with "/" and "+" swapped and padding
            ' removed, then cut to 60 characters: key "AB" gives "QUI".
            Dim mutexName = "VelratoBranchStoreMove-" & Convert.ToBase64String(Encoding.UTF8.GetBytes(storeKey)
                                                                            ).Replace("/", "_").Replace("+", "-").Replace("=", String.Empty)
            If mutexName.Length > 60 Then mutexName = mutexName.Substring(0, 60)
            ' Waits up to 20 seconds for another process's move; a timeout reports "failed".
            Using mutex As SilaOfflineMutexHolder = SilaOfflineMutexHolder.TryAcquire(mutexName, 20000, True)
                If mutex Is Nothing Then Return "failed"
                ' Checked again because another process may have finished the move while this one
                ' waited.
                If File.Exists(Path.Combine(machine, "device.dat")) Then Return "already"
                Return MoveStore(legacy, machine)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch store move: " & ex.GetType().Name)
            Return "failed"
        End Try
    End Function

    ''' <summary>
    ''' ينسخ مجلد التخطيط القديم إلى مجلد مؤقت، ويعيد تشفير ما لم يُشفَّر بمفتاح الجهاز، ثم
    ''' يضعه مكان مخزن الجهاز ويعيد تسمية المجلد القديم.
    ''' </summary>
    Private Shared Function MoveStore(legacy As String, machine As String) As String
        EnsureRoot()
        Dim stamp = DateTime.UtcNow.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)
        ' Staging sits beside the machine folder with an 8-hex-digit random suffix, on the same
        ' volume so the later Directory.Move can rename it.
        Dim staging = machine & ".moving-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            Directory.CreateDirectory(staging)
            For Each sourceFile In Directory.GetFiles(legacy, "*", SearchOption.AllDirectories)
                Dim relative = sourceFile.Substring(legacy.Length).TrimStart("\"c)
                Dim target = Path.Combine(staging, relative)
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                Dim bytes = File.ReadAllBytes(sourceFile)
                ' Framed files not sealed with the machine key are decrypted and resealed, and the
                ' round trip is checked. Unframed and already machine-framed files are copied byte
                ' for byte.
                If VelratoOfflineCrypto.IsFramed(bytes) AndAlso Not VelratoOfflineCrypto.IsMachineFrame(bytes) Then
                    Dim plain = VelratoOfflineCrypto.Unprotect(bytes)
                    Dim resealed = VelratoOfflineCrypto.Protect(plain, True)
                    If Not VelratoOfflineCrypto.FixedTimeEquals(VelratoOfflineCrypto.Unprotect(resealed), plain) Then
                        Throw New IOException("reseal")
                    End If
                    File.WriteAllBytes(target, resealed)
                Else
                    File.WriteAllBytes(target, bytes)
                End If
            Next
            ' A mismatch between the staging and legacy file counts fails the move, and Finally
            ' deletes the staging folder.
            If Directory.GetFiles(staging, "*", SearchOption.AllDirectories).Length <>
               Directory.GetFiles(legacy, "*", SearchOption.AllDirectories).Length Then
                Throw New IOException("count")
            End If
            ' Any machine folder still here lacks device.dat; it is renamed aside with a timestamp
            ' rather than deleted.
            If Directory.Exists(machine) Then Directory.Move(machine, machine & ".empty-" & stamp)
            Directory.Move(staging, machine)
            ' Clearing staging keeps Finally from deleting what is now the live store.
            staging = String.Empty
            Try
                ' A failed rename of the legacy folder still counts as "moved"; the legacy data is
                ' left in place.
                Directory.Move(legacy, legacy & MovedSuffix)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            End Try
            Return "moved"
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                                    TypeOf ex Is VelratoOfflineCryptoException
            Trace.WriteLine("Branch store move failed: " & ex.GetType().Name)
            Return "failed"
        Finally
            ' Only a move that failed before going live leaves staging set; errors while deleting
            ' it are ignored.
            If staging.Length > 0 Then
                Try
                    If Directory.Exists(staging) Then Directory.Delete(staging, True)
                Catch
                End Try
            End If
        End Try
    End Function

End Class
