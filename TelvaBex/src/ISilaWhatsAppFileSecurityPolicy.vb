''' <summary>
''' Path-based security calls: prepare and verify a directory, and apply to or verify a path.
''' </summary>
Public Interface ISilaWhatsAppFileSecurityPolicy
    Sub PrepareDirectory(ByVal pathValue As System.String)
    Sub VerifyDirectory(ByVal pathValue As System.String)
    Sub Apply(ByVal pathValue As System.String)
    Sub Verify(ByVal pathValue As System.String)
End Interface
