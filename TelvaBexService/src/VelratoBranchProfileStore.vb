' Keeps a per-company-database list of branch connection profiles in one DPAPI-protected JSON file
' and serves lookups from a shared in-memory cache. Readers take the Gate lock and call
' EnsureLoaded, which rereads the file only when its path or last write time has changed. Every
' writer takes Gate, then the cross-process lock file from OpenWriter, rereads the file inside
' that window, changes one record and rewrites the whole list through WriteFile. WriteFile also
' refreshes the cache and its stamp, so the writer's own next read does not hit the disk again.
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.Serialization.Json
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Threading

''' <summary>The branch machine's own locally saved profiles — one per company database.</summary>
''' <remarks>
'''   <para>
'''     Each profile holds the server, database, login, <c>BranchID</c> and branch name the
'''     branch keeps for itself, keyed by the company database name. <see cref="TryLoad"/> finds
'''     a remembered profile (identity included) by company database without any network access.
'''   </para>
'''   <para>
'''     Stored as a DPAPI-protected JSON file under the machine-wide branch root. Writers and
'''     readers serialize on one process lock; writers also take a lock file across processes.
'''   </para>
''' </remarks>
Partial Public NotInheritable Class VelratoBranchProfileStore

    ''' <summary>File name of the profile store under <see cref="Root"/>.</summary>
    Public Const FileName As String = "branch-profile.dat"

    ' DPAPI entropy — a shared constant, not a secret.
    Private Shared ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("VelratoBranch|profile|v1")
    ''' <summary>
    ''' Guards every shared field below; all public members take it before touching the cache or the
    ''' file, and writers take it before the cross-process lock file.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()

    ' Stamped in-memory cache: the file is read again only when its last write time changes.
    Private Shared _state As Integer   ' 0 = not yet probed, 1 = no file or unreadable, 2 = loaded.
    ''' <summary>
    ''' Owned by the cache; WriteFile and EnsureLoaded swap in a whole new list rather than editing
    ''' it, and ToProfile builds new profile objects, so callers never hold cache records.
    ''' </summary>
    Private Shared _items As List(Of VelratoBranchProfileRecord) = New List(Of VelratoBranchProfileRecord)()
    ''' <summary>
    ''' Last write time of the file when it was last read or written; EnsureLoaded compares it with
    ''' the file's current time to decide whether to reread.
    ''' </summary>
    Private Shared _stamp As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Path the cache was filled from; if Root changes, FilePath no longer matches and EnsureLoaded
    ''' probes the disk again.
    ''' </summary>
    Private Shared _stampPath As String = String.Empty
    ''' <summary>
    ''' Counts real disk probes made by EnsureLoaded; cache hits leave it unchanged.
    ''' </summary>
    Friend Shared DiskChecks As Integer

    ''' <summary>Machine-wide root for the branch's own data.</summary>
    Public Shared ReadOnly Property Root As String
        Get
            ' Test override first; then the environment variable override; otherwise the
            ' machine-wide branch root.
            If Not String.IsNullOrEmpty(RootOverride) Then Return RootOverride
            ' Whitespace-only values are ignored, so an empty or blank variable falls through to
            ' the CommonApplicationData path.
            Dim over = Environment.GetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT")
            If Not String.IsNullOrWhiteSpace(over) Then Return over
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                "Velrato Technology", "TelvaBex", "Branch")
        End Get
    End Property
    Friend Shared RootOverride As String

    ''' <summary>Full path of the profile file.</summary>
    Public Shared ReadOnly Property FilePath As String
        Get
            ' Follows Root on every call, so changing RootOverride or the environment variable
            ' moves all reads and writes.
            Return Path.Combine(Root, FileName)
        End Get
    End Property

    Private Sub New()
    End Sub

    ''' <summary>TEST SEAM.</summary>
    Friend Shared Sub ResetCache()
        ' Clears the cache so the next read probes the disk again from state 0.
        SyncLock Gate
            _state = 0
            _items = New List(Of VelratoBranchProfileRecord)()
            _stamp = DateTime.MinValue
            _stampPath = String.Empty
            DiskChecks = 0
        End SyncLock
    End Sub

    Public Shared Function HasAny() As Boolean
        SyncLock Gate
            EnsureLoaded()
            ' A loaded file whose list is empty still gives False.
            Return _state = 2 AndAlso _items.Count > 0
        End SyncLock
    End Function

    ''' <summary>Finds the remembered local profile for a company database (or Nothing).</summary>
    ''' <remarks>
    '''   Matching is by the database-name key alone, ignoring case.
    ''' </remarks>
    Public Shared Function TryLoad(companyDatabase As String) As VelratoBranchLocalProfile
        ' Blank or Nothing input returns Nothing without taking the lock or reading the file.
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return Nothing
        SyncLock Gate
            EnsureLoaded()
            If _state <> 2 Then Return Nothing
            For Each rec In _items
                ' The argument is trimmed before comparing; Save stores trimmed keys, so " Acme "
                ' and "ACME" both match a record saved as "acme". The first match wins.
                If String.Equals(rec.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    Return ToProfile(rec)
                End If
            Next
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>Lists every remembered local profile.</summary>
    Public Shared Function ListAll() As List(Of VelratoBranchLocalProfile)
        Dim output As New List(Of VelratoBranchLocalProfile)()
        SyncLock Gate
            EnsureLoaded()
            ' A missing or unreadable file gives an empty list, never Nothing.
            If _state <> 2 Then Return output
            For Each rec In _items
                output.Add(ToProfile(rec))
            Next
        End SyncLock
        Return output
    End Function

    ''' <summary>
    ''' Saves (upserts) a remembered local profile, keyed by the database name.
    ''' </summary>
    Public Shared Sub Save(profile As VelratoBranchLocalProfile, password As String)
        ' Only CompanyDatabase, Server and Database are required; the other string fields fall
        ' back to empty strings below.
        If profile Is Nothing Then Throw New ArgumentNullException("profile")
        If String.IsNullOrWhiteSpace(profile.CompanyDatabase) Then Throw New ArgumentException("CompanyDatabase")
        If String.IsNullOrWhiteSpace(profile.Server) OrElse String.IsNullOrWhiteSpace(profile.Database) Then Throw New ArgumentException("Server/Database")

        SyncLock Gate
            ' The lock stream is held only for the duration of the read-modify-write and is
            ' released when the Using block ends.
            Using stream = OpenWriter()
                ' The corrupt flag is discarded here, so Save goes on to write whatever list comes
                ' back.
                Dim items = ReadFileForReplace()
                Dim key = profile.CompanyDatabase.Trim()
                Dim existing = items.Find(Function(r) String.Equals(r.CompanyDatabase, key, StringComparison.OrdinalIgnoreCase))

                ' Dates are stored as UTC ticks, with 0 meaning no value. A CompanyMark that is
                ' not empty is stamped as verified now.
                Dim fresh As New VelratoBranchProfileRecord() With {
                    .CompanyDatabase = profile.CompanyDatabase.Trim(),
                    .CompanyName = If(profile.CompanyName, String.Empty),
                    .Server = profile.Server.Trim(),
                    .Database = profile.Database.Trim(),
                    .Login = (If(profile.Login, String.Empty)).Trim(),
                    .Password = If(password, String.Empty),
                    .BranchID = profile.BranchID,
                    .BranchName = If(profile.BranchName, String.Empty),
                    .IsServerPc = profile.IsServerPc,
                    .LastRefreshTicks = If(profile.LastRefreshUtc.HasValue, profile.LastRefreshUtc.Value.ToUniversalTime().Ticks, 0L),
                    .CompanyMark = profile.CompanyMark,
                    .MarkVerifiedTicks = If(profile.CompanyMark <> Guid.Empty, DateTime.UtcNow.Ticks, 0L),
                    .AlwaysLocal = profile.AlwaysLocal,
                    .LastSyncTicks = If(profile.LastSyncUtc.HasValue, profile.LastSyncUtc.Value.ToUniversalTime().Ticks, 0L)}

                ' Merge rules for an existing key: the stored identity carries over, AlwaysLocal
                ' can only be changed by SetAlwaysLocal, and LastSyncTicks never moves backwards.
                If existing IsNot Nothing Then
                    existing.CopyIdentityTo(fresh)
                    fresh.AlwaysLocal = existing.AlwaysLocal
                    fresh.LastSyncTicks = Math.Max(existing.LastSyncTicks, fresh.LastSyncTicks)
                    ' Refresh time and mark carry over only when the profile still points at the
                    ' same server and database, ignoring case. For example, with stored refresh
                    ' 500 and incoming refresh 300, the result is 500 on the same server and 300
                    ' after moving to another server.
                    If String.Equals(existing.Server, fresh.Server, StringComparison.OrdinalIgnoreCase) AndAlso
                       String.Equals(existing.Database, fresh.Database, StringComparison.OrdinalIgnoreCase) Then
                        fresh.LastRefreshTicks = Math.Max(existing.LastRefreshTicks, fresh.LastRefreshTicks)
                        ' An empty incoming mark keeps the stored mark and its verified time. A
                        ' new mark replaces both.
                        If fresh.CompanyMark = Guid.Empty Then
                            fresh.CompanyMark = existing.CompanyMark
                            fresh.MarkVerifiedTicks = existing.MarkVerifiedTicks
                        End If
                    End If
                    items.Remove(existing)
                End If

                ' The caller's identity wins only if it was captured strictly later than the
                ' identity already on fresh. For example, stored ticks of 100 and incoming ticks
                ' of 90 keep the stored identity.
                If profile.RememberedIdentity IsNot Nothing AndAlso
                   profile.RememberedIdentity.IdentityCapturedTicks > fresh.IdentityCapturedTicks Then
                    profile.RememberedIdentity.CopyIdentityTo(fresh)
                End If

                ' The replaced record was removed above, so each key appears at most once after
                ' Save.
                items.Add(fresh)
                WriteFile(items)
            End Using
        End SyncLock
    End Sub

    Friend Shared Sub RememberIdentity(companyDatabase As String, identity As VelratoBranchRememberedIdentity)
        ' Identities without a capture time are ignored.
        If identity Is Nothing OrElse identity.IdentityCapturedTicks <= 0L OrElse String.IsNullOrWhiteSpace(companyDatabase) Then Return
        SyncLock Gate
            ' Never creates the file; the identity is only attached to a profile that was already
            ' saved.
            If Not File.Exists(FilePath) Then Return
            Using stream = OpenWriter()
                ' ReadFile has no catch, so an unreadable file makes this and the other small
                ' updaters throw instead of writing.
                Dim items = ReadFileForWrite()
                Dim existing = items.Find(Function(r) String.Equals(r.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase))
                ' Uses a strict less-than, so an identity with the same capture time overwrites
                ' the stored one.
                If existing Is Nothing OrElse identity.IdentityCapturedTicks < existing.IdentityCapturedTicks Then Return
                identity.CopyIdentityTo(existing)
                WriteFile(items)
            End Using
        End SyncLock
    End Sub

    Public Shared Sub NoteMark(companyDatabase As String, mark As Guid?)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return
            Using stream = OpenWriter()
                Dim items = ReadFileForWrite()
                Dim existing = items.Find(Function(r) String.Equals(r.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase))
                If existing Is Nothing Then Return
                ' Nothing clears the mark.
                Dim value = If(mark.HasValue, mark.Value, Guid.Empty)
                ' Skips the write when nothing would change. An unchanged mark that has not been
                ' verified yet (ticks 0) is still rewritten to stamp a verified time.
                If existing.CompanyMark = value AndAlso (value = Guid.Empty OrElse existing.MarkVerifiedTicks > 0L) Then Return
                existing.CompanyMark = value
                ' An empty mark always carries verified ticks of 0, matching what Save stores.
                existing.MarkVerifiedTicks = If(value = Guid.Empty, 0L, DateTime.UtcNow.Ticks)
                WriteFile(items)
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns True whenever the record exists, even if the value was already set. Returns False
    ''' for a blank name, a missing file or an unknown key.
    ''' </summary>
    Public Shared Function SetAlwaysLocal(companyDatabase As String, value As Boolean) As Boolean
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return False
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return False
            Using stream = OpenWriter()
                Dim items = ReadFileForWrite()
                Dim existing = items.Find(Function(r) String.Equals(r.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase))
                If existing Is Nothing Then Return False
                If existing.AlwaysLocal <> value Then
                    existing.AlwaysLocal = value
                    WriteFile(items)
                End If
                Return True
            End Using
        End SyncLock
    End Function

    ''' <summary>Maintains only <c>LastSyncUtc</c>, never the identity.</summary>
    Public Shared Sub NoteSynced(companyDatabase As String, whenUtc As DateTime)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return
            Using stream = OpenWriter()
                Dim items = ReadFileForWrite()
                Dim existing = items.Find(Function(r) String.Equals(r.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase))
                If existing Is Nothing Then Return
                ' Keeps the later of the two times; ToUniversalTime treats an Unspecified kind as
                ' local time. The file is rewritten even when the time does not change.
                existing.LastSyncTicks = Math.Max(existing.LastSyncTicks, whenUtc.ToUniversalTime().Ticks)
                WriteFile(items)
            End Using
        End SyncLock
    End Sub

    Public Shared Sub Remove(companyDatabase As String)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        Dim corrupt As Boolean
        SyncLock Gate
            ' With no file, the cache is marked as having no file before returning.
            If Not File.Exists(FilePath) Then
                _state = 1
                Return
            End If
            Using stream = OpenWriter()
                Dim items = ReadFileForReplace(corrupt)
                ' Nothing to delete: returns without rewriting the file.
                If Not corrupt AndAlso items.RemoveAll(Function(r) String.Equals(r.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase)) = 0 Then Return
                ' A corrupt file, or removing the last record, deletes the file instead of writing
                ' an empty list.
                If corrupt OrElse items.Count = 0 Then
                    File.Delete(FilePath)
                    _state = 1
                    _items = New List(Of VelratoBranchProfileRecord)()
                Else
                    WriteFile(items)
                End If
            End Using
        End SyncLock
    End Sub

    ''' <summary>Records the last time this database was refreshed.</summary>
    Public Shared Sub NoteRefreshed(companyDatabase As String, whenUtc As DateTime)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return
            Using stream = OpenWriter()
                Dim items = ReadFileForWrite()
                Dim existing As VelratoBranchProfileRecord = Nothing
                ' Takes the last matching record, whereas Find elsewhere takes the first; the two
                ' agree while keys stay unique.
                For Each rec In items
                    If String.Equals(rec.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase) Then
                        existing = rec
                    End If
                Next
                If existing Is Nothing Then Return
                ' Like NoteSynced, the refresh time only moves forward.
                existing.LastRefreshTicks = Math.Max(existing.LastRefreshTicks, whenUtc.ToUniversalTime().Ticks)
                WriteFile(items)
            End Using
        End SyncLock
    End Sub

    ' -- private helpers ------------------------------------------------------------------------

    Private Shared Function ToProfile(record As VelratoBranchProfileRecord) As VelratoBranchLocalProfile
        ' The identity is copied into a new object so the returned profile does not share it with
        ' the cached record.
        Dim remembered As New VelratoBranchRememberedIdentity()
        record.CopyIdentityTo(remembered)
        Return New VelratoBranchLocalProfile() With {
            .RememberedIdentity = remembered,
            .CompanyDatabase = record.CompanyDatabase,
            .CompanyName = record.CompanyName,
            .Server = record.Server,
            .Database = record.Database,
            .Login = record.Login,
            .LoginPassword = record.Password,
            .BranchID = record.BranchID,
            .BranchName = record.BranchName,
            .IsServerPc = record.IsServerPc,
            .CompanyMark = record.CompanyMark,
            .AlwaysLocal = record.AlwaysLocal,
            .LastSyncUtc = If(record.LastSyncTicks <= 0L, CType(Nothing, DateTime?), New DateTime(record.LastSyncTicks, DateTimeKind.Utc)),
            .LastRefreshUtc = If(record.LastRefreshTicks <= 0L, CType(Nothing, DateTime?), New DateTime(record.LastRefreshTicks, DateTimeKind.Utc))}
    End Function

    Private Shared Sub EnsureLoaded()
        ' Caller must hold Gate; every use in this class does.
        Dim target = FilePath
        ' A missing file is not read again while the path stays the same. Once a file exists
        ' at the path, state 1 reads it again.
        If _state = 1 AndAlso String.Equals(_stampPath, target, StringComparison.OrdinalIgnoreCase) AndAlso Not File.Exists(target) Then Return

        ' Cache hit: same path and unchanged write time. File.GetLastWriteTimeUtc returns a fixed
        ' early date rather than throwing for a deleted file, so a deletion differs from the stamp
        ' and falls through to a reload.
        If _state = 2 AndAlso String.Equals(_stampPath, target, StringComparison.OrdinalIgnoreCase) Then
            Try
                If File.GetLastWriteTimeUtc(target) = _stamp Then Return
            Catch ex As IOException
                ' An IOException while checking the time keeps serving the cached list.
                Return
            End Try
        End If

        DiskChecks += 1
        _stampPath = target
        If Not File.Exists(target) Then
            _state = 1
            _items = New List(Of VelratoBranchProfileRecord)()
        Else
            Try
                ' The stamp is taken before reading, so a write made during the read leaves an
                ' older stamp and causes another reread next time.
                Dim stamp = File.GetLastWriteTimeUtc(target)
                _items = ReadFile(target)
                _stamp = stamp
                _state = 2
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                _items = New List(Of VelratoBranchProfileRecord)()
                _state = 1
            End Try
        End If
    End Sub

    Private Shared Function ReadFile(path As String) As List(Of VelratoBranchProfileRecord)
        ' LocalMachine scope lets any account on this machine unprotect the file, which matches
        ' the machine-wide folder it lives in.
        Dim plain As Byte() = ProtectedData.Unprotect(File.ReadAllBytes(path), Entropy, DataProtectionScope.LocalMachine)
        Using stream As New MemoryStream(plain)
            Dim holder = TryCast(New DataContractJsonSerializer(GetType(VelratoBranchProfileFile)).ReadObject(stream), VelratoBranchProfileFile)
            If holder Is Nothing OrElse holder.Items Is Nothing Then Return New List(Of VelratoBranchProfileRecord)()
            ' Records that are null or have a blank key are dropped, so every cached record can be
            ' looked up.
            holder.Items.RemoveAll(Function(r) r Is Nothing OrElse String.IsNullOrWhiteSpace(r.CompanyDatabase))
            Return holder.Items
        End Using
    End Function

    ' Serializes this store's writers across processes. The in-process SyncLock cannot,
    ' and the read-modify-write (read the whole file, change one record, write the whole
    ' file) loses a concurrent change by the other process without it.
    Private Shared Function OpenWriter() As FileStream
        EnsureFolder(Root)
        Dim lockFile = Path.Combine(Root, "branch-profile.write.lock")
        Dim watch = Stopwatch.StartNew()
        Do
            Try
                ' FileShare.None makes the open fail with IOException while another process holds
                ' the lock. Retries every 20 ms, and once 1500 ms have passed the filter no longer
                ' matches and the exception reaches the caller.
                Return New FileStream(lockFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            Catch ex As IOException When watch.ElapsedMilliseconds < 1500L
                Thread.Sleep(20)
            End Try
        Loop
    End Function

    ' The working set of a read-modify-write, read inside the writer's own OpenWriter
    ' window, so it sees everything committed before it.
    Private Shared Function ReadFileForWrite() As List(Of VelratoBranchProfileRecord)
        ' A missing file reads as an empty list.
        If Not File.Exists(FilePath) Then Return New List(Of VelratoBranchProfileRecord)()
        Return ReadFile(FilePath)
    End Function

    Private Shared Function ReadFileForReplace() As List(Of VelratoBranchProfileRecord)
        Dim corrupt As Boolean
        Return ReadFileForReplace(corrupt)
    End Function

    Private Shared Sub WriteFile(items As List(Of VelratoBranchProfileRecord))
        Dim folder = Root
        EnsureFolder(folder)

        Dim plain As Byte()
        Using stream As New MemoryStream()
            Dim holder As New VelratoBranchProfileFile() With {.Items = items}
            Dim serializer As New DataContractJsonSerializer(GetType(VelratoBranchProfileFile))
            serializer.WriteObject(stream, holder)
            plain = stream.ToArray()
        End Using

        Dim target = FilePath
        ' A random 8-character suffix keeps temp files from different writers apart in the same
        ' folder.
        Dim temp = target & "." & Guid.NewGuid().ToString("N").Substring(0, 8) & ".tmp"
        File.WriteAllBytes(temp, ProtectedData.Protect(plain, Entropy, DataProtectionScope.LocalMachine))
        Try
            If File.Exists(target) Then
                ' File.Replace swaps the new content in over the existing file. The first save has
                ' no target, so it uses Move instead.
                File.Replace(temp, target, Nothing)
            Else
                File.Move(temp, target)
            End If
        Finally
            Try
                ' Removes the temp file if Replace or Move failed to consume it; a failure to
                ' delete it is ignored so the original error is not hidden.
                If File.Exists(temp) Then File.Delete(temp)
            Catch ex As IOException
            End Try
        End Try
        ' Only reached after a successful swap. The cache then holds exactly what was written, and
        ' the fresh stamp lets EnsureLoaded skip rereading it.
        _items = items
        _stampPath = target
        _stamp = File.GetLastWriteTimeUtc(target)
        _state = 2
    End Sub

    ''' <summary>
    ''' Returns True only for an Allow rule, inherited or explicit, on the given SID that grants
    ''' every Modify bit and carries ObjectInherit. A deny rule does not affect the result.
    ''' </summary>
    Private Shared Function UsersMayModify(security As DirectorySecurity, users As SecurityIdentifier) As Boolean
        For Each rule As FileSystemAccessRule In security.GetAccessRules(True, True, GetType(SecurityIdentifier))
            If rule.AccessControlType = AccessControlType.Allow AndAlso _
               users.Equals(rule.IdentityReference) AndAlso _
               (rule.FileSystemRights And FileSystemRights.Modify) = FileSystemRights.Modify AndAlso _
               (rule.InheritanceFlags And InheritanceFlags.ObjectInherit) = InheritanceFlags.ObjectInherit Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
