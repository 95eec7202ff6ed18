''' <summary>
''' Prepares silent access with a password, bounded by a TimeSpan timeout.
''' </summary>
Public Interface ISilaRustDeskAccessClient
    Function PrepareSilentAccess(ByVal password As String, ByVal timeout As TimeSpan) As SilaRustDeskAccessResult
End Interface
