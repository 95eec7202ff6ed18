' Reads the installed program file from an application folder and returns its module version id,
' SHA-256 hash and file version, or Nothing when anything about the file is unacceptable or any
' step throws. One result is kept in shared fields, keyed by full path, length and last write
' time. Reading, hashing and cache updates all run under one lock, so concurrent callers wait for
' each other.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

''' <summary>
''' Identity of the installed TelvaBex executable: its module version id (MVID),
''' SHA-256 hash and file version.
''' </summary>
Partial Friend NotInheritable Class VelratoProgramFileIdentity

    Public Property ModuleVersionId As Guid
    Public Property Sha256 As String = ""
    Public Property FileVersion As String = ""

    ''' <summary>
    ''' Single-entry cache. A new path, or any change in length or last write time, replaces it, and
    ''' a hit hands every caller the same instance.
    ''' </summary>
    Private Shared _cachedPath As String
    Private Shared _cachedLength As Long
    Private Shared _cachedWriteUtc As Date
    Private Shared _cached As VelratoProgramFileIdentity
    Private Shared ReadOnly CacheLock As New Object()

    ''' <summary>
    ''' Reads the identity of the installed executable, returning Nothing when it is
    ''' absent or unparsable.
    ''' </summary>
    Friend Shared Function Read(applicationRoot As String) As VelratoProgramFileIdentity

        Try
            If String.IsNullOrWhiteSpace(applicationRoot) Then Return Nothing
            Dim programFile As New FileInfo(Path.Combine(applicationRoot.Trim(), "TelvaBex.exe"))
            ' Rejects a missing file, a reparse point, an empty file, or a file larger than
            ' 67108864 bytes before anything is read.
            If Not programFile.Exists OrElse (programFile.Attributes And FileAttributes.ReparsePoint) <> 0 OrElse programFile.Length <= 0 OrElse programFile.Length > 67108864 Then Return Nothing
            SyncLock CacheLock
                ' The path is compared without case, and the size and last write time must match
                ' exactly for the stored result to be reused.
                If _cached IsNot Nothing AndAlso String.Equals(_cachedPath, programFile.FullName, StringComparison.OrdinalIgnoreCase) AndAlso
                   _cachedLength = programFile.Length AndAlso _cachedWriteUtc = programFile.LastWriteTimeUtc Then Return _cached
                Dim bytes = File.ReadAllBytes(programFile.FullName)
                ' Refresh re-reads the file's metadata, so a length that changed during the read
                ' no longer equals the byte count and the file is rejected; the refreshed length
                ' and time also become the cache key.
                programFile.Refresh()
                If bytes.Length <> programFile.Length Then Return Nothing
                Dim mvid = ReadModuleVersionId(bytes)
                Dim fileVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(programFile.FullName).FileVersion
                If mvid = Guid.Empty OrElse fileVersion Is Nothing OrElse
                        Not Regex.IsMatch(fileVersion, "\A[0-9]{1,9}(\.[0-9]{1,9}){3}\z") Then Return Nothing
                Dim identity As New VelratoProgramFileIdentity() With {.ModuleVersionId = mvid, .FileVersion = fileVersion}
                Using sha As SHA256 = System.Security.Cryptography.SHA256.Create()
                    identity.Sha256 = ZaldaTorCommandVerifier.HexUpper(sha.ComputeHash(bytes))
                End Using
                _cachedPath = programFile.FullName
                _cachedLength = programFile.Length
                _cachedWriteUtc = programFile.LastWriteTimeUtc
                _cached = identity
                Return identity
            End SyncLock
        Catch
            Return Nothing
        End Try

    End Function

End Class
