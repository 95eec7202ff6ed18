''' <summary>Outcome of reading a signed offline envelope.</summary>
Public Enum VelratoOfflineEnvelopeStatus
    Ok
    BadFormat
    BadSignature
    BadEnvelope
    BadEntry
End Enum
