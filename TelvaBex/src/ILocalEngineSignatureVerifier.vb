''' <summary>
''' One Verify call mapping a file path to a LocalEngineSignatureResult.
''' </summary>
Friend Interface ILocalEngineSignatureVerifier
    Function Verify(ByVal path As String) As LocalEngineSignatureResult
End Interface
