' Locks WhatsApp session-key files and directories down to two Windows access rules: full control
' for the current user and full control for LocalSystem, with inheritance from the parent blocked.
' It also checks that existing objects carry exactly that rule list. Path-based entry points wrap
' each step in a path guard, and for directories they open a no-follow handle that is validated
' before and after the DACL is written or read. Handle-level writes and reads go through the
' native kernel-object security helper, while stream-level ones use FileStream access control.
' Each policy member that writes or builds a descriptor first asks the session key store whether
' the service may create directories, and throws UnauthorizedAccessException if not. Secret bytes
' are sealed separately with machine-scope DPAPI.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Serves path-based, stream-based and handle-based callers through three interfaces, and all of
''' them enforce or check the same two-rule layout.
''' </summary>
Public NotInheritable Class VelratoWhatsAppRestrictiveFileSecurityPolicy
    Implements ISilaWhatsAppFileSecurityPolicy, ISilaWhatsAppHandleFileSecurityPolicy, ISilaWhatsAppHandleDirectorySecurityPolicy

    ''' <summary>
    ''' Writes the inheritable owner-and-SYSTEM DACL straight onto an open directory handle. The
    ''' descriptor is passed as binary form to the native helper, which also sets the protected-DACL
    ''' flag so parent rules stop flowing in.
    ''' </summary>
    Private Sub IVelratoWhatsAppHandleDirectorySecurityPolicy_Apply(handle As SafeFileHandle) Implements ISilaWhatsAppHandleDirectorySecurityPolicy.Apply
        If VelratoWhatsAppSessionKeyStore.ServiceMayNotCreateDirectory() Then Throw New UnauthorizedAccessException()
        VelratoWhatsAppNativeHandleSecurity.Apply(handle, BuildDirectorySecurity().GetSecurityDescriptorBinaryForm())
    End Sub

    ''' <summary>
    ''' Reads the DACL back from the handle, loads it into a DirectorySecurity and tests it with the
    ''' same strict rules as files. Only explicit rules are passed on, and a missing user SID is
    ''' refused before any comparison.
    ''' </summary>
    Private Sub IVelratoWhatsAppHandleDirectorySecurityPolicy_Verify(handle As SafeFileHandle) Implements ISilaWhatsAppHandleDirectorySecurityPolicy.Verify
        Using current = WindowsIdentity.GetCurrent()
            If current Is Nothing OrElse current.User Is Nothing Then Throw New UnauthorizedAccessException()
            Dim security = New DirectorySecurity()
            security.SetSecurityDescriptorBinaryForm(VelratoWhatsAppNativeHandleSecurity.Read(handle))
            VerifyStrictRules(security.AreAccessRulesProtected,
                              security.GetAccessRules(True, False, GetType(SecurityIdentifier)),
                              current.User)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the directory descriptor as bytes for callers that need the raw form rather than
    ''' applying it to an existing handle.
    ''' </summary>
    Private Function IVelratoWhatsAppHandleDirectorySecurityPolicy_CreateDirectorySecurityDescriptor() As Byte() Implements ISilaWhatsAppHandleDirectorySecurityPolicy.CreateDirectorySecurityDescriptor
        If VelratoWhatsAppSessionKeyStore.ServiceMayNotCreateDirectory() Then Throw New UnauthorizedAccessException()
        Return BuildDirectorySecurity().GetSecurityDescriptorBinaryForm()
    End Function

    ''' <summary>
    ''' Builds the same owner-and-SYSTEM directory descriptor as the private variant, so no further
    ''' identity is granted.
    ''' </summary>
    Private Function IVelratoWhatsAppHandleDirectorySecurityPolicy_CreateSharedDirectorySecurityDescriptor() As Byte() Implements ISilaWhatsAppHandleDirectorySecurityPolicy.CreateSharedDirectorySecurityDescriptor
        If VelratoWhatsAppSessionKeyStore.ServiceMayNotCreateDirectory() Then Throw New UnauthorizedAccessException()
        Return BuildDirectorySecurity().GetSecurityDescriptorBinaryForm()
    End Function

    ''' <summary>
    ''' Returns the non-inheriting file form of the descriptor, behind the same service check.
    ''' </summary>
    Private Function IVelratoWhatsAppHandleDirectorySecurityPolicy_CreateFileSecurityDescriptor() As Byte() Implements ISilaWhatsAppHandleDirectorySecurityPolicy.CreateFileSecurityDescriptor
        If VelratoWhatsAppSessionKeyStore.ServiceMayNotCreateDirectory() Then Throw New UnauthorizedAccessException()
        Return BuildFileSecurity().GetSecurityDescriptorBinaryForm()
    End Function

    ''' <summary>
    ''' Sets the two-rule protected ACL on a file through its open stream, building it inline rather
    ''' than through BuildFileSecurity. The rules carry no inheritance flags.
    ''' </summary>
    Private Sub IVelratoWhatsAppHandleFileSecurityPolicy_Apply(stream As FileStream) Implements ISilaWhatsAppHandleFileSecurityPolicy.Apply
        If VelratoWhatsAppSessionKeyStore.ServiceMayNotCreateDirectory() Then Throw New UnauthorizedAccessException()
        Using current = WindowsIdentity.GetCurrent()
            If current Is Nothing OrElse current.User Is Nothing Then Throw New UnauthorizedAccessException()
            Dim security = New FileSecurity()
            security.SetAccessRuleProtection(True, False)
            security.AddAccessRule(New FileSystemAccessRule(current.User, FileSystemRights.FullControl, AccessControlType.Allow))
            security.AddAccessRule(New FileSystemAccessRule(CType(New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), IdentityReference),
                                                           FileSystemRights.FullControl,
                                                           AccessControlType.Allow))
            stream.SetAccessControl(security)
        End Using
    End Sub

    ''' <summary>
    ''' Checks the stream's ACL with the strict rule test. No service check runs here, so
    ''' verification still works where writing is refused.
    ''' </summary>
    Private Sub IVelratoWhatsAppHandleFileSecurityPolicy_Verify(stream As FileStream) Implements ISilaWhatsAppHandleFileSecurityPolicy.Verify
        Using current = WindowsIdentity.GetCurrent()
            If current Is Nothing OrElse current.User Is Nothing Then Throw New UnauthorizedAccessException()
            Dim security = stream.GetAccessControl()
            VerifyStrictRules(security.AreAccessRulesProtected,
                              security.GetAccessRules(True, False, GetType(SecurityIdentifier)),
                              current.User)
        End Using
    End Sub

    ''' <summary>
    ''' SetAccessRuleProtection(True, False) blocks inheritance and drops any inherited rules. Both
    ''' rules use ContainerInherit and ObjectInherit with PropagationFlags.None, so they cover the
    ''' directory and flow to files and subdirectories created beneath it. Throws when the process
    ''' has no user SID.
    ''' </summary>
    Friend Shared Function BuildDirectorySecurity() As DirectorySecurity
        Using current = WindowsIdentity.GetCurrent()
            If current Is Nothing OrElse current.User Is Nothing Then Throw New UnauthorizedAccessException()
            Dim security = New DirectorySecurity()
            security.SetAccessRuleProtection(True, False)
            Dim inheritance = CType(InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, InheritanceFlags)
            security.AddAccessRule(New FileSystemAccessRule(current.User, FileSystemRights.FullControl, inheritance, PropagationFlags.None, AccessControlType.Allow))
            security.AddAccessRule(New FileSystemAccessRule(CType(New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), IdentityReference),
                                                           FileSystemRights.FullControl,
                                                           inheritance,
                                                           PropagationFlags.None,
                                                           AccessControlType.Allow))
            Return security
        End Using
    End Function

    ''' <summary>
    ''' File counterpart of BuildDirectorySecurity: it uses the same protection and the same two
    ''' full-control Allow rules, but without inheritance flags.
    ''' </summary>
    Private Shared Function BuildFileSecurity() As FileSecurity
        Using current = WindowsIdentity.GetCurrent()
            If current Is Nothing OrElse current.User Is Nothing Then Throw New UnauthorizedAccessException()
            Dim security = New FileSecurity()
            security.SetAccessRuleProtection(True, False)
            security.AddAccessRule(New FileSystemAccessRule(current.User, FileSystemRights.FullControl, AccessControlType.Allow))
            security.AddAccessRule(New FileSystemAccessRule(CType(New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), IdentityReference),
                                                           FileSystemRights.FullControl,
                                                           AccessControlType.Allow))
            Return security
        End Using
    End Function

    ''' <summary>
    ''' Accepts an ACL only when it is protected and holds exactly two explicit rules, one for the
    ''' current user and one for LocalSystem. Example: {user FullControl, SYSTEM FullControl}
    ''' passes. Adding an Administrators rule makes the count 3 and fails. Two user rules keep the
    ''' count at 2, but the user check sees that SID twice and fails.
    ''' </summary>
    Private Shared Sub VerifyStrictRules(isProtected As Boolean,
                                         rules As AuthorizationRuleCollection,
                                         currentUser As SecurityIdentifier)
        If Not isProtected Then Throw New UnauthorizedAccessException("Protected WhatsApp session key ACL inherits parent rules.")
        Dim localSystem As New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing)
        If rules.Count <> 2 _
           OrElse Not HasOnlyFullControlAllowRule(rules, currentUser, currentUser) _
           OrElse Not HasOnlyFullControlAllowRule(rules, localSystem, currentUser) Then
            Throw New UnauthorizedAccessException("Protected WhatsApp session key ACL is not restrictive.")
        End If
    End Sub

    ''' <summary>
    ''' Scans every rule and returns False at the first one that is inherited, a Deny, not exactly
    ''' FullControl, or for a SID other than the given identity, the current user or LocalSystem.
    ''' Returns True only when the given identity occurs exactly once. A second match returns False
    ''' at once, and no match leaves seen False.
    ''' </summary>
    Private Shared Function HasOnlyFullControlAllowRule(rules As AuthorizationRuleCollection,
                                                        identity As SecurityIdentifier,
                                                        currentUser As SecurityIdentifier) As Boolean
        Dim seen = False
        For Each value As Object In rules
            Dim rule = CType(value, FileSystemAccessRule)
            If rule.IsInherited OrElse rule.AccessControlType <> AccessControlType.Allow _
               OrElse (Not rule.IdentityReference.Equals(identity) AndAlso Not rule.IdentityReference.Equals(currentUser) AndAlso Not rule.IdentityReference.Equals(New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing))) _
               OrElse rule.FileSystemRights <> FileSystemRights.FullControl Then Return False
            If rule.IdentityReference.Equals(identity) Then
                If seen Then Return False
                seen = True
            End If
        Next
        Return seen
    End Function

    ''' <summary>
    ''' Uses a fresh SilaWhatsAppProtectedPathGuard on every call. The public members call it on
    ''' entry and again on exit.
    ''' </summary>
    Private Shared Sub GuardIntrinsic(pathValue As String)
        Dim guard As New SilaWhatsAppProtectedPathGuard()
        guard.AssertSafe(pathValue)
    End Sub

    ''' <summary>
    ''' Opens the directory without following links and validates that same handle before and after
    ''' the DACL is written, then guards the path again. The method returns only if every check
    ''' passes on both sides of the change.
    ''' </summary>
    Public Sub PrepareDirectory(pathValue As String) Implements ISilaWhatsAppFileSecurityPolicy.PrepareDirectory
        GuardIntrinsic(pathValue)
        Dim validator As New SilaWhatsAppWindowsProtectedHandleValidator()
        Using handle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(pathValue, True, 1UI)
            validator.ValidateDirectory(handle, pathValue, pathValue)
            DirectCast(Me, ISilaWhatsAppHandleDirectorySecurityPolicy).Apply(handle)
            validator.ValidateDirectory(handle, pathValue, pathValue)
        End Using
        GuardIntrinsic(pathValue)
    End Sub

    ''' <summary>
    ''' Follows the same guard, open and double-validation sequence as PrepareDirectory, but the
    ''' middle step only reads and checks the DACL, the open passes False instead of True, and no
    ''' service check runs.
    ''' </summary>
    Public Sub VerifyDirectory(pathValue As String) Implements ISilaWhatsAppFileSecurityPolicy.VerifyDirectory
        GuardIntrinsic(pathValue)
        Dim validator As New SilaWhatsAppWindowsProtectedHandleValidator()
        Using handle = SilaWhatsAppWindowsProtectedHandleValidator.OpenDirectoryNoFollow(pathValue, False, 1UI)
            validator.ValidateDirectory(handle, pathValue, pathValue)
            DirectCast(Me, ISilaWhatsAppHandleDirectorySecurityPolicy).Verify(handle)
            validator.ValidateDirectory(handle, pathValue, pathValue)
        End Using
        GuardIntrinsic(pathValue)
    End Sub

    ''' <summary>
    ''' Path-based file write: applies BuildFileSecurity through File.SetAccessControl, bracketed by
    ''' the path guard. The identity check here gives a clearer message than the bare one
    ''' BuildFileSecurity would throw.
    ''' </summary>
    Public Sub Apply(pathValue As String) Implements ISilaWhatsAppFileSecurityPolicy.Apply
        If VelratoWhatsAppSessionKeyStore.ServiceMayNotCreateDirectory() Then Throw New UnauthorizedAccessException()
        GuardIntrinsic(pathValue)
        Using current = System.Security.Principal.WindowsIdentity.GetCurrent()
            If current Is Nothing OrElse current.User Is Nothing Then Throw New System.UnauthorizedAccessException("Current Windows identity is unavailable for session-key protection.")
            Dim security = BuildFileSecurity()
            System.IO.File.SetAccessControl(pathValue, security)
        End Using
        GuardIntrinsic(pathValue)
    End Sub

    ''' <summary>
    ''' Path-based check: reads the file's ACL by name and passes only explicit rules, as SIDs, to
    ''' the strict rule test.
    ''' </summary>
    Public Sub Verify(pathValue As String) Implements ISilaWhatsAppFileSecurityPolicy.Verify
        GuardIntrinsic(pathValue)
        Using current = System.Security.Principal.WindowsIdentity.GetCurrent()
            If current Is Nothing OrElse current.User Is Nothing Then Throw New System.UnauthorizedAccessException("Current Windows identity is unavailable for session-key verification.")
            Dim security = System.IO.File.GetAccessControl(pathValue)
            VerifyStrictRules(security.AreAccessRulesProtected, security.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier)), current.User)
        End Using
        GuardIntrinsic(pathValue)
    End Sub
End Class

''' <summary>
''' Wraps the advapi32 kernel-object security calls, writing and reading only the DACL part of a
''' descriptor on an open handle.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppNativeHandleSecurity
    Private Const DaclSecurityInformation As UInteger = &H4UI
    ''' <summary>
    ''' Combined with DaclSecurityInformation on write, so the DACL is stored as protected and
    ''' parent entries are not merged in.
    ''' </summary>
    Private Const ProtectedDaclSecurityInformation As UInteger = &H80000000UI

    <DllImport("advapi32.dll", EntryPoint:="SetKernelObjectSecurity", SetLastError:=True)>
    Private Shared Function SetKernelObjectSecurity(handle As SafeFileHandle, securityInformation As UInteger, securityDescriptor As IntPtr) As Boolean
    End Function

    <DllImport("advapi32.dll", EntryPoint:="GetKernelObjectSecurity", SetLastError:=True)>
    Private Shared Function GetKernelObjectSecurity(handle As SafeFileHandle, securityInformation As UInteger, securityDescriptor As Byte(), length As UInteger, ByRef lengthNeeded As UInteger) As Boolean
    End Function

    ''' <summary>
    ''' Rejects unusable handles and empty descriptors before any native call. The array is pinned
    ''' so its address stays fixed while native code reads it, and it is freed in Finally even when
    ''' the call fails. A False result becomes a Win32Exception carrying the last error.
    ''' </summary>
    Friend Shared Sub Apply(handle As SafeFileHandle, descriptor As Byte())
        If handle Is Nothing OrElse handle.IsInvalid OrElse handle.IsClosed OrElse descriptor Is Nothing OrElse descriptor.Length = 0 Then Throw New UnauthorizedAccessException()
        Dim pinned = GCHandle.Alloc(descriptor, GCHandleType.Pinned)
        Try
            If Not SetKernelObjectSecurity(handle, ProtectedDaclSecurityInformation Or DaclSecurityInformation, pinned.AddrOfPinnedObject()) Then Throw New Win32Exception(Marshal.GetLastWin32Error())
        Finally
            pinned.Free()
        End Try
    End Sub

    ''' <summary>
    ''' Uses two calls: the first passes no buffer and length 0 and only reports the needed size in
    ''' lengthNeeded. The buffer is then sized to that value and the second call fills it.
    ''' </summary>
    Friend Shared Function Read(handle As SafeFileHandle) As Byte()
        Dim lengthNeeded As UInteger
        If handle Is Nothing OrElse handle.IsInvalid OrElse handle.IsClosed Then Throw New UnauthorizedAccessException()
        GetKernelObjectSecurity(handle, DaclSecurityInformation, Nothing, 0UI, lengthNeeded)
        Dim prefetchError = Marshal.GetLastWin32Error()
        ' A zero size, or any error code other than 0 and &H7A, means the probe itself failed, and
        ' that code is raised as a Win32Exception.
        If lengthNeeded = 0 OrElse (prefetchError <> 0 AndAlso prefetchError <> &H7A) Then Throw New Win32Exception(prefetchError)
        Dim descriptor(CInt(lengthNeeded) - 1) As Byte
        If Not GetKernelObjectSecurity(handle, DaclSecurityInformation, descriptor, lengthNeeded, lengthNeeded) Then Throw New Win32Exception(Marshal.GetLastWin32Error())
        Return descriptor
    End Function
End Class

''' <summary>
''' Seals secrets with DPAPI at LocalMachine scope, so the blob is bound to the machine rather than
''' to one user account. The entropy array is passed through unchanged and must match between
''' Protect and Unprotect.
''' </summary>
Public NotInheritable Class VelratoWhatsAppDpapiSecretProtector
    Implements ISilaWhatsAppSecretProtector

    Public Function Protect(data() As Byte, entropy() As Byte) As Byte() Implements ISilaWhatsAppSecretProtector.Protect
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
        Return ProtectedData.Protect(data, entropy, DataProtectionScope.LocalMachine)
    End Function
    ''' <summary>
    ''' Null data is rejected early with ArgumentNullException. A mismatched entropy or a blob from
    ''' another machine fails inside ProtectedData.Unprotect.
    ''' </summary>
    Public Function Unprotect(data() As Byte, entropy() As Byte) As Byte() Implements ISilaWhatsAppSecretProtector.Unprotect
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
        Return ProtectedData.Unprotect(data, entropy, DataProtectionScope.LocalMachine)
    End Function
End Class
