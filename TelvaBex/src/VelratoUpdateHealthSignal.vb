' Writes a one-time update health signal: a 32-hex-digit token goes into a fixed file under the
' user's temporary directory, but only after the target path passes strict string checks. The
' write then proceeds by handles, not path strings. OpenTrustedTemporaryRoot walks from the
' filesystem root to the temp directory one component at a time. OpenOrCreateTrustedDirectory adds
' the health root and the token directory relative to those handles, and each step refuses reparse
' points. TryWriteAndRenameRelative writes a uniquely named temporary file, flushes it and renames
' it onto health.status within the same directory handle. Every failure is reduced to a False
' result plus a trace of the exception type name.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Holds only shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class VelratoUpdateHealthSignal
    Private Const HealthRootName As String = "TelvaBex-Update-Health"
    Private Const HealthFileName As String = "health.status"
    Private Const UpdateDirectoryName As String = "TelvaBex-Update"
    ''' <summary>
    ''' FILE_ATTRIBUTE_REPARSE_POINT, tested against the attributes returned by
    ''' GetFileInformationByHandle.
    ''' </summary>
    Private Const FileAttributeReparsePoint As Integer = &H400
    ''' <summary>
    ''' The access bits below are Win32/NT file access rights; FileAddFile and FileWriteData share
    ''' bit 0x2 because that right means add-file on a directory and write-data on a file.
    ''' </summary>
    Private Const FileAddFile As UInteger = &H2UI
    Private Const FileAddSubdirectory As UInteger = &H4UI
    Private Const FileListDirectory As UInteger = &H1UI
    Private Const FileReadAttributes As UInteger = &H80UI
    Private Const FileWriteData As UInteger = &H2UI
    Private Const FileDelete As UInteger = &H10000UI
    Private Const SynchronizeAccess As UInteger = &H100000UI
    Private Const FileShareAll As UInteger = &H7UI
    ''' <summary>
    ''' NT create dispositions: FileOpenIf opens or creates, FileOpen requires an existing object,
    ''' and FileCreate fails if the name already exists.
    ''' </summary>
    Private Const FileOpenIf As UInteger = &H3UI
    Private Const FileOpen As UInteger = &H1UI
    Private Const FileCreate As UInteger = &H2UI
    Private Const FileDirectoryFile As UInteger = &H1UI
    Private Const FileNonDirectoryFile As UInteger = &H40UI
    Private Const FileSynchronousIoNonAlert As UInteger = &H20UI
    ''' <summary>
    ''' Makes the open act on a reparse point itself instead of following it, so IsReparsePoint can
    ''' see and reject it.
    ''' </summary>
    Private Const FileOpenReparsePoint As UInteger = &H200000UI
    Private Const FileFlagBackupSemantics As UInteger = &H2000000UI
    Private Const ObjectCaseInsensitive As UInteger = &H40UI
    ''' <summary>
    ''' NT FILE_INFORMATION_CLASS value for NtSetInformationFile, whereas FileDispositionInformation
    ''' is the Win32 FILE_INFO_BY_HANDLE_CLASS value for SetFileInformationByHandle.
    ''' </summary>
    Private Const NativeFileRenameInformation As Integer = 10
    Private Const FileDispositionInformation As Integer = 4
    ''' <summary>
    ''' Full rights for a directory that will be written into: list, add files and subdirectories,
    ''' read attributes, delete and synchronize.
    ''' </summary>
    Private Const GenericDirectoryAccess As UInteger = FileListDirectory Or FileAddFile Or FileAddSubdirectory Or
        FileReadAttributes Or FileDelete Or SynchronizeAccess
    ''' <summary>
    ''' Read-only traversal rights for intermediate directories that are only passed through.
    ''' </summary>
    Private Const ExistingDirectoryAccess As UInteger = FileListDirectory Or FileReadAttributes Or SynchronizeAccess
    ''' <summary>
    ''' \A and \z anchor the whole string, so a trailing newline is rejected, which $ would have
    ''' allowed.
    ''' </summary>
    Private Shared ReadOnly TokenPattern As Regex = New Regex("\A[0-9A-Fa-f]{32}\z", RegexOptions.CultureInvariant)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Entry point for the updated application: it passes the base directory and two environment
    ''' variables, and the Boolean result is discarded. A missing variable arrives as Nothing and
    ''' fails validation.
    ''' </summary>
    Public Shared Sub TrySignalFromEnvironment()
        Try
            TryWriteSignal(
                AppDomain.CurrentDomain.BaseDirectory,
                Environment.GetEnvironmentVariable("VELRATO_UPDATE_HEALTH_FILE"),
                Environment.GetEnvironmentVariable("VELRATO_UPDATE_HEALTH_TOKEN"))
        Catch ex As Exception
            ' The Try/Catch keeps any unexpected exception, including one from reading the
            ' environment, away from the caller.
            SafeTraceExceptionType(ex)
        End Try
    End Sub

    Friend Shared Function TryWriteSignal(
            ByVal applicationRoot As String,
            ByVal healthFile As String,
            ByVal token As String) As Boolean
        Try
            ' The token is checked first, so Nothing, an empty string or a 31-character value
            ' returns False before any path work.
            If IsValidToken(token) = False Then Return False

            If String.IsNullOrWhiteSpace(applicationRoot) OrElse
                String.IsNullOrWhiteSpace(healthFile) Then
                Return False
            End If

            ' The temp root is captured once, and the same string drives both the path check below
            ' and the handle walk at the Using, so the two cannot disagree.
            Dim temporaryRoot As String = CaptureTemporaryRoot()
            Dim normalizedApplicationRoot As String = Path.GetFullPath(applicationRoot)
            Dim normalizedHealthFile As String = Path.GetFullPath(healthFile)
            ' The path must be exactly <temp>\TelvaBex-Update-Health\<32 hex digits>\health.status,
            ' e.g. C:\Temp\TelvaBex-Update-Health\0123456789abcdef0123456789ABCDEF\health.status,
            ' compared case-insensitively.
            If IsExactHealthFilePath(normalizedHealthFile, temporaryRoot) = False Then Return False
            ' The file is also refused if it lies under the application directory or if any path
            ' segment is "TelvaBex-Update".
            If IsPathWithin(normalizedHealthFile, normalizedApplicationRoot) OrElse
                HasUpdateDirectorySegment(normalizedHealthFile) Then
                Return False
            End If

            ' From here every directory is opened relative to a handle that was already checked,
            ' so the string path is used only to pick component names.
            Using temporaryRootHandle As SafeFileHandle = OpenTrustedTemporaryRoot(temporaryRoot)
                If temporaryRootHandle Is Nothing Then Return False

                Using healthRootHandle As SafeFileHandle =
                    OpenOrCreateTrustedDirectory(temporaryRootHandle, HealthRootName)
                    If healthRootHandle Is Nothing Then Return False

                    Using tokenDirectoryHandle As SafeFileHandle =
                        OpenOrCreateTrustedDirectory(healthRootHandle, Path.GetFileName(Path.GetDirectoryName(normalizedHealthFile)))
                        If tokenDirectoryHandle Is Nothing Then Return False

                        ' The result of the write and rename is the method's result; the three
                        ' nested Usings close the directory handles afterwards in reverse order.
                        Return TryWriteAndRenameRelative(tokenDirectoryHandle, token)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' An IOException thrown by RenameRelative also lands here and becomes False.
            SafeTraceExceptionType(ex)
            Return False
        End Try
    End Function

    Private Shared Function CaptureTemporaryRoot() As String
        ' GetFullPath removes relative parts, and the trim drops a trailing separator, e.g.
        ' C:\Work\Temp\ becomes C:\Work\Temp.
        Return TrimPathPreservingRoot(Path.GetFullPath(Path.GetTempPath()))
    End Function

    ''' <summary>
    ''' Returns a handle to the temp directory only if no directory from the volume root down is a
    ''' reparse point; otherwise it returns Nothing.
    ''' </summary>
    Private Shared Function OpenTrustedTemporaryRoot(ByVal temporaryRoot As String) As SafeFileHandle
        Dim normalizedTemporaryRoot As String = TrimPathPreservingRoot(Path.GetFullPath(temporaryRoot))

        Dim filesystemRoot As String = GetFilesystemRoot(normalizedTemporaryRoot)
        If String.IsNullOrEmpty(filesystemRoot) Then Return Nothing

        Dim opened As New List(Of SafeFileHandle)()
        Try
            ' Splits what follows the root, e.g. C:\Work\Temp gives root C:\ and components Work
            ' and Temp.
            Dim components As String() = normalizedTemporaryRoot.Substring(filesystemRoot.Length).Split(
                New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar},
                StringSplitOptions.RemoveEmptyEntries)
            ' Only the final directory needs write rights; if the temp directory is the volume
            ' root itself (no components), the root handle gets them.
            Dim rootAccess As UInteger = If(components.Length = 0,
                GenericDirectoryAccess,
                ExistingDirectoryAccess)
            ' The volume root has no parent handle to open relative to, so it alone is opened by
            ' path through CreateFile.
            Dim currentHandle As SafeFileHandle = OpenExistingDirectory(filesystemRoot, rootAccess)
            If currentHandle Is Nothing OrElse IsReparsePoint(currentHandle) Then
                If currentHandle IsNot Nothing Then currentHandle.Dispose()
                Return Nothing
            End If

            ' Every opened handle is recorded in opened so the Finally block can close all of them
            ' on any early return.
            opened.Add(currentHandle)
            For index As Integer = 0 To components.Length - 1
                ' With components Work and Temp, Work is opened with ExistingDirectoryAccess and
                ' Temp with GenericDirectoryAccess.
                Dim componentAccess As UInteger = If(index = components.Length - 1,
                    GenericDirectoryAccess,
                    ExistingDirectoryAccess)
                ' Each child is opened relative to the previous handle, and reparse points are
                ' refused inside OpenExistingTrustedDirectory.
                currentHandle = OpenExistingTrustedDirectory(currentHandle, components(index), componentAccess)
                If currentHandle Is Nothing Then Return Nothing
                opened.Add(currentHandle)
            Next

            Dim rootHandle As SafeFileHandle = opened(opened.Count - 1)
            ' The last handle is rechecked through the acceptance rule, which covers the root-only
            ' case where it is the CreateFile handle.
            If IsTrustedRootAcceptanceAllowed(IsReparsePoint(rootHandle)) = False Then Return Nothing

            ' Only the returned handle stays open. Clearing the list afterwards stops the Finally
            ' loop from disposing the handle handed to the caller.
            For index As Integer = 0 To opened.Count - 2
                opened(index).Dispose()
            Next
            opened.Clear()
            Return rootHandle
        Finally
            For Each item As SafeFileHandle In opened
                item.Dispose()
            Next
        End Try
    End Function

    Private Shared Function OpenExistingDirectory(ByVal pathValue As String, ByVal desiredAccess As UInteger) As SafeFileHandle
        ' 3UI is OPEN_EXISTING; FILE_FLAG_BACKUP_SEMANTICS is required for CreateFile to return a
        ' directory handle at all.
        Dim handle As SafeFileHandle = CreateFile(
            pathValue,
            desiredAccess,
            FileShareAll,
            IntPtr.Zero,
            3UI,
            FileOpenReparsePoint Or FileFlagBackupSemantics,
            IntPtr.Zero)
        ' A failed CreateFile yields an invalid handle, not Nothing; both cases are normalized to
        ' Nothing after the handle is released.
        If handle Is Nothing OrElse handle.IsInvalid Then
            If handle IsNot Nothing Then handle.Dispose()
            Return Nothing
        End If

        Return handle
    End Function

    ''' <summary>
    ''' Opens or creates a single-component child directory under parentHandle, returning Nothing if
    ''' it cannot be opened or is a reparse point.
    ''' </summary>
    Private Shared Function OpenOrCreateTrustedDirectory(
            ByVal parentHandle As SafeFileHandle,
            ByVal name As String) As SafeFileHandle
        Dim handle As SafeFileHandle = OpenRelative(
            parentHandle,
            name,
            GenericDirectoryAccess,
            FileOpenIf,
            FileDirectoryFile Or FileSynchronousIoNonAlert Or FileOpenReparsePoint)
        If handle Is Nothing Then Return Nothing
        If IsReparsePoint(handle) Then
            handle.Dispose()
            Return Nothing
        End If

        Return handle
    End Function

    ''' <summary>
    ''' Like OpenOrCreateTrustedDirectory, but the child must already exist, and the caller picks
    ''' the access rights.
    ''' </summary>
    Private Shared Function OpenExistingTrustedDirectory(
            ByVal parentHandle As SafeFileHandle,
            ByVal name As String,
            ByVal desiredAccess As UInteger) As SafeFileHandle
        Dim handle As SafeFileHandle = OpenRelative(
            parentHandle,
            name,
            desiredAccess,
            FileOpen,
            FileDirectoryFile Or FileSynchronousIoNonAlert Or FileOpenReparsePoint)
        If handle Is Nothing Then Return Nothing
        If IsReparsePoint(handle) Then
            handle.Dispose()
            Return Nothing
        End If

        Return handle
    End Function

    ''' <summary>
    ''' Writes the token into a fresh file in the token directory and renames it to health.status.
    ''' If the rename does not happen, the file is marked for deletion.
    ''' </summary>
    Private Shared Function TryWriteAndRenameRelative(
            ByVal tokenDirectory As SafeFileHandle,
            ByVal token As String) As Boolean
        ' A GUID-based name such as health.status.<32 hex>.tmp makes a FileCreate collision
        ' unlikely; a collision simply returns False.
        Dim temporaryName As String = HealthFileName & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Dim temporaryHandle As SafeFileHandle = OpenRelative(
            tokenDirectory,
            temporaryName,
            FileWriteData Or FileDelete Or SynchronizeAccess,
            FileCreate,
            FileNonDirectoryFile Or FileSynchronousIoNonAlert)
        If temporaryHandle Is Nothing Then Return False

        Using temporaryHandle
            Dim renamed As Boolean = False
            Dim stream As FileStream = Nothing
            Try
                stream = New FileStream(temporaryHandle, FileAccess.Write)
                ' The encoder has no BOM, so the file holds exactly the token's ASCII bytes, 32
                ' for a valid token.
                Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(token)
                stream.Write(bytes, 0, bytes.Length)
                ' Flush(True) pushes the data to disk before the rename, so health.status never
                ' appears with missing content.
                stream.Flush(True)
                ' RenameRelative throws on failure rather than returning False. The Finally block
                ' still runs and the exception propagates to TryWriteSignal.
                If RenameRelative(stream.SafeFileHandle, tokenDirectory, HealthFileName) = False Then Return False
                renamed = True
                Return True
            Finally
                If renamed = False Then
                    ' The delete disposition takes effect when the last handle closes, which
                    ' happens in the stream and Using disposals just after.
                    If MarkOwnedTemporaryForDeletion(If(stream Is Nothing, temporaryHandle, stream.SafeFileHandle)) = False Then
                        SafeTraceExceptionType(New IOException())
                    End If
                End If
                If stream IsNot Nothing Then stream.Dispose()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Opens name relative to parentHandle through NtCreateFile, so resolution starts at the
    ''' already verified directory handle. It returns Nothing on any failing NTSTATUS.
    ''' </summary>
    Private Shared Function OpenRelative(
            ByVal parentHandle As SafeFileHandle,
            ByVal name As String,
            ByVal desiredAccess As UInteger,
            ByVal createDisposition As UInteger,
            ByVal createOptions As UInteger) As SafeFileHandle
        Dim nameBuffer As IntPtr = IntPtr.Zero
        Dim descriptorBuffer As IntPtr = IntPtr.Zero
        Try
            Dim nameBytes As Byte() = Encoding.Unicode.GetBytes(name)
            ' The unmanaged name and descriptor buffers live only for the call and are freed in
            ' Finally whether or not the open succeeds.
            nameBuffer = Marshal.AllocHGlobal(nameBytes.Length)
            Marshal.Copy(nameBytes, 0, nameBuffer, nameBytes.Length)
            ' UNICODE_STRING lengths are in bytes without a terminator, e.g. 42 for
            ' "TelvaBex-Update-Health". Names over 32767 characters overflow CUShort and throw.
            Dim unicodeString As New UnicodeString() With {
                .Length = CUShort(nameBytes.Length),
                .MaximumLength = CUShort(nameBytes.Length),
                .Buffer = nameBuffer}
            descriptorBuffer = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(UnicodeString)))
            Marshal.StructureToPtr(unicodeString, descriptorBuffer, False)

            ' Length must be the structure's own size; RootDirectory makes ObjectName relative,
            ' and 0x40 is OBJ_CASE_INSENSITIVE.
            Dim attributes As New ObjectAttributes() With {
                .Length = Marshal.SizeOf(GetType(ObjectAttributes)),
                .RootDirectory = parentHandle.DangerousGetHandle(),
                .ObjectName = descriptorBuffer,
                .Attributes = ObjectCaseInsensitive,
                .SecurityDescriptor = IntPtr.Zero,
                .SecurityQualityOfService = IntPtr.Zero}
            Dim statusBlock As New IoStatusBlock()
            Dim handle As IntPtr = IntPtr.Zero
            ' A negative NTSTATUS means the high bit is set, which covers warning and error
            ' severities; a zero or -1 handle is also treated as failure.
            If NtCreateFile(
                    handle,
                    desiredAccess,
                    attributes,
                    statusBlock,
                    IntPtr.Zero,
                    0UI,
                    FileShareAll,
                    createDisposition,
                    createOptions,
                    IntPtr.Zero,
                    0UI) < 0 OrElse
                handle = IntPtr.Zero OrElse handle = New IntPtr(-1) Then
                Return Nothing
            End If

            ' The SafeFileHandle owns the raw handle, so disposing it closes the file or
            ' directory.
            Return New SafeFileHandle(handle, True)
        Finally
            If descriptorBuffer <> IntPtr.Zero Then Marshal.FreeHGlobal(descriptorBuffer)
            If nameBuffer <> IntPtr.Zero Then Marshal.FreeHGlobal(nameBuffer)
        End Try
    End Function

    ''' <summary>
    ''' Renames the open file to targetName inside parentHandle using a hand-built
    ''' FILE_RENAME_INFORMATION. It returns True or throws.
    ''' </summary>
    Private Shared Function RenameRelative(
            ByVal fileHandle As SafeFileHandle,
            ByVal parentHandle As SafeFileHandle,
            ByVal targetName As String) As Boolean
        Dim nameBytes As Byte() = Encoding.Unicode.GetBytes(targetName)
        ' Layout: a Boolean padded to pointer alignment, then RootDirectory, then a 4-byte
        ' FileNameLength, then the name. On 64-bit the offsets are 8, 16 and 20.
        Dim rootDirectoryOffset As Integer = If(IntPtr.Size = 8, 8, 4)
        Dim fileNameLengthOffset As Integer = rootDirectoryOffset + IntPtr.Size
        Dim fileNameOffset As Integer = fileNameLengthOffset + 4
        ' For "health.status" (26 bytes) on 64-bit, totalSize is 20 + 26 + 2 = 48; on 32-bit it is
        ' 12 + 26 + 2 = 40. The extra 2 bytes are a zeroed terminator.
        Dim totalSize As Integer = fileNameOffset + nameBytes.Length + 2
        Dim buffer As IntPtr = Marshal.AllocHGlobal(totalSize)
        Try
            For index As Integer = 0 To totalSize - 1
                Marshal.WriteByte(buffer, index, 0)
            Next
            ' ReplaceIfExists is written as zero, so the rename does not overwrite an existing
            ' health.status and instead returns a failing status.
            Marshal.WriteInt32(buffer, 0, 0)
            Marshal.WriteIntPtr(buffer, rootDirectoryOffset, parentHandle.DangerousGetHandle())
            Marshal.WriteInt32(buffer, fileNameLengthOffset, nameBytes.Length)
            Marshal.Copy(nameBytes, 0, IntPtr.Add(buffer, fileNameOffset), nameBytes.Length)
            Dim statusBlock As New IoStatusBlock()
            Dim status As Integer = NtSetInformationFile(
                fileHandle,
                statusBlock,
                buffer,
                CUInt(totalSize),
                NativeFileRenameInformation)
            If status < 0 Then
                Throw New IOException("Atomic health-signal rename failed with NT status " & status.ToString())
            End If

            Return True
        Finally
            Marshal.FreeHGlobal(buffer)
        End Try
    End Function

    ''' <summary>
    ''' Sets the delete-on-close disposition through a 4-byte FILE_DISPOSITION_INFO whose DeleteFile
    ''' value is 1. Any failure, including an exception, yields False.
    ''' </summary>
    Private Shared Function MarkOwnedTemporaryForDeletion(
            ByVal fileHandle As SafeFileHandle) As Boolean
        If fileHandle Is Nothing OrElse fileHandle.IsInvalid Then Return False

        Dim buffer As IntPtr = Marshal.AllocHGlobal(4)
        Try
            Marshal.WriteInt32(buffer, 1)
            Return SetFileInformationByHandle(fileHandle, FileDispositionInformation, buffer, 4UI)
        Catch
            Return False
        Finally
            Marshal.FreeHGlobal(buffer)
        End Try
    End Function

    Private Shared Function IsReparsePoint(ByVal handle As SafeFileHandle) As Boolean
        Dim information As New ByHandleFileInformation()
        ' If the attributes cannot be read, the handle counts as a reparse point, so callers
        ' reject it.
        If GetFileInformationByHandle(handle, information) = False Then Return True

        Return (information.FileAttributes And FileAttributeReparsePoint) <> 0
    End Function

    ''' <summary>
    ''' Returns the normalized final path of a handle, or an empty string on failure or when 32768
    ''' characters are not enough.
    ''' </summary>
    Private Shared Function NormalizeFinalPath(ByVal handle As SafeFileHandle) As String
        Dim pathBuffer As New Text.StringBuilder(32768)
        Dim length As UInteger = GetFinalPathNameByHandle(handle, pathBuffer, CUInt(pathBuffer.Capacity), 0UI)
        ' A zero return means the call failed; a length at or above the capacity means the path
        ' did not fit.
        If length = 0UI OrElse length >= CUInt(pathBuffer.Capacity) Then Return String.Empty

        Return NormalizeFinalPathValue(pathBuffer.ToString())
    End Function

    Private Shared Function IsValidToken(ByVal token As String) As Boolean
        Return Not String.IsNullOrEmpty(token) AndAlso TokenPattern.IsMatch(token)
    End Function

    Private Shared Function NormalizeFinalPathValue(ByVal finalPath As String) As String
        If String.IsNullOrWhiteSpace(finalPath) Then Return String.Empty

        Dim pathValue As String = finalPath
        ' Strips extended-length prefixes, e.g. \\?\UNC\srv\share\x becomes \\srv\share\x and
        ' \\?\C:\Temp\ becomes C:\Temp.
        If pathValue.StartsWith("\\?\UNC\", StringComparison.OrdinalIgnoreCase) Then
            pathValue = "\\" & pathValue.Substring(8)
        ElseIf pathValue.StartsWith("\\?\", StringComparison.Ordinal) Then
            pathValue = pathValue.Substring(4)
        End If

        Return TrimPathPreservingRoot(Path.GetFullPath(pathValue))
    End Function

    ''' <summary>
    ''' The test hooks below forward to the private helpers and apply the same normalization the
    ''' production path uses.
    ''' </summary>
    Friend Shared Function NormalizeFinalPathForTest(ByVal finalPath As String) As String
        Return NormalizeFinalPathValue(finalPath)
    End Function

    Friend Shared Function IsExactHealthFilePathForTest(
            ByVal healthFile As String,
            ByVal capturedTemporaryRoot As String) As Boolean
        Return IsExactHealthFilePath(
            Path.GetFullPath(healthFile),
            TrimPathPreservingRoot(Path.GetFullPath(capturedTemporaryRoot)))
    End Function

    Friend Shared Function TrimPathForTest(ByVal pathValue As String) As String
        Return TrimPathPreservingRoot(pathValue)
    End Function

    Friend Shared Function IsCapturedTemporaryRootTrustedForTest(
            ByVal capturedTemporaryRoot As String) As Boolean
        Using handle As SafeFileHandle = OpenTrustedTemporaryRoot(capturedTemporaryRoot)
            Return handle IsNot Nothing
        End Using
    End Function

    Friend Shared Function IsTrustedRootAcceptanceAllowedForTest(
            ByVal isReparsePoint As Boolean,
            ByVal normalizedName As String) As Boolean
        ' normalizedName is accepted but not used; only the reparse flag decides.
        Return IsTrustedRootAcceptanceAllowed(isReparsePoint)
    End Function

    Private Shared Function IsTrustedRootAcceptanceAllowed(ByVal isReparsePoint As Boolean) As Boolean
        Return Not isReparsePoint
    End Function

    ''' <summary>
    ''' Drops trailing separators but keeps a bare root intact: C:\Temp\ becomes C:\Temp, while C:\
    ''' stays C:\ rather than C:, which would mean the drive's current directory.
    ''' </summary>
    Private Shared Function TrimPathPreservingRoot(ByVal pathValue As String) As String
        Dim filesystemRoot As String = GetFilesystemRoot(pathValue)
        Dim trimmed As String = pathValue.TrimEnd(
            Path.DirectorySeparatorChar,
            Path.AltDirectorySeparatorChar)
        If String.IsNullOrEmpty(filesystemRoot) Then Return trimmed

        Dim trimmedRoot As String = filesystemRoot.TrimEnd(
            Path.DirectorySeparatorChar,
            Path.AltDirectorySeparatorChar)
        ' Both sides are trimmed before comparing, so C:\ and C: both resolve to the root form.
        If String.Equals(trimmed, trimmedRoot, StringComparison.OrdinalIgnoreCase) Then
            Return filesystemRoot
        End If

        Return trimmed
    End Function

    Private Shared Function GetFilesystemRoot(ByVal pathValue As String) As String
        ' For UNC paths the root is server plus share and always ends with a separator, e.g.
        ' \\srv\share\Temp gives \\srv\share\. With fewer than two parts it falls back to
        ' Path.GetPathRoot.
        If pathValue.StartsWith("\\", StringComparison.Ordinal) Then
            Dim uncParts As String() = pathValue.TrimStart(
                New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}).Split(
                New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar},
                StringSplitOptions.RemoveEmptyEntries)
            If uncParts.Length >= 2 Then
                Return "\\" & uncParts(0) & Path.DirectorySeparatorChar & uncParts(1) & Path.DirectorySeparatorChar
            End If
        End If

        Return Path.GetPathRoot(pathValue)
    End Function

    ''' <summary>
    ''' Accepts only &lt;temporaryRoot&gt;\TelvaBex-Update-Health\&lt;32 hex&gt;\health.status. Each
    ''' level is checked separately, and the names are compared case-insensitively.
    ''' </summary>
    Private Shared Function IsExactHealthFilePath(
            ByVal healthFile As String,
            ByVal temporaryRoot As String) As Boolean
        Dim healthRoot As String = Path.Combine(temporaryRoot, HealthRootName)
        Dim healthDirectory As String = Path.GetDirectoryName(healthFile)
        If String.IsNullOrEmpty(healthDirectory) OrElse
            String.Equals(Path.GetFileName(healthFile), HealthFileName, StringComparison.OrdinalIgnoreCase) = False Then
            Return False
        End If

        Dim directory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(healthDirectory)
        If TokenPattern.IsMatch(directory.Name) = False OrElse directory.Parent Is Nothing Then
            Return False
        End If

        ' The parent's parent must equal the health root exactly, so deeper or shallower nesting
        ' fails.
        Return String.Equals(TrimPathPreservingRoot(directory.Parent.FullName),
            healthRoot,
            StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsPathWithin(
            ByVal candidatePath As String,
            ByVal parentPath As String) As Boolean
        Dim normalizedCandidate As String = TrimPathPreservingRoot(Path.GetFullPath(candidatePath))
        Dim normalizedParent As String = TrimPathPreservingRoot(Path.GetFullPath(parentPath))
        If String.Equals(normalizedCandidate,
            normalizedParent,
            StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        ' A separator is appended so that a sibling directory sharing a prefix does not count as
        ' inside, e.g. C:\App does not contain C:\Application\x.
        Dim parentWithSeparator As String = If(
            normalizedParent.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal) OrElse
            normalizedParent.EndsWith(Path.AltDirectorySeparatorChar.ToString(), StringComparison.Ordinal),
            normalizedParent,
            normalizedParent & Path.DirectorySeparatorChar)
        Return normalizedCandidate.StartsWith(parentWithSeparator, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Matches whole segments only, case-insensitively; a segment such as TelvaBex-Update-Health
    ''' does not match TelvaBex-Update.
    ''' </summary>
    Private Shared Function HasUpdateDirectorySegment(ByVal pathValue As String) As Boolean
        Dim parts As String() = pathValue.Split(
            New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar},
            StringSplitOptions.RemoveEmptyEntries)
        For Each part As String In parts
            If String.Equals(part, UpdateDirectoryName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    <StructLayout(LayoutKind.Sequential)>
    Private Structure IoStatusBlock
        ''' <summary>
        ''' Status is pointer-sized because in the native structure it shares storage with a
        ''' pointer.
        ''' </summary>
        Public Status As IntPtr
        Public Information As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure UnicodeString
        ''' <summary>
        ''' Both lengths are in bytes and exclude any terminator; OpenRelative sets them equal.
        ''' </summary>
        Public Length As UShort
        Public MaximumLength As UShort
        Public Buffer As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure ObjectAttributes
        Public Length As Integer
        Public RootDirectory As IntPtr
        Public ObjectName As IntPtr
        Public Attributes As UInteger
        Public SecurityDescriptor As IntPtr
        Public SecurityQualityOfService As IntPtr
    End Structure

    ''' <summary>
    ''' Mirrors BY_HANDLE_FILE_INFORMATION as thirteen 32-bit fields, with each FILETIME split into
    ''' low and high halves; only FileAttributes is read here.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure ByHandleFileInformation
        Public FileAttributes As Integer
        Public CreationTimeLow As Integer
        Public CreationTimeHigh As Integer
        Public LastAccessTimeLow As Integer
        Public LastAccessTimeHigh As Integer
        Public LastWriteTimeLow As Integer
        Public LastWriteTimeHigh As Integer
        Public VolumeSerialNumber As Integer
        Public FileSizeHigh As Integer
        Public FileSizeLow As Integer
        Public NumberOfLinks As Integer
        Public FileIndexHigh As Integer
        Public FileIndexLow As Integer
    End Structure

    <DllImport("kernel32.dll",
        CharSet:=CharSet.Unicode,
        EntryPoint:="CreateFile",
        SetLastError:=True)>
    Private Shared Function CreateFile(
        ByVal pathValue As String,
        ByVal desiredAccess As UInteger,
        ByVal shareMode As UInteger,
        ByVal securityAttributes As IntPtr,
        ByVal creationDisposition As UInteger,
        ByVal flagsAndAttributes As UInteger,
        ByVal templateFile As IntPtr) As SafeFileHandle
    End Function

    <DllImport("kernel32.dll",
        EntryPoint:="GetFileInformationByHandle",
        SetLastError:=True)>
    Private Shared Function GetFileInformationByHandle(ByVal handle As SafeFileHandle,
        ByRef information As ByHandleFileInformation) As Boolean
    End Function

    <DllImport("kernel32.dll",
        CharSet:=CharSet.Unicode,
        EntryPoint:="GetFinalPathNameByHandle",
        SetLastError:=True)>
    Private Shared Function GetFinalPathNameByHandle(
        ByVal handle As SafeFileHandle,
        ByVal path As System.Text.StringBuilder,
        ByVal pathLength As UInteger,
        ByVal flags As UInteger) As UInteger
    End Function

    <DllImport("kernel32.dll",
        EntryPoint:="SetFileInformationByHandle",
        SetLastError:=True)>
    Private Shared Function SetFileInformationByHandle(
        ByVal handle As SafeFileHandle,
        ByVal fileInformationClass As Integer,
        ByVal fileInformation As IntPtr,
        ByVal bufferSize As UInteger) As Boolean
    End Function

    <DllImport("ntdll.dll", EntryPoint:="NtCreateFile")>
    Private Shared Function NtCreateFile(
        ByRef fileHandle As IntPtr,
        ByVal desiredAccess As UInteger,
        ByRef objectAttributes As ObjectAttributes,
        ByRef ioStatusBlock As IoStatusBlock,
        ByVal allocationSize As IntPtr,
        ByVal fileAttributes As UInteger,
        ByVal shareAccess As UInteger,
        ByVal createDisposition As UInteger,
        ByVal createOptions As UInteger,
        ByVal eaBuffer As IntPtr,
        ByVal eaLength As UInteger) As Integer
    End Function

    <DllImport("ntdll.dll", EntryPoint:="NtSetInformationFile")>
    Private Shared Function NtSetInformationFile(
        ByVal fileHandle As SafeFileHandle,
        ByRef ioStatusBlock As IoStatusBlock,
        ByVal fileInformation As IntPtr,
        ByVal length As UInteger,
        ByVal fileInformationClass As Integer) As Integer
    End Function

    ''' <summary>
    ''' Records only the exception's type name. The empty Catch ensures that tracing itself never
    ''' throws into a caller's Catch or Finally block.
    ''' </summary>
    Private Shared Sub SafeTraceExceptionType(ByVal ex As Exception)
        Try
            Trace.TraceWarning(ex.GetType().Name)
        Catch
        End Try
    End Sub


End Class
