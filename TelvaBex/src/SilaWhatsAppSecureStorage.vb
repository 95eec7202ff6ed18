' Provides Windows-native primitives for keeping WhatsApp session material under a protected
' directory without following reparse points. Path checks walk each existing component with
' GetFileAttributesW. Handle checks compare the final path reported for an open handle with the
' intended path and the protected root, and reject links, hard-linked files and the wrong object
' kind. The file and directory open helpers pass the open-reparse-point flag, and the create
' helpers can attach a caller-supplied security descriptor. Directory handles sit in an ordered
' chain that can be revalidated and whose last handle can be swapped, and the lease types make
' disposal run at most once.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Signals that another opener holds the file or directory (Win32 sharing or lock violation), so
''' callers can catch it separately from other IOException failures.
''' </summary>
Friend NotInheritable Class SilaWhatsAppSharingViolationException
    Inherits IOException

    Friend Sub New(ByVal nativeCode As Integer)
        MyBase.New("WA_PROTECTED_STORAGE_BUSY")
        ' HResult takes the HRESULT_FROM_WIN32 form of the native code; for code 32 it becomes
        ' &H80070020.
        HResult = &H80070000 Or nativeCode
    End Sub

End Class

''' <summary>
''' Generic storage failure with a fixed message code; the reason-code overload carries its detail
''' only in an inner InvalidOperationException.
''' </summary>
Friend NotInheritable Class SilaWhatsAppProtectedStorageException
    Inherits Exception

    Public Sub New()
        MyBase.New("WA_PROTECTED_STORAGE_ERROR")
    End Sub

    Friend Sub New(ByVal reasonCode As String)
        MyBase.New("WA_PROTECTED_STORAGE_ERROR", New InvalidOperationException(reasonCode))
    End Sub

End Class

''' <summary>
''' Checks a path before it is opened by refusing any existing component that is a reparse point.
''' </summary>
Friend NotInheritable Class SilaWhatsAppProtectedPathGuard
    Implements ISilaWhatsAppProtectedPathGuard

    ''' <summary>
    ''' GetFileAttributesW returns this all-ones value, INVALID_FILE_ATTRIBUTES, on failure.
    ''' </summary>
    Private Const InvalidFileAttributes As UInteger = &HFFFFFFFFUI

    <DllImport("kernel32.dll", EntryPoint:="GetFileAttributesW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function GetFileAttributes(ByVal pathValue As String) As UInteger
    End Function

    Public Sub AssertSafe(ByVal pathValue As String) Implements ISilaWhatsAppProtectedPathGuard.AssertSafe
        If String.IsNullOrWhiteSpace(pathValue) Then Throw New UnauthorizedAccessException()
        Const reparse As UInteger = &H400UI

        ' The path is made absolute first so relative and '..' segments are resolved before the
        ' walk; the root itself is not inspected, only the components below it.
        Dim fullPath = Path.GetFullPath(pathValue)
        Dim root = Path.GetPathRoot(fullPath)
        If String.IsNullOrWhiteSpace(root) Then Throw New UnauthorizedAccessException()
        Dim relative = fullPath.Substring(root.Length)
        ' The root's trailing separator is trimmed and re-added for each segment, so for
        ' C:\data\wa the walk checks C:\data and then C:\data\wa.
        Dim current = root.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        For Each segment In relative.Split(New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries)
            current = Path.Combine(current & Path.DirectorySeparatorChar, segment)
            Dim attributes = GetFileAttributes(current)
            If attributes = InvalidFileAttributes Then
                Dim code = Marshal.GetLastWin32Error()
                ' A missing component (file or path not found) ends the walk, because nothing
                ' below it exists yet that could be a link.
                If code = 2 OrElse code = 3 Then Exit For
                ' Sharing and lock violations surface as the busy exception; any other failure is
                ' raised with its native code.
                If code = 32 OrElse code = 33 Then Throw New SilaWhatsAppSharingViolationException(code)
                Throw New Win32Exception(code)
            End If
            ' &H400 is FILE_ATTRIBUTE_REPARSE_POINT, so a symbolic link or junction at any
            ' existing level is rejected.
            If (attributes And reparse) <> 0UI Then Throw New UnauthorizedAccessException()
        Next
    End Sub

End Class

''' <summary>
''' Verifies open handles rather than paths, so the object checked is the one actually used, and
''' hosts the native open and create helpers that produce those handles.
''' </summary>
Friend NotInheritable Class SilaWhatsAppWindowsProtectedHandleValidator
    Implements ISilaWhatsAppProtectedHandleValidator

    <DllImport("kernel32.dll", EntryPoint:="GetFinalPathNameByHandleW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function GetFinalPathNameByHandle(ByVal handle As SafeFileHandle,
                                                     ByVal pathBuffer As StringBuilder,
                                                     ByVal pathLength As UInteger,
                                                     ByVal flags As UInteger) As UInteger
    End Function

    <DllImport("kernel32.dll", EntryPoint:="CreateFileW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function CreateFile(ByVal pathValue As String, ByVal desiredAccess As UInteger, ByVal shareMode As UInteger, ByVal securityAttributes As IntPtr, ByVal creationDisposition As UInteger, ByVal flagsAndAttributes As UInteger, ByVal templateFile As IntPtr) As SafeFileHandle
    End Function

    <DllImport("kernel32.dll", EntryPoint:="CreateDirectoryW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function CreateDirectory(ByVal pathValue As String, ByVal securityAttributes As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Mirrors the native BY_HANDLE_FILE_INFORMATION layout field for field, with each FILETIME
    ''' split into low and high words; only attributes, link count, volume serial and file index are
    ''' read here.
    ''' </summary>
    Private Structure ByHandleFileInformation
        Public FileAttributes As UInteger
        Public CreationTimeLow As UInteger
        Public CreationTimeHigh As UInteger
        Public LastAccessTimeLow As UInteger
        Public LastAccessTimeHigh As UInteger
        Public LastWriteTimeLow As UInteger
        Public LastWriteTimeHigh As UInteger
        Public VolumeSerialNumber As UInteger
        Public FileSizeHigh As UInteger
        Public FileSizeLow As UInteger
        Public NumberOfLinks As UInteger
        Public FileIndexHigh As UInteger
        Public FileIndexLow As UInteger
    End Structure

    <DllImport("kernel32.dll", EntryPoint:="GetFileInformationByHandle", SetLastError:=True)>
    Private Shared Function GetFileInformationByHandle(ByVal handle As SafeFileHandle, ByRef information As ByHandleFileInformation) As Boolean
    End Function

    Public Sub Validate(ByVal handle As SafeFileHandle, ByVal intendedPath As String, ByVal protectedRoot As String) Implements ISilaWhatsAppProtectedHandleValidator.Validate
        ValidateCore(handle, intendedPath, protectedRoot, expectDirectory:=False)
    End Sub

    Friend Sub ValidateDirectory(ByVal handle As SafeFileHandle, ByVal intendedPath As String, ByVal protectedRoot As String)
        ValidateCore(handle, intendedPath, protectedRoot, expectDirectory:=True)
    End Sub

    ''' <summary>
    ''' Builds an identity from the volume serial and the 64-bit file index, which stays the same
    ''' for one object whatever path opened it; serial &amp;H1A2B3C4D with index high 0 and low
    ''' &amp;H10 gives 1A2B3C4D:0000000000000010.
    ''' </summary>
    Friend Function CaptureIdentity(ByVal handle As SafeFileHandle) As String
        Dim information As New ByHandleFileInformation()
        If handle Is Nothing OrElse handle.IsInvalid OrElse handle.IsClosed OrElse
           Not GetFileInformationByHandle(handle, information) Then
            Throw New UnauthorizedAccessException()
        End If
        Return information.VolumeSerialNumber.ToString("X8") & ":" &
               information.FileIndexHigh.ToString("X8") &
               information.FileIndexLow.ToString("X8")
    End Function

    Private Shared Sub ValidateCore(ByVal handle As SafeFileHandle, ByVal intendedPath As String,
                                    ByVal protectedRoot As String, ByVal expectDirectory As Boolean)
        If handle Is Nothing OrElse handle.IsInvalid OrElse handle.IsClosed Then Throw New UnauthorizedAccessException()
        Const directoryAttribute As UInteger = &H10UI
        Const reparse As UInteger = &H400UI
        Dim information As New ByHandleFileInformation()
        If Not GetFileInformationByHandle(handle, information) Then Throw New Win32Exception(Marshal.GetLastWin32Error())
        Dim isDirectory = (information.FileAttributes And directoryAttribute) <> 0UI
        ' Rejects reparse points and the wrong object kind. Files must also have exactly one link,
        ' because an extra hard link would give the same contents a second name, possibly outside
        ' the root.
        If (information.FileAttributes And reparse) <> 0UI OrElse isDirectory <> expectDirectory OrElse (Not expectDirectory AndAlso information.NumberOfLinks <> 1UI) Then
            Throw New UnauthorizedAccessException()
        End If
        Dim finalPath = ResolveFinalPath(handle)
        Dim intended = Path.GetFullPath(intendedPath)
        Dim root = Path.GetFullPath(protectedRoot).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        ' AndAlso binds tighter than OrElse, so this throws when the real path differs from the
        ' intended one, or when it is neither the root nor below root plus a separator; the
        ' separator keeps C:\store2 from passing for root C:\store.
        If Not String.Equals(finalPath, intended, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(finalPath, root, StringComparison.OrdinalIgnoreCase) AndAlso
           Not finalPath.StartsWith(root & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
            Throw New UnauthorizedAccessException()
        End If
    End Sub

    ''' <summary>
    ''' GetFinalPathNameByHandleW returns the length written when the buffer fits, or the size it
    ''' needs. A 600-character path returns 601 against the first 512 buffer, then 600 on the retry,
    ''' which is below 601 and is returned. Sizes above 32768 are refused.
    ''' </summary>
    Private Shared Function ResolveFinalPath(ByVal handle As SafeFileHandle) As String
        Dim length As UInteger = 512UI
        Do
            Dim buffer As New StringBuilder(CInt(length))
            Dim result = GetFinalPathNameByHandle(handle, buffer, length, 0UI)
            If result = 0UI Then Throw New Win32Exception(Marshal.GetLastWin32Error())
            If result < length Then Return NormalizeFinalPath(buffer.ToString())
            length = result
        Loop While length <= 32768UI
        Throw New UnauthorizedAccessException()
    End Function

    Private Shared Function NormalizeFinalPath(ByVal value As String) As String
        ' Flags 0 yields \\?\-prefixed paths; \\?\UNC\server\share\x becomes \\server\share\x by
        ' dropping the eight-character prefix.
        If value.StartsWith("\\?\UNC\", StringComparison.OrdinalIgnoreCase) Then
            Return Path.GetFullPath("\\" & value.Substring(8))
        End If
        ' The drive-letter form \\?\C:\... keeps everything after the four-character prefix, with
        ' index 5 being the colon; any other form, such as a volume GUID path, is refused.
        If value.StartsWith("\\?\", StringComparison.OrdinalIgnoreCase) AndAlso value.Length >= 7 AndAlso value(5) = ":"c Then
            Return Path.GetFullPath(value.Substring(4))
        End If
        Throw New UnauthorizedAccessException()
    End Function

    ''' <summary>
    ''' Opens the file if it exists, otherwise creates it with the given descriptor, and reports
    ''' through created whether this call made it. If the create loses a race with another creator
    ''' (file exists or already exists), it reopens the existing file instead.
    ''' </summary>
    Friend Shared Function OpenAuthority(ByVal pathValue As String, ByVal shareMode As UInteger,
                                          ByVal securityDescriptor As Byte(), ByRef created As Boolean) As FileStream
        Const fileReadData As UInteger = &H1UI
        Const fileWriteData As UInteger = &H2UI
        Const fileReadAttributes As UInteger = &H80UI
        Const readControl As UInteger = &H20000UI
        Const writeDac As UInteger = &H40000UI
        Const openExisting As UInteger = 3UI
        ' &H200000 opens a reparse point itself instead of its target; &H80 is the normal file
        ' attribute.
        Const flagsAndAttributes As UInteger = &H200000UI Or &H80UI
        Const desiredAccess As UInteger = fileReadData Or fileWriteData Or fileReadAttributes Or readControl Or writeDac

        created = False
        Dim handle = CreateFile(pathValue, desiredAccess, shareMode, IntPtr.Zero, openExisting, flagsAndAttributes, IntPtr.Zero)
        Dim lastError = If(handle.IsInvalid, Marshal.GetLastWin32Error(), 0)
        If handle.IsInvalid AndAlso (lastError = 2 OrElse lastError = 3) Then
            handle.Dispose()
            ' Disposition 1 is CREATE_NEW, so an existing file is never overwritten here.
            handle = CreateFileWithSecurity(pathValue, desiredAccess, shareMode, 1UI, flagsAndAttributes, securityDescriptor)
            If Not handle.IsInvalid Then created = True
            If handle.IsInvalid Then
                Dim secureCreateError = Marshal.GetLastWin32Error()
                handle.Dispose()
                If secureCreateError = 80 OrElse secureCreateError = 183 Then
                    handle = CreateFile(pathValue, desiredAccess, shareMode, IntPtr.Zero, openExisting, flagsAndAttributes, IntPtr.Zero)
                ElseIf secureCreateError = 32 OrElse secureCreateError = 33 Then
                    Throw New SilaWhatsAppSharingViolationException(secureCreateError)
                Else
                    Throw New Win32Exception(secureCreateError)
                End If
            End If
        End If
        If handle.IsInvalid Then
            ' Reached when the first open failed with something other than not-found, and when the
            ' reopen after a lost create race failed.
            Dim openError = Marshal.GetLastWin32Error()
            handle.Dispose()
            If openError = 32 OrElse openError = 33 Then Throw New SilaWhatsAppSharingViolationException(openError)
            Throw New Win32Exception(openError)
        End If
        ' The FileStream owns the handle from here, and a buffer size of 1 turns off FileStream
        ' buffering.
        Return New FileStream(handle, FileAccess.ReadWrite, 1, False)
    End Function

    ''' <summary>
    ''' Creates a new file only and fails if it exists. Share mode 0 shuts out every other opener
    ''' while the stream lives, and write-through sends writes to disk rather than leaving them in
    ''' the cache.
    ''' </summary>
    Friend Shared Function CreateProtectedFile(ByVal pathValue As String,
                                               ByVal securityDescriptor As Byte()) As FileStream
        Const fileReadData As UInteger = &H1UI
        Const fileWriteData As UInteger = &H2UI
        Const fileReadAttributes As UInteger = &H80UI
        Const readControl As UInteger = &H20000UI
        Const writeDac As UInteger = &H40000UI
        Const synchronize As UInteger = &H100000UI
        Const createNew As UInteger = 1UI
        Const flags As UInteger = &H200000UI Or &H80UI
        Const writeThrough As UInteger = &H80000000UI
        Dim handle = CreateFileWithSecurity(pathValue, fileReadData Or fileWriteData Or fileReadAttributes Or readControl Or writeDac Or synchronize,
                                            0UI, createNew, flags Or writeThrough, securityDescriptor)
        If handle.IsInvalid Then
            Dim code = Marshal.GetLastWin32Error()
            handle.Dispose()
            If code = 32 OrElse code = 33 Then Throw New SilaWhatsAppSharingViolationException(code)
            Throw New Win32Exception(code)
        End If
        Return New FileStream(handle, FileAccess.ReadWrite, 8192, False)
    End Function

    ''' <summary>
    ''' Attaches the descriptor only when one with bytes is given; otherwise a zero attributes
    ''' pointer leaves the directory with default security.
    ''' </summary>
    Friend Shared Sub CreateProtectedDirectory(ByVal pathValue As String,
                                               ByVal securityDescriptor As Byte())
        Dim attributes As New NativeSecurityAttributes()
        Dim descriptorHandle As GCHandle = Nothing
        Try
            If securityDescriptor IsNot Nothing AndAlso securityDescriptor.LongLength > 0 Then
                ' The descriptor array is pinned so its address stays valid while the native call
                ' reads it; the unmanaged copy and then the pin are released in the Finally
                ' blocks.
                descriptorHandle = GCHandle.Alloc(securityDescriptor, GCHandleType.Pinned)
                attributes.Length = Marshal.SizeOf(GetType(NativeSecurityAttributes))
                attributes.SecurityDescriptor = descriptorHandle.AddrOfPinnedObject()
                attributes.InheritHandle = False
            End If
            Dim attributesPointer = If(descriptorHandle.IsAllocated, Marshal.AllocHGlobal(attributes.Length), IntPtr.Zero)
            Try
                If attributesPointer <> IntPtr.Zero Then
                    Marshal.StructureToPtr(attributes, attributesPointer, False)
                End If
                If Not CreateDirectory(pathValue, attributesPointer) Then
                    Throw New Win32Exception(Marshal.GetLastWin32Error())
                End If
            Finally
                If attributesPointer <> IntPtr.Zero Then Marshal.FreeHGlobal(attributesPointer)
            End Try
        Finally
            If descriptorHandle.IsAllocated Then descriptorHandle.Free()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same marshalling as CreateProtectedDirectory; the attributes pointer stays zero
    ''' when no descriptor is given.
    ''' </summary>
    Private Shared Function CreateFileWithSecurity(ByVal pathValue As String, ByVal desiredAccess As UInteger,
                                                   ByVal shareMode As UInteger, ByVal creationDisposition As UInteger,
                                                   ByVal flagsAndAttributes As UInteger,
                                                   ByVal securityDescriptor As Byte()) As SafeFileHandle
        Dim attributes As New NativeSecurityAttributes()
        Dim descriptorHandle As GCHandle = Nothing
        Dim attributesPointer As IntPtr
        Try
            If securityDescriptor IsNot Nothing AndAlso securityDescriptor.LongLength > 0 Then
                descriptorHandle = GCHandle.Alloc(securityDescriptor, GCHandleType.Pinned)
                attributes.Length = Marshal.SizeOf(GetType(NativeSecurityAttributes))
                attributes.SecurityDescriptor = descriptorHandle.AddrOfPinnedObject()
                attributes.InheritHandle = False
                attributesPointer = Marshal.AllocHGlobal(attributes.Length)
                Marshal.StructureToPtr(attributes, attributesPointer, False)
            End If
            Return CreateFile(pathValue, desiredAccess, shareMode, attributesPointer, creationDisposition, flagsAndAttributes, IntPtr.Zero)
        Finally
            ' The unmanaged attributes copy and the pin are released after CreateFile returns, on
            ' success and on failure alike.
            If attributesPointer <> IntPtr.Zero Then Marshal.FreeHGlobal(attributesPointer)
            If descriptorHandle.IsAllocated Then descriptorHandle.Free()
        End Try
    End Function

    ''' <summary>
    ''' Mirrors SECURITY_ATTRIBUTES, and the Bool marshalling makes InheritHandle a four-byte native
    ''' BOOL.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure NativeSecurityAttributes
        Public Length As Integer
        Public SecurityDescriptor As IntPtr
        <MarshalAs(UnmanagedType.Bool)>
        Public InheritHandle As Boolean
    End Structure

    ''' <summary>
    ''' Read-only open that shares read, write and delete; returns Nothing when the file or path is
    ''' missing, so callers must check for Nothing.
    ''' </summary>
    Friend Shared Function OpenExistingNoFollow(ByVal pathValue As String) As FileStream
        Const fileReadData As UInteger = &H1UI
        Const fileReadAttributes As UInteger = &H80UI
        Const readControl As UInteger = &H20000UI
        Const readWriteShare As UInteger = 7UI
        Const openExisting As UInteger = 3UI
        Const flags As UInteger = &H200000UI Or &H80UI
        Dim handle = CreateFile(pathValue, fileReadData Or fileReadAttributes Or readControl,
                                readWriteShare, IntPtr.Zero, openExisting, flags, IntPtr.Zero)
        If handle.IsInvalid Then
            Dim code = Marshal.GetLastWin32Error()
            handle.Dispose()
            If code = 2 OrElse code = 3 Then Return Nothing
            If code = 32 OrElse code = 33 Then Throw New SilaWhatsAppSharingViolationException(code)
            Throw New Win32Exception(code)
        End If
        Return New FileStream(handle, FileAccess.Read, 1, False)
    End Function

    ''' <summary>
    ''' Requests delete and write-DAC rights but shares only read and write, so while it is held
    ''' others cannot open the file for deletion. The stream is read-only because no write-data
    ''' right is requested. A missing target returns Nothing.
    ''' </summary>
    Friend Shared Function OpenForMutationNoFollow(ByVal pathValue As String) As FileStream
        Const fileReadData As UInteger = &H1UI
        Const fileReadAttributes As UInteger = &H80UI
        Const delete As UInteger = &H10000UI
        Const readControl As UInteger = &H20000UI
        Const writeDac As UInteger = &H40000UI
        Const synchronize As UInteger = &H100000UI
        Const openExisting As UInteger = 3UI
        Const flags As UInteger = &H200000UI Or &H80UI
        Const desiredAccess As UInteger = fileReadData Or fileReadAttributes Or delete Or readControl Or writeDac Or synchronize
        Dim handle = CreateFile(pathValue, desiredAccess, 3UI, IntPtr.Zero, openExisting, flags, IntPtr.Zero)
        If handle.IsInvalid Then
            Dim code = Marshal.GetLastWin32Error()
            handle.Dispose()
            If code = 2 OrElse code = 3 Then Return Nothing
            If code = 32 OrElse code = 33 Then Throw New SilaWhatsAppSharingViolationException(code)
            Throw New Win32Exception(code)
        End If
        Return New FileStream(handle, FileAccess.Read, 1, False)
    End Function

    ''' <summary>
    ''' &amp;H2000000 (backup semantics) is needed to obtain a handle to a directory, and
    ''' &amp;H200000 keeps a reparse point from being followed. The default share mode 1 admits
    ''' other readers only.
    ''' </summary>
    Friend Shared Function OpenDirectoryNoFollow(ByVal pathValue As String, Optional ByVal requireWriteDac As Boolean = False, Optional ByVal shareMode As UInteger = 1UI) As SafeFileHandle
        Const fileListDirectory As UInteger = &H1UI
        Const fileTraverse As UInteger = &H20UI
        Const fileReadAttributes As UInteger = &H80UI
        Const readControl As UInteger = &H20000UI
        Const writeDac As UInteger = &H40000UI
        Const synchronize As UInteger = &H100000UI
        Const openExisting As UInteger = 3UI
        Const flags As UInteger = &H2000000UI Or &H200000UI
        Dim desiredAccess = fileListDirectory Or fileTraverse Or fileReadAttributes Or readControl Or synchronize Or If(requireWriteDac, writeDac, 0UI)
        Dim handle = CreateFile(pathValue, desiredAccess, shareMode, IntPtr.Zero, openExisting, flags, IntPtr.Zero)
        If handle.IsInvalid Then
            Dim code = Marshal.GetLastWin32Error()
            handle.Dispose()
            If code = 32 OrElse code = 33 Then Throw New SilaWhatsAppSharingViolationException(code)
            Throw New Win32Exception(code)
        End If
        Return handle
    End Function

End Class

''' <summary>
''' Ordered chain of directory handles from the protected root to the final directory.
''' </summary>
Friend NotInheritable Class SilaWhatsAppDirectoryHandleChain
    Implements IDisposable

    ''' <summary>
    ''' The two lists are parallel: the path at each index is the one its handle was opened for,
    ''' from the root first to the final directory last.
    ''' </summary>
    Private ReadOnly _handles As List(Of SafeFileHandle)
    Private ReadOnly _paths As List(Of String)

    ''' <summary>
    ''' The lists are stored as given, not copied, so Dispose also clears the caller's lists.
    ''' </summary>
    Friend Sub New(ByVal handleList As List(Of SafeFileHandle), ByVal pathList As List(Of String))
        _handles = handleList
        _paths = pathList
    End Sub

    Friend ReadOnly Property FinalHandle As SafeFileHandle
        Get
            If _handles Is Nothing OrElse _handles.Count = 0 Then Return Nothing
            Return _handles(_handles.Count - 1)
        End Get
    End Property

    ''' <summary>
    ''' Rechecks every handle against its path, so a directory replaced by a link after opening
    ''' fails here; lists of unequal size fail too.
    ''' </summary>
    Friend Sub Revalidate(ByVal validator As SilaWhatsAppWindowsProtectedHandleValidator, ByVal protectedRoot As String)
        If validator Is Nothing OrElse _handles Is Nothing OrElse _paths Is Nothing OrElse
           _handles.Count <> _paths.Count Then
            Throw New UnauthorizedAccessException()
        End If
        For index = 0 To _handles.Count - 1
            validator.ValidateDirectory(_handles(index), _paths(index), protectedRoot)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the final handle with one opened without delete sharing, after checking
    ''' that it names the same directory by identity. If the transition fails, the original
    ''' chain remains intact.
    ''' </summary>
    Friend Sub PromoteFinalForChildMutation(
        ByVal validator As SilaWhatsAppWindowsProtectedHandleValidator,
        ByVal protectedRoot As String,
        ByVal requireWriteDac As Boolean)
        If validator Is Nothing OrElse _handles Is Nothing OrElse _paths Is Nothing OrElse
           _handles.Count = 0 OrElse _handles.Count <> _paths.Count Then
            Throw New UnauthorizedAccessException()
        End If
        Dim index = _handles.Count - 1
        ' Identity is captured before the replacement is opened, so a directory swapped in between
        ' is caught by the comparison below.
        Dim identity = validator.CaptureIdentity(_handles(index))
        Dim promoted = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(
            _paths(index), requireWriteDac, 3UI)
        Try
            validator.ValidateDirectory(promoted, _paths(index), protectedRoot)
            If Not String.Equals(identity, validator.CaptureIdentity(promoted), StringComparison.Ordinal) Then
                Throw New UnauthorizedAccessException()
            End If
            Dim previous = _handles(index)
            _handles(index) = promoted
            ' Clearing the local hands ownership to the chain so the Finally does not dispose it;
            ' any failure before this point keeps the old handle and disposes the new one.
            promoted = Nothing
            previous.Dispose()
        Finally
            If promoted IsNot Nothing Then promoted.Dispose()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _handles Is Nothing Then Return
        ' Reverse order closes the deepest directory first. Exceptions are swallowed so one
        ' failing handle does not leave the rest open, and clearing the lists makes a second
        ' Dispose a no-op.
        For index = _handles.Count - 1 To 0 Step -1
            Try
                _handles(index).Dispose()
            Catch
            End Try
        Next
        _handles.Clear()
        If _paths IsNot Nothing Then _paths.Clear()
    End Sub

End Class

''' <summary>
''' Wraps one disposable so that releasing it happens once and reports only the fixed storage error.
''' </summary>
Friend NotInheritable Class SilaWhatsAppProtectedLease
    Implements IDisposable

    Private _inner As IDisposable

    Friend Sub New(ByVal inner As IDisposable)
        If inner Is Nothing Then Throw New ArgumentNullException(NameOf(inner))
        _inner = inner
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The exchange makes disposal run at most once, even if Dispose is called on two threads
        ' at the same time.
        Dim current = Interlocked.Exchange(Of IDisposable)(_inner, Nothing)
        If current Is Nothing Then Return
        Try
            current.Dispose()
        Catch
            ' Any failure from the inner object is replaced by the fixed storage error, with no
            ' inner exception attached.
            Throw New SilaWhatsAppProtectedStorageException()
        End Try
    End Sub

End Class

''' <summary>
''' Two independently held protected handles as one lease.
''' </summary>
Friend NotInheritable Class SilaWhatsAppCompositeLease
    Implements IDisposable

    Private _first As IDisposable
    Private _second As IDisposable

    Friend Sub New(ByVal first As IDisposable, ByVal second As IDisposable)
        _first = first
        _second = second
    End Sub

    ''' <summary>
    ''' The first part is disposed before the second, and either part may be Nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim one = Interlocked.Exchange(Of IDisposable)(_first, Nothing)
        ' Using on the second part guarantees it is disposed even when disposing the first one
        ' throws.
        Using second = Interlocked.Exchange(Of IDisposable)(_second, Nothing)
            If one IsNot Nothing Then one.Dispose()
        End Using
    End Sub

End Class
