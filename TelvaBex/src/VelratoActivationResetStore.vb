Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class VelratoActivationResetStore
    ''' <summary>
    ''' Shared by all instances and threads and guarded by PendingSync: primaries with a reset in
    ''' progress in this process, compared case-insensitively.
    ''' </summary>
    Private Shared ReadOnly PendingSync As New Object
    Private Shared ReadOnly PendingPrimaries As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _files As String()
    Private ReadOnly _marker As String
    Private ReadOnly _fallbackMarker As String
    Private ReadOnly _entropy As Byte()

    Public Sub New(primary As String, legacy As String, mirror As String)
        ' The order matters: index 0 is the primary, which keys the pending set, the marker and
        ' the entropy, and index 3 is the mirror, which hosts the fallback marker.
        _files = {Path.GetFullPath(primary), Path.GetFullPath(primary & ".lkg"), Path.GetFullPath(legacy), Path.GetFullPath(mirror)}
        _marker = _files(0) & ".reset-pending"
        _fallbackMarker = _files(3) & ".reset-pending"
        ' Entropy depends on the primary's full path, so markers and witnesses protected for one
        ' primary cannot be unprotected with another primary's entropy.
        _entropy = Encoding.UTF8.GetBytes("VelratoActivationReset/v1/" & _files(0).ToUpperInvariant())
    End Sub

    Public ReadOnly Property IsPending As Boolean
        Get
            Dim attributes As FileAttributes
            SyncLock PendingSync
                ' The in-process flag is checked first, so a reset whose marker writes both failed
                ' still blocks recovery until this process purges successfully.
                If PendingPrimaries.Contains(_files(0)) Then Return True
            End SyncLock
            EnsureSafePath(_fallbackMarker)
            ' A marker counts only while its stamp differs from the one recorded by
            ' AcceptSavedReplacement; EnsureSafePath can throw IOException here.
            If TryGetAttributes(_fallbackMarker, attributes) AndAlso Not WasReplaced(_fallbackMarker) Then Return True
            EnsureSafePath(_marker)
            Return TryGetAttributes(_marker, attributes) AndAlso Not WasReplaced(_marker)
        End Get
    End Property

    Public Function ClearStaleMarkers(activationStartedUtc As Date, Optional installationFolders As IEnumerable(Of String) = Nothing) As Boolean
        Dim targets As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {_marker, _fallbackMarker}
        If installationFolders IsNot Nothing Then
            For Each folder As String In installationFolders
                If Not String.IsNullOrWhiteSpace(folder) Then
                    targets.Add(Path.Combine(Path.GetFullPath(folder), "UserLic.dll.reset-pending"))
                    targets.Add(Path.Combine(Path.GetFullPath(folder), "VelratoJson", "UserLic", "VelratoJson.data.reset-pending"))
                End If
            Next
        End If

        Dim cleared As Boolean = True
        For Each target As String In targets
            Try
                EnsureSafePath(target)
                Dim attributes As FileAttributes
                ' A missing marker needs no clearing and does not spoil the result.
                If Not TryGetAttributes(target, attributes) Then Continue For
                ' A marker written after activation started belongs to a later reset and is kept;
                ' with activation at 10:00 and a marker written at 10:05, this returns False.
                If (attributes And FileAttributes.Directory) <> 0 OrElse File.GetLastWriteTimeUtc(target) > activationStartedUtc Then
                    cleared = False
                    Continue For
                End If
                Dim failure As Exception = Nothing
                TryDelete(target, failure)
                If failure IsNot Nothing Then cleared = False
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                cleared = False
            End Try
        Next

        ' The in-process flag is dropped only when every target was absent or deleted.
        If cleared Then
            SyncLock PendingSync
                PendingPrimaries.Remove(_files(0))
            End SyncLock
        End If
        Return cleared
    End Function

    Public Sub AcceptSavedReplacement()
        ' Each stamp is creation ticks, write ticks and length, or MISSING, for the primary marker
        ' and then the fallback marker; WasReplaced relies on this order.
        Dim witness As String = MarkerStamp(_marker) & vbLf & MarkerStamp(_fallbackMarker)
        Dim [protected] As Byte() = ProtectedData.Protect(Encoding.UTF8.GetBytes(witness), _entropy, DataProtectionScope.LocalMachine)
        Dim witnessFile As String = _files(0) & ".reset-replaced"
        EnsureSafePath(witnessFile)
        Dim witnessStore As New SilaActivationDurableFileStore(witnessFile, Nothing)
        witnessStore.SaveAndVerify([protected])
        ' The witness is read back and decrypted, so one that cannot be unprotected or does not
        ' match fails here instead of leaving the markers pending.
        If Not String.Equals(Encoding.UTF8.GetString(ProtectedData.Unprotect(File.ReadAllBytes(witnessFile), _entropy, DataProtectionScope.LocalMachine)), witness, StringComparison.Ordinal) Then
            Throw New IOException("Replacement witness verification failed.")
        End If
        SyncLock PendingSync
            PendingPrimaries.Remove(_files(0))
        End SyncLock
        ' Deletion failures do not fail this call, because the markers already count as replaced
        ' and a later RetryReplacementCleanup can remove them.
        RetryReplacementCleanup()
    End Sub

    Public Function RetryReplacementCleanup() As Boolean
        Dim success As Boolean = True
        For Each marker In {_marker, _fallbackMarker}
            ' Only markers whose current stamp matches the witness are deleted; a marker rewritten
            ' since then stays as a live barrier.
            If WasReplaced(marker) Then
                Dim failure As Exception = Nothing
                TryDelete(marker, failure)
                If failure IsNot Nothing Then success = False
            End If
        Next
        Return success
    End Function

    Private Function WasReplaced(marker As String) As Boolean
        Try
            Dim witnessFile As String = _files(0) & ".reset-replaced"
            If Not File.Exists(witnessFile) Then Return False
            EnsureSafePath(witnessFile)
            ' The first entry stamps the primary marker and the second the fallback marker,
            ' matching AcceptSavedReplacement.
            Dim witness As String() = Encoding.UTF8.GetString(ProtectedData.Unprotect(File.ReadAllBytes(witnessFile), _entropy, DataProtectionScope.LocalMachine)).Split(ControlChars.Lf)
            Dim index As Integer = If(String.Equals(marker, _marker, StringComparison.OrdinalIgnoreCase), 0, 1)
            ' A MISSING entry never matches, so a marker that appears after acceptance stays
            ' pending; read or decrypt errors also mean not replaced.
            Return witness.Length = 2 AndAlso witness(index) <> "MISSING" AndAlso witness(index) = MarkerStamp(marker)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is CryptographicException
            Return False
        End Try
    End Function

    Private Shared Function MarkerStamp(marker As String) As String
        EnsureSafePath(marker)
        Dim attributes As FileAttributes
        If Not TryGetAttributes(marker, attributes) Then Return "MISSING"
        ' Directories get length 0 so the stamp can still be built.
        Dim length As Long = If((attributes And FileAttributes.Directory) <> 0, 0L, New FileInfo(marker).Length)
        Return File.GetCreationTimeUtc(marker).Ticks.ToString(CultureInfo.InvariantCulture) & ":" & File.GetLastWriteTimeUtc(marker).Ticks.ToString(CultureInfo.InvariantCulture) & ":" & length.ToString(CultureInfo.InvariantCulture)
    End Function

    Public Function Execute(confirmServerSuspension As Func(Of Boolean), invalidateMemory As Action) As Boolean
        If invalidateMemory Is Nothing Then Throw New ArgumentNullException(NameOf(invalidateMemory))
        SyncLock PendingSync
            ' The flag goes up before any file work, so in-process recovery is blocked even if
            ' both marker writes fail.
            PendingPrimaries.Add(_files(0))
        End SyncLock
        Try
            WriteMarker(_marker, "LOCAL_PURGE")
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is CryptographicException
            Trace.TraceWarning("Activation reset barrier could not be written: {0}", ex.GetType().Name)
            Try
                ' The fallback marker is written only when writing the primary marker failed.
                WriteMarker(_fallbackMarker, "LOCAL_PURGE")
            Catch fallbackFailure As Exception When TypeOf fallbackFailure Is IOException OrElse TypeOf fallbackFailure Is UnauthorizedAccessException OrElse TypeOf fallbackFailure Is CryptographicException
                Trace.TraceWarning("Activation reset fallback barrier could not be written; in-process recovery remains blocked: {0}", fallbackFailure.GetType().Name)
            End Try
        End Try

        Dim memoryFailure As Exception = Nothing
        Try
            invalidateMemory()
        Catch ex As Exception
            ' The failure is held rather than thrown so the files are still purged;
            ' PurgeConfirmedFiles then throws with it as the inner exception and leaves the
            ' barrier up.
            memoryFailure = ex
        End Try
        PurgeConfirmedFiles(memoryFailure)

        ' Remote suspension runs only after the local purge succeeded, and its outcome is only
        ' traced, so it never changes the result.
        If confirmServerSuspension IsNot Nothing Then
            Try
                If Not confirmServerSuspension() Then Trace.TraceWarning("Local activation reset completed; remote suspension was not confirmed.")
            Catch ex As Exception
                Trace.TraceWarning("Local activation reset completed; remote suspension failed: {0}", ex.GetType().Name)
            End Try
        End If
        ' Reaching here means the purge finished; purge failures propagate as IOException with the
        ' barrier still in place for ResumeConfirmedCleanup.
        Return True
    End Function

    Public Function ResumeConfirmedCleanup(invalidateMemory As Action) As Boolean
        If Not IsPending Then Return False
        ' No server callback is passed, so a resumed cleanup only repeats the local steps.
        Return Execute(Nothing, invalidateMemory)
    End Function

    Private Sub PurgeConfirmedFiles(memoryFailure As Exception)
        For Each target As String In _files
            ' Failures are collected rather than thrown, so every copy is still attempted; only
            ' the first failure is kept.
            TryDelete(target, memoryFailure)
            Try
                Dim folder As String = Path.GetDirectoryName(target)
                EnsureSafePath(folder)
                Dim attributes As FileAttributes
                If TryGetAttributes(folder, attributes) Then
                    For Each leftover As String In Directory.GetFiles(folder, Path.GetFileName(target) & ".*.tmp", SearchOption.TopDirectoryOnly)
                        Dim name As String = Path.GetFileName(leftover)
                        Dim prefix As String = Path.GetFileName(target) & "."
                        Dim token As Guid
                        If Guid.TryParse(name.Substring(prefix.Length, name.Length - prefix.Length - 4), token) Then
                            TryDelete(leftover, memoryFailure)
                        End If
                    Next
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                If memoryFailure Is Nothing Then memoryFailure = ex
            End Try
        Next

        ' The markers stay while any copy or leftover remains, so IsPending keeps reporting the
        ' unfinished reset.
        If memoryFailure IsNot Nothing Then Throw New IOException("Local activation cleanup is incomplete. Retry local cleanup.", memoryFailure)
        TryDelete(_marker, memoryFailure)
        TryDelete(_fallbackMarker, memoryFailure)
        If memoryFailure IsNot Nothing Then Throw New IOException("The local activation reset barrier could not be removed. Retry local cleanup.", memoryFailure)
        ' Cleared last, after both markers are gone.
        SyncLock PendingSync
            PendingPrimaries.Remove(_files(0))
        End SyncLock
    End Sub

    Private Shared Sub TryDelete(target As String, ByRef failure As Exception)
        Try
            EnsureSafePath(target)
            Dim attributes As FileAttributes
            If Not TryGetAttributes(target, attributes) Then Return
            If (attributes And FileAttributes.Directory) <> 0 Then Throw New IOException("An activation file path is a directory.")
            ' Read-only is cleared because File.Delete refuses read-only files.
            If (attributes And FileAttributes.ReadOnly) <> 0 Then File.SetAttributes(target, attributes And Not FileAttributes.ReadOnly)
            File.Delete(target)
            ' Deletion is confirmed by checking the path again; a file still present counts as a
            ' failure.
            If TryGetAttributes(target, attributes) Then Throw New IOException("An activation copy could not be removed.")
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            ' The first failure is kept and later ones are dropped.
            If failure Is Nothing Then failure = ex
        End Try
    End Sub

    Private Shared Function TryGetAttributes(target As String, ByRef attributes As FileAttributes) As Boolean
        Try
            attributes = File.GetAttributes(target)
            Return True
        Catch ex As FileNotFoundException
            Return False
        Catch ex As DirectoryNotFoundException
            Return False
        End Try
    End Function

    Private Sub WriteMarker(marker As String, state As String)
        EnsureSafePath(marker)
        Directory.CreateDirectory(Path.GetDirectoryName(marker))
        Dim [protected] As Byte() = ProtectedData.Protect(Encoding.UTF8.GetBytes(state), _entropy, DataProtectionScope.LocalMachine)
        ' FileMode.Create truncates an existing marker, and Flush(True) pushes the bytes to disk
        ' before the method returns.
        Using stream As New FileStream(marker, FileMode.Create, FileAccess.Write, FileShare.None)
            stream.Write([protected], 0, [protected].Length)
            stream.Flush(True)
        End Using
    End Sub

    Private Shared Sub EnsureSafePath(target As String)
        Dim current As String = Path.GetFullPath(target)
        ' Walks from the full path up to the root, rejecting any existing component that is a
        ' reparse point such as a symbolic link or junction; components that do not exist yet are
        ' skipped.
        While Not String.IsNullOrEmpty(current)
            Dim attributes As FileAttributes
            If TryGetAttributes(current, attributes) AndAlso (attributes And FileAttributes.ReparsePoint) <> 0 Then
                Throw New IOException("Activation reset refuses redirected paths.")
            End If

            Dim parent As String = Path.GetDirectoryName(current)
            ' Stops at the root, where the parent is empty or equal to the current path.
            If String.Equals(parent, current, StringComparison.OrdinalIgnoreCase) Then Exit While
            current = parent
        End While
    End Sub
End Class
