''' <summary>
''' Plain property holders with no behaviour. The first records the state of a copied reference
''' database: its source, consistency, fingerprints, table counts, refresh and verify times, and
''' last error. The second reports the outcome of an operation. String properties start as empty
''' strings rather than Nothing, and the nullable DateTime properties stay Nothing until they are
''' set.
''' </summary>
Public NotInheritable Class VelratoReferenceInfo

    Public Property Exists As Boolean
    Public Property SourceServer As String = String.Empty
    Public Property SourceDatabase As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property AsOfUtc As DateTime?
    Public Property AsOfRule As String = String.Empty
    Public Property ConsistencyMode As String = String.Empty
    Public Property IsConsistent As Boolean
    Public Property SchemaFingerprint As String = String.Empty
    Public Property QuickSignature As String = String.Empty
    Public Property PolicyHash As String = String.Empty
    Public Property TablesCopied As Integer
    Public Property TablesSkipped As Integer
    Public Property TablesFailed As Integer
    Public Property AttachmentsEnabled As Boolean
    Public Property LastRefreshStartedUtc As DateTime?
    Public Property LastRefreshEndedUtc As DateTime?
    Public Property LastVerifiedUtc As DateTime?
    Public Property LastError As String = String.Empty
    Public Property IsUsable As Boolean
    Public Property CreatedUtc As DateTime?

End Class

Public NotInheritable Class VelratoReferenceOperationResult

    Public Property Status As VelratoReferenceStatus = VelratoReferenceStatus.Ok
    Public Property Message As String = String.Empty

    ''' <summary>
    ''' Success is worked out from Status on every read, so the only way to change the outcome is to
    ''' set Status. Any status other than Ok counts as failure, whatever Message says.
    ''' </summary>
    Public ReadOnly Property Success As Boolean
        Get
            Return Status = VelratoReferenceStatus.Ok
        End Get
    End Property

End Class
