' Apply and Verify work on an already open FileStream instead of a path.
Imports System.IO

Friend Interface ISilaWhatsAppHandleFileSecurityPolicy
    Sub Apply(ByVal stream As FileStream)
    Sub Verify(ByVal stream As FileStream)
End Interface
