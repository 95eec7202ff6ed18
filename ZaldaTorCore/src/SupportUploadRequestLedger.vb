' Each upload scope keeps one GUID, stored in its own file, so retries of the same upload reuse
' the same idempotency key. GetOrCreate returns the stored GUID or writes a new one. Complete
' deletes the file, so the next GetOrCreate for that scope issues a fresh GUID.
Imports System.IO
Imports System.Text

''' <summary>
''' Stable per-scope idempotency keys for one user-initiated upload path.
''' </summary>
Public NotInheritable Class SupportUploadRequestLedger
    Private ReadOnly _directory As String
    ''' <summary>
    ''' The lock is Shared, so all instances in the process serialise file access, even when they
    ''' use different directories.
    ''' </summary>
    Private Shared ReadOnly LedgerLock As New Object()

    Public Sub New(directoryPath As String)
        If String.IsNullOrWhiteSpace(directoryPath) Then Throw New ArgumentException("A ledger directory is required.", NameOf(directoryPath))
        _directory = Path.GetFullPath(directoryPath)
    End Sub

    Public Function GetOrCreate(scopeKey As String) As Guid
        If String.IsNullOrWhiteSpace(scopeKey) Then Throw New ArgumentException("An upload scope key is required.", NameOf(scopeKey))

        Dim ledgerPath As String = ResolvePath(scopeKey)
        SyncLock LedgerLock
            Directory.CreateDirectory(_directory)
            Dim existing As Guid
            ' A file whose text does not parse as a GUID is treated as absent and is overwritten.
            If File.Exists(ledgerPath) AndAlso Guid.TryParse(File.ReadAllText(ledgerPath, Encoding.ASCII).Trim(), existing) Then Return existing

            Dim fresh As Guid = Guid.NewGuid()
            ' The GUID is written to a uniquely named temp file first and then moved into place,
            ' so the ledger file never holds partially written text.
            Dim tempCopy As String = ledgerPath & "." & Guid.NewGuid().ToString("N") & ".tmp"
            File.WriteAllText(tempCopy, fresh.ToString("D"), Encoding.ASCII)
            ' File.Move without an overwrite argument fails if the target already exists, so a
            ' stale file is deleted first.
            If File.Exists(ledgerPath) Then File.Delete(ledgerPath)
            File.Move(tempCopy, ledgerPath)
            Return fresh
        End SyncLock
    End Function

    Public Sub Complete(scopeKey As String)
        ' Unlike GetOrCreate, a blank key is silently ignored here instead of throwing.
        If String.IsNullOrWhiteSpace(scopeKey) Then Return
        Dim ledgerPath As String = ResolvePath(scopeKey)
        SyncLock LedgerLock
            If File.Exists(ledgerPath) Then File.Delete(ledgerPath)
        End SyncLock
    End Sub

    Private Function ResolvePath(scopeKey As String) As String
        ' Hashing maps any scope text to a fixed file name, and equal keys always map to the same
        ' file.
        Dim hash As String = SupportAttachmentPolicy.ComputeSha256Hex(Encoding.UTF8.GetBytes(scopeKey))
        Return Path.Combine(_directory, hash & ".uploadid")
    End Function
End Class
