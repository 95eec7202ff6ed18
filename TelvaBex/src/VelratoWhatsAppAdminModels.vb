''' <summary>
''' Holds one consent record as plain auto-properties with no validation, so the text fields accept
''' any string, including Nothing, and the caller decides the format.
''' </summary>
Public NotInheritable Class VelratoWhatsAppConsentSummary
Public Property ConsentId As Long
Public Property RecipientE164 As String
Public Property AccountId As Long
Public Property ConsentStatus As String
Public Property Source As String
Public Property Evidence As String
''' <summary>
''' EvidenceAtUtc and the two user ids are nullable, so Nothing means no value was set. CreatedAtUtc
''' and UpdatedAtUtc are plain Date and hold Date.MinValue until assigned.
''' </summary>
Public Property EvidenceAtUtc As Date?
Public Property CreatedByUser As Long?
Public Property UpdatedByUser As Long?
Public Property CreatedAtUtc As Date
Public Property UpdatedAtUtc As Date
''' <summary>
''' Arrays are reference types, so assigning this property shares the same array rather than copying
''' it.
''' </summary>
Public Property RowVersion As Byte()
End Class

''' <summary>
''' Carries the consent summary's recipient, account, status, source and evidence fields, without
''' ConsentId or audit fields, and has ExpectedRowVersion in place of RowVersion.
''' </summary>
Public NotInheritable Class VelratoWhatsAppConsentUpdate
Public Property RecipientE164 As String
Public Property AccountId As Long
Public Property ConsentStatus As String
Public Property Source As String
Public Property Evidence As String
Public Property EvidenceAtUtc As Date?
Public Property ExpectedRowVersion As Byte()
End Class

Public NotInheritable Class VelratoWhatsAppOutboxEventSummary
Public Property EventId As Long
Public Property OutboxId As Long
''' <summary>
''' PreviousStatus is nullable and NextStatus is not, so an event can record a transition that has
''' no prior status.
''' </summary>
Public Property PreviousStatus As VelratoWhatsAppJobStatus?
Public Property NextStatus As VelratoWhatsAppJobStatus
Public Property AttemptNo As Integer
Public Property DiagnosticCode As String
Public Property ProviderMessageId As String
Public Property DeviceFingerprint As String
Public Property UserId As Long?
Public Property CreatedUtc As Date
End Class

Public NotInheritable Class VelratoWhatsAppBatchOptions
Public Property BatchId As Guid
Public Property ValidateNumbers As Boolean
Public Property RetryDefiniteFailures As Boolean
''' <summary>
''' Initializers give each new instance a delay range of 5 to 6 seconds. A later assignment replaces
''' these values, and this class does not check their order or sign.
''' </summary>
Public Property DelayMinSeconds As Integer = 5
Public Property DelayMaxSeconds As Integer = 6
''' <summary>
''' The three pause settings have no initializer, so they start as Nothing.
''' </summary>
Public Property PauseEveryCount As Integer?
Public Property PauseMinSeconds As Integer?
Public Property PauseMaxSeconds As Integer?
End Class

Public NotInheritable Class VelratoWhatsAppQueueDetailSummary
Public Property OutboxId As Long
Public Property RequestId As Guid
''' <summary>
''' BatchId is nullable, so a queue item need not belong to a batch.
''' </summary>
Public Property BatchId As Guid?
Public Property RecipientE164 As String
Public Property MessageKind As String
Public Property SourceKind As String
Public Property SourceId As String
Public Property CreatedDeviceFingerprint As String
Public Property AssignedDispatcherFingerprint As String
Public Property Status As VelratoWhatsAppJobStatus
Public Property AttemptCount As Integer
Public Property ProviderMessageId As String
Public Property ProviderStatus As String
Public Property DiagnosticCode As String
Public Property UserMessage As String
Public Property CreatedUtc As Date
Public Property CompletedUtc As Date?
End Class

''' <summary>
''' Repeats every field of the batch options class and adds lifecycle flags, audit fields, a row
''' version and per-status counts. Unlike the options class, its delay properties have no
''' initializer and start at zero.
''' </summary>
Public NotInheritable Class VelratoWhatsAppBatchSummary
Public Property BatchId As Guid
Public Property Status As VelratoWhatsAppBatchStatus
Public Property ValidateNumbers As Boolean
Public Property RetryDefiniteFailures As Boolean
Public Property DelayMinSeconds As Integer
Public Property DelayMaxSeconds As Integer
Public Property PauseEveryCount As Integer?
Public Property PauseMinSeconds As Integer?
Public Property PauseMaxSeconds As Integer?
Public Property PauseRequested As Boolean
Public Property CancellationRequested As Boolean
Public Property CreatedBy As Long?
Public Property CreatedDeviceFingerprint As String
Public Property CreatedUtc As Date
Public Property StartedUtc As Date?
Public Property CompletedUtc As Date?
Public Property RowVersion As Byte()
''' <summary>
''' TotalCount and the eight per-status counts are set independently, so any link between the total
''' and the counts comes from whoever fills them.
''' </summary>
Public Property TotalCount As Integer
Public Property PendingCount As Integer
Public Property ClaimedCount As Integer
Public Property UploadingCount As Integer
Public Property SendingCount As Integer
Public Property AcceptedCount As Integer
Public Property FailedCount As Integer
Public Property UnknownOutcomeCount As Integer
Public Property CancelledCount As Integer
End Class
