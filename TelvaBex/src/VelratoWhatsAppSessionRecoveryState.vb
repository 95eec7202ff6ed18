''' <summary>
''' Step of a session key rotation kept in the rotation envelope; None (0) means nothing is pending.
''' </summary>
Public Enum VelratoWhatsAppSessionRecoveryState
    None = 0
    Prepared
    RemoteSucceededPendingCommit
    CommittedPendingClear
End Enum
