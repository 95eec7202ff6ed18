''' <summary>
''' Data holder with no logic that pairs an expected old key with a candidate key for one session,
''' tagged by an operation Guid, a version number and a recovery state.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppRotationEnvelope
    Public Property Version As Integer

    Public Property OperationId As Guid

    Public Property DatabaseIdentity As String

    Public Property DeviceFingerprint As String

    Public Property SessionId As String

    Public Property State As VelratoWhatsAppSessionRecoveryState

    Public Property ExpectedOldKey As String

    Public Property CandidateKey As String
End Class
