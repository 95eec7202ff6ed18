' Builds directory, shared-directory and file security descriptors as byte arrays, and applies or
' verifies security through an open SafeFileHandle.
Imports Microsoft.Win32.SafeHandles

Friend Interface ISilaWhatsAppHandleDirectorySecurityPolicy
    Function CreateDirectorySecurityDescriptor() As Byte()
    Function CreateSharedDirectorySecurityDescriptor() As Byte()
    Function CreateFileSecurityDescriptor() As Byte()
    Sub Apply(ByVal handle As SafeFileHandle)
    Sub Verify(ByVal handle As SafeFileHandle)
End Interface
