Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' The legacy-storage route of saving a verified licence state: callers have already entered
    ''' the legacy route, and every check on the state, the code and the device is made by
    ''' SaveModernLicenseStateCore.
    ''' </summary>
    Private Sub SaveModernLicenseStateLegacy(state As VelratoClientLicenseState, activationCode As String,
                                             ownerName As String, deviceFingerprint As String,
                                             allowActivationIdentityReplacement As Boolean)
        SaveModernLicenseStateCore(state, activationCode, ownerName, deviceFingerprint, allowActivationIdentityReplacement)
    End Sub
End Module
