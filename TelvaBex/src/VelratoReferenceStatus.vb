''' <summary>Outcome of building or refreshing a read-only reference copy; Unset means no outcome yet.</summary>
Public Enum VelratoReferenceStatus
    Unset
    Ok
    Cancelled
    Failed
    NotAReference
    AlreadyRunning
    SourceUnreachable
    TargetUnreachable
    ConnectionLost
    SchemaFailed
    UnclassifiedSecretColumn
End Enum
