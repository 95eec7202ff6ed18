' Keeps one branch connection profile per company database in a single file, encrypted with
' machine-scope DPAPI, and caches its records in shared fields. Readers take Gate and call
' EnsureLoaded, which reloads only when the file path or its last-write time differs from what was
' cached. Writers take Gate, then hold an exclusive lock file from OpenWriter so other processes
' cannot interleave. They re-read the file from disk, change the record whose trimmed company
' database matches ignoring case, and call WriteFile, which swaps in a temp file and refreshes the
' cache.
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Json
Imports System.Security.Principal
Imports System.Threading

Public NotInheritable Class VelratoBranchProfileStore
    Public Const FileName As String = "branch-profile.dat"

    ''' <summary>
    ''' 0 after start or ResetCache, 1 when the file is missing or could not be read, and 2 when
    ''' _items holds the file's records.
    ''' </summary>
    Private Shared _state As Integer
    ''' <summary>
    ''' The same extra entropy is passed to Protect and Unprotect; a file protected with other bytes
    ''' cannot be read back.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("VelratoBranch|profile|v1")
    ''' <summary>
    ''' Serializes use of the cached fields inside this process; the lock file from OpenWriter
    ''' covers other processes.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()
    Private Shared _items As New List(Of SilaBranchProfileRecord)
    ''' <summary>
    ''' Last-write time of the file when _items was read or written; a different time on disk forces
    ''' a reload.
    ''' </summary>
    Private Shared _stamp As Date = Date.MinValue
    ''' <summary>
    ''' Path the cache belongs to, so a change of Root also forces a reload.
    ''' </summary>
    Private Shared _stampPath As String = String.Empty

    ''' <summary>
    ''' Counts the EnsureLoaded calls that went to disk; ResetCache sets it back to 0.
    ''' </summary>
    Friend Shared DiskChecks As Integer
    Friend Shared RootOverride As String

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Resolution order: RootOverride, then a non-blank environment variable, then a folder under
    ''' common application data.
    ''' </summary>
    Public Shared ReadOnly Property Root As String
        Get
            If Not String.IsNullOrEmpty(RootOverride) Then
                Return RootOverride
            End If
            Dim overridePath As String = Environment.GetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT")
            If Not String.IsNullOrWhiteSpace(overridePath) Then
                Return overridePath
            End If
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                "Velrato Technology", "TelvaBex", "Branch")
        End Get
    End Property

    Public Shared ReadOnly Property FilePath As String
        Get
            Return Path.Combine(Root, FileName)
        End Get
    End Property

    ''' <summary>
    ''' Clears the cache so the next read goes back to disk.
    ''' </summary>
    Friend Shared Sub ResetCache()
        SyncLock Gate
            _state = 0
            _items = New List(Of SilaBranchProfileRecord)()
            _stamp = Date.MinValue
            _stampPath = String.Empty
            DiskChecks = 0
        End SyncLock
    End Sub

    ''' <summary>
    ''' A missing or unreadable file gives False, as does a file with no records.
    ''' </summary>
    Public Shared Function HasAny() As Boolean
        SyncLock Gate
            EnsureLoaded()
            Return _state = 2 AndAlso _items.Count > 0
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the first record whose CompanyDatabase equals the trimmed argument ignoring case, as
    ''' a new profile from ToProfile. Returns Nothing for a blank name, an unusable file or no
    ''' match.
    ''' </summary>
    Public Shared Function TryLoad(companyDatabase As String) As SilaBranchLocalProfile
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return Nothing

        SyncLock Gate
            EnsureLoaded()
            If _state <> 2 Then Return Nothing

            For Each record In _items
                If String.Equals(record.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    Return ToProfile(record)
                End If
            Next
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>
    ''' An unusable file gives an empty list, not Nothing.
    ''' </summary>
    Public Shared Function ListAll() As List(Of SilaBranchLocalProfile)
        Dim result As New List(Of SilaBranchLocalProfile)()

        SyncLock Gate
            EnsureLoaded()
            If _state <> 2 Then Return result

            For Each record In _items
                result.Add(ToProfile(record))
            Next
        End SyncLock

        Return result
    End Function

    ''' <summary>
    ''' Replaces the record of this company database. Because ReadFileForReplace treats a file that
    ''' cannot be decrypted or parsed as empty, Save then writes a file holding only this record.
    ''' </summary>
    Public Shared Sub Save(profile As SilaBranchLocalProfile, password As String)
        If profile Is Nothing Then Throw New ArgumentNullException(NameOf(profile))
        If String.IsNullOrWhiteSpace(profile.CompanyDatabase) Then Throw New ArgumentException(NameOf(profile.CompanyDatabase))
        If String.IsNullOrWhiteSpace(profile.Server) OrElse String.IsNullOrWhiteSpace(profile.Database) Then
            Throw New ArgumentException("Server/Database")
        End If

        SyncLock Gate
            Using OpenWriter()
                Dim records = ReadFileForReplace()
                Dim currentDb As String = profile.CompanyDatabase.Trim()
                Dim existing = records.Find(Function(r) String.Equals(r.CompanyDatabase, currentDb, StringComparison.OrdinalIgnoreCase))
                ' MarkVerifiedTicks is stamped with the current time only when a non-empty mark is
                ' given.
                Dim created = New SilaBranchProfileRecord With {
                    .CompanyDatabase = profile.CompanyDatabase.Trim(),
                    .CompanyName = If(profile.CompanyName, String.Empty),
                    .Server = profile.Server.Trim(),
                    .Database = profile.Database.Trim(),
                    .Login = If(profile.Login, String.Empty).Trim(),
                    .Password = If(password, String.Empty),
                    .BranchID = profile.BranchID,
                    .BranchName = If(profile.BranchName, String.Empty),
                    .IsServerPc = profile.IsServerPc,
                    .LastRefreshTicks = If(profile.LastRefreshUtc Is Nothing, 0L, profile.LastRefreshUtc.Value.ToUniversalTime().Ticks),
                    .CompanyMark = profile.CompanyMark,
                    .MarkVerifiedTicks = If(profile.CompanyMark <> Guid.Empty, DateTime.UtcNow.Ticks, 0L),
                    .AlwaysLocal = profile.AlwaysLocal,
                    .LastSyncTicks = If(profile.LastSyncUtc Is Nothing, 0L, profile.LastSyncUtc.Value.ToUniversalTime().Ticks)
                }
                ' Merging with the stored record: identity and AlwaysLocal always come from it,
                ' and LastSyncTicks takes the later value. For example, stored 500 and given 300
                ' gives 500. Refresh time and a missing mark are inherited only when server and
                ' database are unchanged ignoring case.
                If existing IsNot Nothing Then
                    existing.CopyIdentityTo(created)
                    created.AlwaysLocal = existing.AlwaysLocal
                    created.LastSyncTicks = Math.Max(existing.LastSyncTicks, created.LastSyncTicks)
                    If String.Equals(existing.Server, created.Server, StringComparison.OrdinalIgnoreCase) AndAlso
                       String.Equals(existing.Database, created.Database, StringComparison.OrdinalIgnoreCase) Then
                        created.LastRefreshTicks = Math.Max(existing.LastRefreshTicks, created.LastRefreshTicks)
                        If created.CompanyMark = Nothing Then
                            created.CompanyMark = existing.CompanyMark
                            created.MarkVerifiedTicks = existing.MarkVerifiedTicks
                        End If
                    End If
                    records.Remove(existing)
                End If
                ' A remembered identity on the profile wins only when its capture ticks are
                ' strictly newer than the identity already on created.
                If profile.RememberedIdentity IsNot Nothing AndAlso
                   profile.RememberedIdentity.IdentityCapturedTicks > created.IdentityCapturedTicks Then
                    profile.RememberedIdentity.CopyIdentityTo(created)
                End If
                records.Add(created)
                WriteFile(records)
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' Does nothing without a file or record, or when the given identity is older than the stored
    ''' one; equal ticks still overwrite. ReadFileForWrite lets an unreadable file throw instead of
    ''' replacing it.
    ''' </summary>
    Friend Shared Sub RememberIdentity(companyDatabase As String, identity As SilaBranchRememberedIdentity)
        If identity Is Nothing OrElse identity.IdentityCapturedTicks <= 0 OrElse String.IsNullOrWhiteSpace(companyDatabase) Then Return
        Dim currentDb As String = companyDatabase
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return
            Using OpenWriter()
                Dim records = ReadFileForWrite()
                Dim existing = records.Find(Function(r) String.Equals(r.CompanyDatabase, currentDb.Trim(), StringComparison.OrdinalIgnoreCase))
                If existing Is Nothing OrElse identity.IdentityCapturedTicks < existing.IdentityCapturedTicks Then Return
                identity.CopyIdentityTo(existing)
                WriteFile(records)
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' An absent mark clears the stored mark. The write is skipped when the mark is unchanged and
    ''' either empty or already verified. A stored non-empty mark with MarkVerifiedTicks 0 therefore
    ''' gets stamped now.
    ''' </summary>
    Public Shared Sub NoteMark(companyDatabase As String, mark As Guid?)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        Dim currentDb As String = companyDatabase
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return
            Using OpenWriter()
                Dim records = ReadFileForWrite()
                Dim existing = records.Find(Function(r) String.Equals(r.CompanyDatabase, currentDb.Trim(), StringComparison.OrdinalIgnoreCase))
                If existing Is Nothing Then Return
                Dim value As Guid = If(mark IsNot Nothing AndAlso mark.HasValue, mark.Value, Nothing)
                If existing.CompanyMark = value AndAlso (value = Nothing OrElse existing.MarkVerifiedTicks > 0L) Then Return
                existing.CompanyMark = value
                existing.MarkVerifiedTicks = If(value = Nothing, 0L, DateTime.UtcNow.Ticks)
                WriteFile(records)
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns False when there is no file or no matching record. Otherwise returns True, writing
    ''' the file only when the flag actually changes.
    ''' </summary>
    Public Shared Function SetAlwaysLocal(companyDatabase As String, value As Boolean) As Boolean
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return False
        Dim currentDb As String = companyDatabase
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return False
            Using OpenWriter()
                Dim records = ReadFileForWrite()
                Dim existing = records.Find(Function(r) String.Equals(r.CompanyDatabase, currentDb.Trim(), StringComparison.OrdinalIgnoreCase))
                If existing Is Nothing Then Return False
                If existing.AlwaysLocal <> value Then
                    existing.AlwaysLocal = value
                    WriteFile(records)
                End If
                Return True
            End Using
        End SyncLock
    End Function

    ''' <summary>
    ''' Stores the later of the saved and given times, converted to UTC; the file is rewritten even
    ''' when the value stays the same.
    ''' </summary>
    Public Shared Sub NoteSynced(companyDatabase As String, whenUtc As Date)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        Dim currentDb As String = companyDatabase
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return
            Using OpenWriter()
                Dim records = ReadFileForWrite()
                Dim existing = records.Find(Function(r) String.Equals(r.CompanyDatabase, currentDb.Trim(), StringComparison.OrdinalIgnoreCase))
                If existing Is Nothing Then Return
                existing.LastSyncTicks = Math.Max(existing.LastSyncTicks, whenUtc.ToUniversalTime().Ticks)
                WriteFile(records)
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns without writing when the file is readable but no record matches. An unreadable file,
    ''' or one left with no records, is deleted instead of written, and the cache is emptied with
    ''' state 1.
    ''' </summary>
    Public Shared Sub Remove(companyDatabase As String)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        Dim currentDb As String = companyDatabase
        SyncLock Gate
            If Not File.Exists(FilePath) Then
                _state = 1
                Return
            End If
            Using OpenWriter()
                Dim unreadable As Boolean
                Dim records = ReadFileForReplace(unreadable)
                If Not unreadable AndAlso records.RemoveAll(Function(r) String.Equals(r.CompanyDatabase, currentDb.Trim(), StringComparison.OrdinalIgnoreCase)) = 0 Then Return
                If unreadable OrElse records.Count = 0 Then
                    File.Delete(FilePath)
                    _state = 1
                    _items = New List(Of SilaBranchProfileRecord)()
                Else
                    WriteFile(records)
                End If
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' The loop keeps the last matching record, and the later of the stored and given refresh times
    ''' is saved.
    ''' </summary>
    Public Shared Sub NoteRefreshed(companyDatabase As String, whenUtc As Date)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        SyncLock Gate
            If Not File.Exists(FilePath) Then Return
            Using OpenWriter()
                Dim records = ReadFileForWrite()
                Dim existing As SilaBranchProfileRecord = Nothing
                For Each candidate In records
                    If String.Equals(candidate.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase) Then
                        existing = candidate
                    End If
                Next
                If existing Is Nothing Then Return
                existing.LastRefreshTicks = Math.Max(existing.LastRefreshTicks, whenUtc.ToUniversalTime().Ticks)
                WriteFile(records)
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' Tick values of 0 or less become Nothing; positive ticks are read as UTC dates. The identity
    ''' is copied into a new object, not shared with the record.
    ''' </summary>
    Private Shared Function ToProfile([record] As SilaBranchProfileRecord) As SilaBranchLocalProfile
        Dim remembered = New SilaBranchRememberedIdentity()
        [record].CopyIdentityTo(remembered)
        Return New SilaBranchLocalProfile With {
            .RememberedIdentity = remembered,
            .CompanyDatabase = [record].CompanyDatabase,
            .CompanyName = [record].CompanyName,
            .Server = [record].Server,
            .Database = [record].Database,
            .Login = [record].Login,
            .LoginPassword = [record].Password,
            .BranchID = [record].BranchID,
            .BranchName = [record].BranchName,
            .IsServerPc = [record].IsServerPc,
            .CompanyMark = [record].CompanyMark,
            .AlwaysLocal = [record].AlwaysLocal,
            .LastSyncUtc = If([record].LastSyncTicks <= 0, New DateTime?(), New DateTime?(New DateTime([record].LastSyncTicks, DateTimeKind.Utc))),
            .LastRefreshUtc = If([record].LastRefreshTicks <= 0, New DateTime?(), New DateTime?(New DateTime([record].LastRefreshTicks, DateTimeKind.Utc)))
        }
    End Function

    ''' <summary>
    ''' Must run under Gate. State 1 is kept only while the file is still missing, so a present but
    ''' unreadable file is retried on every call. An IOException while reading the write time keeps
    ''' the current cache.
    ''' </summary>
    Private Shared Sub EnsureLoaded()
        Dim path As String = FilePath
        If _state = 1 AndAlso String.Equals(_stampPath, path, StringComparison.OrdinalIgnoreCase) AndAlso Not File.Exists(path) Then Return

        If _state = 2 AndAlso String.Equals(_stampPath, path, StringComparison.OrdinalIgnoreCase) Then
            Try
                If File.GetLastWriteTimeUtc(path) = _stamp Then Return
            Catch ex As IOException
                Return
            End Try
        End If

        DiskChecks += 1
        _stampPath = path

        If Not File.Exists(path) Then
            _state = 1
            _items = New List(Of SilaBranchProfileRecord)()
            Return
        End If

        Try
            ' The stamp is taken before reading, so a write landing in between leaves an older
            ' stamp and causes one more reload later.
            Dim stamp As Date = File.GetLastWriteTimeUtc(path)
            _items = ReadFile(path)
            _stamp = stamp
            _state = 2
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch profile unreadable: " & ex.GetType().Name)
            _items = New List(Of SilaBranchProfileRecord)()
            _state = 1
        End Try
    End Sub

    Private Shared Function ReadFile(path As String) As List(Of SilaBranchProfileRecord)
        ' Decryption and deserialization errors propagate to the caller. Null records and records
        ' with a blank CompanyDatabase are dropped.
        Dim json As Byte() = ProtectedData.Unprotect(File.ReadAllBytes(path), Entropy, DataProtectionScope.LocalMachine)
        Using stream As New MemoryStream(json)
            Dim box = TryCast(New DataContractJsonSerializer(GetType(SilaBranchProfileFile)).ReadObject(stream), SilaBranchProfileFile)
            If box Is Nothing OrElse box.Items Is Nothing Then Return New List(Of SilaBranchProfileRecord)()
            box.Items.RemoveAll(Function(r) r Is Nothing OrElse String.IsNullOrWhiteSpace(r.CompanyDatabase))
            Return box.Items
        End Using
    End Function

    ''' <summary>
    ''' Opens the lock file with no sharing and retries every 20 ms. Once 1500 ms have passed, the
    ''' IOException propagates. Disposing the returned stream releases the lock; the lock file
    ''' itself stays on disk.
    ''' </summary>
    Private Shared Function OpenWriter() As FileStream
        EnsureFolder(Root)
        Dim lockPath As String = Path.Combine(Root, "branch-profile.write.lock")
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Return New FileStream(lockPath, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            Catch ex As IOException When watch.ElapsedMilliseconds < 1500
                Thread.Sleep(20)
            End Try
        Loop
    End Function

    ''' <summary>
    ''' A missing file gives an empty list, but read errors propagate, so in-place updates never
    ''' overwrite a file they could not read.
    ''' </summary>
    Private Shared Function ReadFileForWrite() As List(Of SilaBranchProfileRecord)
        If Not File.Exists(FilePath) Then Return New List(Of SilaBranchProfileRecord)()
        Return ReadFile(FilePath)
    End Function

    ''' <summary>
    ''' Only decryption, serialization and XML errors are turned into an empty list with unreadable
    ''' set to True; other errors still propagate.
    ''' </summary>
    Private Shared Function ReadFileForReplace(Optional ByRef unreadable As Boolean = Nothing) As List(Of SilaBranchProfileRecord)
        unreadable = False
        If Not File.Exists(FilePath) Then Return New List(Of SilaBranchProfileRecord)()
        Try
            Return ReadFile(FilePath)
        Catch ex As Exception When TypeOf ex Is CryptographicException OrElse
                                   TypeOf ex Is Runtime.Serialization.SerializationException OrElse
                                   TypeOf ex Is System.Xml.XmlException
            Trace.WriteLine("Branch profile unreadable, replacing it: " & ex.GetType().Name)
            unreadable = True
            Return New List(Of SilaBranchProfileRecord)()
        End Try
    End Function

    Private Shared Sub WriteFile(items As List(Of SilaBranchProfileRecord))
        EnsureFolder(Root)
        Dim json As Byte()
        Using stream As New MemoryStream()
            Dim box As New SilaBranchProfileFile With {.Items = items}
            Call New DataContractJsonSerializer(GetType(SilaBranchProfileFile)).WriteObject(stream, box)
            json = stream.ToArray()
        End Using
        Dim path As String = FilePath
        ' A random eight-character suffix keeps concurrent temp files apart.
        Dim tempPath As String = path & "." & Guid.NewGuid().ToString("N").Substring(0, 8) & ".tmp"
        File.WriteAllBytes(tempPath, ProtectedData.Protect(json, Entropy, DataProtectionScope.LocalMachine))
        Try
            If File.Exists(path) Then
                ' Replacing or moving a complete temp file keeps readers from seeing a
                ' half-written profile file.
                File.Replace(tempPath, path, Nothing)
            Else
                File.Move(tempPath, path)
            End If
        Finally
            Try
                ' Removes the temp file if the swap failed; a failure to delete it is ignored.
                If File.Exists(tempPath) Then File.Delete(tempPath)
            Catch ex As IOException
            End Try
        End Try
        ' The cache adopts the written list and its new write time, so the next EnsureLoaded does
        ' not read it again.
        _items = items
        _stampPath = path
        _stamp = File.GetLastWriteTimeUtc(path)
        _state = 2
    End Sub

    ''' <summary>
    ''' A new folder gets a protected access list with no inherited rules: full control for SYSTEM
    ''' and Administrators, and Modify for the current user. An existing folder is only changed when
    ''' no allow rule already gives Users Modify with object inheritance. In both cases Users gains
    ''' Modify, and access-control errors are only traced, so the store keeps working.
    ''' </summary>
    Private Shared Sub EnsureFolder(folder As String)
        Dim createdNow As Boolean = Not Directory.Exists(folder)
        Dim info = If(createdNow, Directory.CreateDirectory(folder), New DirectoryInfo(folder))
        Try
            Dim inherit As InheritanceFlags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            Dim users As New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)
            Dim security As DirectorySecurity
            If createdNow Then
                security = New DirectorySecurity()
                security.SetAccessRuleProtection(True, False)
                security.AddAccessRule(New FileSystemAccessRule(
                    New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), FileSystemRights.FullControl,
                    inherit, PropagationFlags.None, AccessControlType.Allow))
                security.AddAccessRule(New FileSystemAccessRule(
                    New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing), FileSystemRights.FullControl,
                    inherit, PropagationFlags.None, AccessControlType.Allow))
                Dim owner = WindowsIdentity.GetCurrent().User
                If owner IsNot Nothing Then
                    security.AddAccessRule(New FileSystemAccessRule(owner, FileSystemRights.Modify, inherit,
                        PropagationFlags.None, AccessControlType.Allow))
                End If
            Else
                security = info.GetAccessControl()
                If UsersMayModify(security, users) Then Return
            End If
            security.AddAccessRule(New FileSystemAccessRule(users, FileSystemRights.Modify, inherit,
                PropagationFlags.None, AccessControlType.Allow))
            info.SetAccessControl(security)
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is IOException OrElse
                                   TypeOf ex Is InvalidOperationException
            Trace.WriteLine("Branch profile folder ACL: " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function UsersMayModify(security As DirectorySecurity, users As SecurityIdentifier) As Boolean
        ' Both explicit and inherited rules are checked.
        For Each rule As FileSystemAccessRule In security.GetAccessRules(True, True, GetType(SecurityIdentifier))
            If rule.AccessControlType = AccessControlType.Allow AndAlso users.Equals(rule.IdentityReference) AndAlso
               (rule.FileSystemRights And FileSystemRights.Modify) = FileSystemRights.Modify AndAlso
               (rule.InheritanceFlags And InheritanceFlags.ObjectInherit) = InheritanceFlags.ObjectInherit Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
