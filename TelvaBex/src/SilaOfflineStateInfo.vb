' Plain data holders passed around the offline store, with no logic of their own.
' SilaOfflineStateInfo is a mutable per-entry record: state, attempts, void links, capture
' metadata and owner approval. The result classes bundle a status or entry with flags such as
' ClockAdjusted and MirrorWritten. String properties default to String.Empty rather than Nothing.
Option Strict On
Option Explicit On

Public NotInheritable Class SilaOfflineStateInfo
    ''' <summary>
    ''' New records start as "pending", one of the values SilaOfflineStates.IsValid accepts.
    ''' </summary>
    Public Property State As String = SilaOfflineStates.Pending
    Public Property ResultCode As String = String.Empty
    Public Property OfficialNo As String = String.Empty
    Public Property Attempts As Integer
    Public Property MirrorWritten As Boolean
    Public Property UpdatedUtc As Date
    Public Property Seq As Long
    Public Property HasSummary As Boolean
    Public Property Kind As String = String.Empty
    Public Property Ref As String = String.Empty
    Public Property Device As String = String.Empty
    Public Property UserNo As Integer
    Public Property BranchId As Integer
    Public Property CapturedUtc As Date
    Public Property LocalDate As String = String.Empty
    Public Property RequestId As String = String.Empty
    Public Property Voided As Boolean
    ''' <summary>
    ''' Both void links are Long sequence numbers that stay 0 until something assigns them.
    ''' </summary>
    Public Property VoidedBySeq As Long
    Public Property VoidTargetSeq As Long
    Public Property OwnerApproved As Boolean
End Class

Public NotInheritable Class SilaOfflineVoidResult
    Public Property Status As VelratoOfflineVoidStatus
    Public Property Entry As SilaOfflineEntry
    Public Property ClockAdjusted As Boolean
End Class

Public NotInheritable Class SilaOfflineReplaceResult
    Public Property Status As VelratoOfflineReplaceStatus
    Public Property Entry As SilaOfflineEntry
    ''' <summary>
    ''' VoidEntry exists beside Entry because a replacement produces both a new entry and a voiding
    ''' entry.
    ''' </summary>
    Public Property VoidEntry As SilaOfflineEntry
    Public Property ClockAdjusted As Boolean
    Public Property MirrorWritten As Boolean
End Class

Public NotInheritable Class SilaOfflineStoredEntry
    Public Property Entry As SilaOfflineEntry
    Public Property State As SilaOfflineStateInfo
End Class

Public NotInheritable Class SilaOfflineCaptureResult
    Public Property Entry As SilaOfflineEntry
    Public Property ClockAdjusted As Boolean
    Public Property MirrorWritten As Boolean
End Class

Public NotInheritable Class SilaOfflineDeviceInfo
    Public Property DeviceKey As String = String.Empty
    Public Property DeviceCode As String = String.Empty
    Public Property SignPublicKey As String = String.Empty
    Public Property CompanyPublicKey As String = String.Empty
    Public Property FirstSeq As Long
    ''' <summary>
    ''' The provisioning time is kept as text, not as a Date.
    ''' </summary>
    Public Property ProvisionedUtc As String = String.Empty
End Class

Public NotInheritable Class SilaOfflineEnvelopeResult
    Public Property Status As VelratoOfflineEnvelopeStatus
    ''' <summary>
    ''' The list is created with the object and cannot be reassigned, so callers append to it and
    ''' never see Nothing.
    ''' </summary>
    Public ReadOnly Property Entries As New List(Of SilaOfflineEntry)
End Class
