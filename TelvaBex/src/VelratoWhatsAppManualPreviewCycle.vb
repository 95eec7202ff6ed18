' Holds the data shapes for a WhatsApp sending workflow (import rows, batch counters, export rows,
' preview recipients) and two small state machines that hand out command identifiers.
' VelratoWhatsAppBatchPreviewModel copies its counters and options when built and again on every
' read, so a caller cannot change its state from outside. VelratoWhatsAppPreviewCycle keeps one
' normalized single-message draft and issues one preview object per unchanged draft; the expected
' order is UpdateDraft, CreatePreview, then ResolveRequestId or Complete with that same instance.
' VelratoWhatsAppBatchCommandCycle does the same keyed by a fingerprint string, and it refuses to
' reissue a command for the fingerprint it just completed.
Imports System.Collections.ObjectModel

Public NotInheritable Class VelratoWhatsAppCenterAccessResult
    Public Property Allowed As Boolean
    Public Property DiagnosticCode As String
    Public Property UserMessageArabic As String
End Class

Public NotInheritable Class VelratoWhatsAppImportInput
    Public Property AccountId As Long
    Public Property Name As String
    Public Property Phone As String
    Public Property ConsentStatus As String
    Public Property Selected As Boolean
End Class

Public NotInheritable Class VelratoWhatsAppImportRow
    Public Sub New()
        ' Every new row gets its own GUID, so two rows built from identical input are still
        ' distinct; verification starts at NotRequested.
        ImportRowId = Guid.NewGuid()
        PhoneVerificationState = SilaWhatsAppPhoneVerificationState.NotRequested
    End Sub

    Public Property ImportRowId As Guid
    Public Property AccountId As Long
    Public Property Name As String
    Public Property OriginalPhone As String
    Public Property RecipientE164 As String
    Public Property ImportedConsentStatus As String
    Public Property ConsentStatus As String
    Public Property Selected As Boolean
    Public Property IsEligible As Boolean
    Public Property ExclusionReason As String
    Public Property PhoneVerificationState As SilaWhatsAppPhoneVerificationState
    Public Property EnqueueOutcome As String
    Public Property JobStatus As String
    Public Property ProviderStatus As String
    Public Property DiagnosticCode As String
End Class

Public NotInheritable Class VelratoWhatsAppImportResult
    Public Sub New()
        Rows = New List(Of VelratoWhatsAppImportRow)()
        RejectedRows = New List(Of VelratoWhatsAppImportRow)()
    End Sub

    Public Property Rows As List(Of VelratoWhatsAppImportRow)
    Public Property RejectedRows As List(Of VelratoWhatsAppImportRow)
End Class

Public NotInheritable Class VelratoWhatsAppBatchCounters
    Public Property TotalCount As Integer
    Public Property PendingCount As Integer
    Public Property ClaimedCount As Integer
    Public Property UploadingCount As Integer
    Public Property SendingCount As Integer
    Public Property AcceptedCount As Integer
    Public Property FailedCount As Integer
    Public Property UnknownOutcomeCount As Integer
    Public Property CancelledCount As Integer

    Public ReadOnly Property WaitingCount As Integer
        Get
            Return PendingCount
        End Get
    End Property

    ''' <summary>
    ''' Sums the three active stages, e.g. 2 claimed + 1 uploading + 3 sending gives 6.
    ''' </summary>
    Public ReadOnly Property InProgressCount As Integer
        Get
            Return ClaimedCount + UploadingCount + SendingCount
        End Get
    End Property

    Public ReadOnly Property ProviderAcceptedCount As Integer
        Get
            Return AcceptedCount
        End Get
    End Property

    ''' <summary>
    ''' Groups the three end states other than acceptance. TotalCount is set directly and not
    ''' derived, so nothing here forces it to equal the sum of the stage counts.
    ''' </summary>
    Public ReadOnly Property NotCompletedCount As Integer
        Get
            Return FailedCount + UnknownOutcomeCount + CancelledCount
        End Get
    End Property
End Class

Public NotInheritable Class VelratoWhatsAppSafeExportRow
    Public Property Name As String
    Public Property E164 As String
    Public Property Eligibility As Boolean
    Public Property PhoneVerificationState As SilaWhatsAppPhoneVerificationState
    Public Property JobStatus As String
    Public Property ProviderStatus As String
    Public Property DiagnosticCode As String
End Class

Public NotInheritable Class VelratoWhatsAppBatchPreviewRecipient
    Public ReadOnly Property Name As String
    Public ReadOnly Property E164 As String

    Friend Sub New(name As String, e164 As String)
        ' A null name or number is stored as an empty string, so readers never see Nothing.
        Me.Name = If(name, String.Empty)
        Me.E164 = If(e164, String.Empty)
    End Sub
End Class

Public NotInheritable Class VelratoWhatsAppBatchPreviewModel
    Private ReadOnly _commandId As Guid
    Private ReadOnly _messageText As String
    Private ReadOnly _attachmentIdentity As String
    Private ReadOnly _counters As VelratoWhatsAppBatchCounters
    Private ReadOnly _selectedSample As ReadOnlyCollection(Of VelratoWhatsAppBatchPreviewRecipient)
    Private ReadOnly _options As VelratoWhatsAppBatchOptions

    ''' <summary>
    ''' The sample is copied into a new list before being wrapped, so later edits to the caller's
    ''' list do not show through; a null sample makes the List constructor throw
    ''' ArgumentNullException.
    ''' </summary>
    Friend Sub New(commandId As Guid, messageText As String, attachmentIdentity As String, counters As VelratoWhatsAppBatchCounters, selectedSample As IList(Of VelratoWhatsAppBatchPreviewRecipient), options As VelratoWhatsAppBatchOptions)
        _commandId = commandId
        _messageText = If(messageText, String.Empty)
        _attachmentIdentity = If(attachmentIdentity, String.Empty)
        _counters = CopyCounters(counters)
        _selectedSample = New ReadOnlyCollection(Of VelratoWhatsAppBatchPreviewRecipient)(New List(Of VelratoWhatsAppBatchPreviewRecipient)(selectedSample))
        _options = CopyOptions(options)
    End Sub

    Public ReadOnly Property CommandId As Guid
        Get
            Return _commandId
        End Get
    End Property

    Public ReadOnly Property MessageText As String
        Get
            Return _messageText
        End Get
    End Property

    Public ReadOnly Property AttachmentIdentity As String
        Get
            Return _attachmentIdentity
        End Get
    End Property

    Public ReadOnly Property Counters As VelratoWhatsAppBatchCounters
        Get
            ' Returns a fresh copy on each read, so editing the returned counters leaves this
            ' model unchanged.
            Return CopyCounters(_counters)
        End Get
    End Property

    Public ReadOnly Property SelectedSample As IReadOnlyList(Of VelratoWhatsAppBatchPreviewRecipient)
        Get
            Return _selectedSample
        End Get
    End Property

    Public ReadOnly Property Options As VelratoWhatsAppBatchOptions
        Get
            ' Returns a fresh copy, or Nothing when the model was built without options.
            Return CopyOptions(_options)
        End Get
    End Property

    Private Shared Function CopyCounters(value As VelratoWhatsAppBatchCounters) As VelratoWhatsAppBatchCounters
        ' Null counters become an all-zero instance, whereas CopyOptions below keeps Nothing as
        ' Nothing.
        If value Is Nothing Then Return New VelratoWhatsAppBatchCounters()
        Return New VelratoWhatsAppBatchCounters() With {
            .TotalCount = value.TotalCount,
            .PendingCount = value.PendingCount,
            .ClaimedCount = value.ClaimedCount,
            .UploadingCount = value.UploadingCount,
            .SendingCount = value.SendingCount,
            .AcceptedCount = value.AcceptedCount,
            .FailedCount = value.FailedCount,
            .UnknownOutcomeCount = value.UnknownOutcomeCount,
            .CancelledCount = value.CancelledCount}
    End Function

    Private Shared Function CopyOptions(value As VelratoWhatsAppBatchOptions) As VelratoWhatsAppBatchOptions
        If value Is Nothing Then Return Nothing
        Return New VelratoWhatsAppBatchOptions() With {
            .BatchId = value.BatchId,
            .ValidateNumbers = value.ValidateNumbers,
            .RetryDefiniteFailures = value.RetryDefiniteFailures,
            .DelayMinSeconds = value.DelayMinSeconds,
            .DelayMaxSeconds = value.DelayMaxSeconds,
            .PauseEveryCount = value.PauseEveryCount,
            .PauseMinSeconds = value.PauseMinSeconds,
            .PauseMaxSeconds = value.PauseMaxSeconds}
    End Function
End Class

''' <summary>
''' Stores its values exactly as given, without null normalization; VelratoWhatsAppPreviewCycle only
''' passes its non-null draft fields.
''' </summary>
Public NotInheritable Class VelratoWhatsAppCommandPreview
    Public ReadOnly Property CommandId As Guid
    Public ReadOnly Property RecipientE164 As String
    Public ReadOnly Property MessageText As String
    Public ReadOnly Property AttachmentIdentity As String

    Friend Sub New(commandId As Guid, recipientE164 As String, messageText As String, attachmentIdentity As String)
        Me.CommandId = commandId
        Me.RecipientE164 = recipientE164
        Me.MessageText = messageText
        Me.AttachmentIdentity = attachmentIdentity
    End Sub
End Class

Public NotInheritable Class VelratoWhatsAppPreviewCycle
    Private _recipientE164 As String = String.Empty
    Private _messageText As String = String.Empty
    Private _attachmentIdentity As String = String.Empty
    ''' <summary>
    ''' The preview currently issued for the draft; it is cleared whenever the draft changes, the
    ''' preview is completed, or the cycle is invalidated.
    ''' </summary>
    Private _active As VelratoWhatsAppCommandPreview
    ''' <summary>
    ''' _draftInitialized and _draftValid together gate CreatePreview: both must be True, which only
    ''' a successful UpdateDraft achieves.
    ''' </summary>
    Private _draftInitialized As Boolean
    Private _draftValid As Boolean

    Public Sub UpdateDraft(recipient As String, message As String, attachmentIdentity As String)
        ' The recipient and attachment are trimmed but the message is not, so adding trailing
        ' whitespace to the message counts as a change and yields a new preview.
        Dim normalizedRecipient = If(recipient, String.Empty).Trim()
        Dim normalizedMessage = If(message, String.Empty)
        Dim normalizedAttachment = If(attachmentIdentity, String.Empty).Trim()
        Try
            normalizedRecipient = VelratoWhatsAppE164.Normalize(normalizedRecipient)
        Catch
            _recipientE164 = String.Empty
            _messageText = normalizedMessage
            _attachmentIdentity = normalizedAttachment
            _active = Nothing
            _draftInitialized = True
            _draftValid = False
            Throw
        End Try
        ' Only a real ordinal change drops the active preview. Two calls with the same text and
        ' attachment keep one preview and one CommandId, while changing "Hi" to "Hi " produces a
        ' new one.
        If Not String.Equals(_recipientE164, normalizedRecipient, StringComparison.Ordinal) OrElse
           Not String.Equals(_messageText, normalizedMessage, StringComparison.Ordinal) OrElse
           Not String.Equals(_attachmentIdentity, normalizedAttachment, StringComparison.Ordinal) Then
            _recipientE164 = normalizedRecipient
            _messageText = normalizedMessage
            _attachmentIdentity = normalizedAttachment
            _active = Nothing
        End If
        _draftInitialized = True
        _draftValid = True
    End Sub

    Public Function CreatePreview() As VelratoWhatsAppCommandPreview
        ' A precondition: UpdateDraft must have succeeded since construction or the last
        ' Invalidate.
        If Not _draftInitialized OrElse Not _draftValid Then Throw New InvalidOperationException("WA_PREVIEW_DRAFT_INVALID")
        ' The preview is created lazily and then reused, so repeated calls for the same draft
        ' return the same instance and the same CommandId.
        If _active Is Nothing Then _active = New VelratoWhatsAppCommandPreview(Guid.NewGuid(), _recipientE164, _messageText, _attachmentIdentity)
        Return _active
    End Function

    Public Function ResolveRequestId(preview As VelratoWhatsAppCommandPreview) As Guid
        ' Staleness is tested by reference, not by value: a preview issued before a draft change,
        ' Complete or Invalidate is rejected even if its fields match the current draft.
        If preview Is Nothing OrElse _active Is Nothing OrElse Not ReferenceEquals(preview, _active) Then Throw New InvalidOperationException("WA_PREVIEW_STALE")
        Return preview.CommandId
    End Function

    Public Sub Complete(preview As VelratoWhatsAppCommandPreview)
        If preview Is Nothing OrElse _active Is Nothing OrElse Not ReferenceEquals(preview, _active) Then Throw New InvalidOperationException("WA_PREVIEW_STALE")
        ' Unlike the batch cycle, no record of the completed draft is kept, so calling
        ' CreatePreview again on the same draft issues a new GUID.
        _active = Nothing
    End Sub

    ''' <summary>
    ''' The stored draft values are kept; a later UpdateDraft with the same values revalidates the
    ''' draft without needing to detect a change.
    ''' </summary>
    Public Sub Invalidate()
        _active = Nothing
        _draftInitialized = False
        _draftValid = False
    End Sub
End Class

Public NotInheritable Class VelratoWhatsAppBatchCommandPreview
    Public ReadOnly Property CommandId As Guid
    ''' <summary>
    ''' The fingerprint is Friend, so only this assembly can compare it; callers outside see just
    ''' the CommandId.
    ''' </summary>
    Friend ReadOnly Property Fingerprint As String

    Friend Sub New(commandId As Guid, fingerprint As String)
        Me.CommandId = commandId
        Me.Fingerprint = fingerprint
    End Sub
End Class

Public NotInheritable Class VelratoWhatsAppBatchCommandCycle
    Private _active As VelratoWhatsAppBatchCommandPreview
    ''' <summary>
    ''' Holds the fingerprint of the last completed command until a different fingerprint is issued
    ''' or Invalidate runs.
    ''' </summary>
    Private _completedFingerprint As String

    Public Function CreateOrReuse(fingerprint As String) As VelratoWhatsAppBatchCommandPreview
        Dim normalizedFingerprint = If(fingerprint, String.Empty).Trim()
        ' Whitespace-only or null fingerprints are rejected after trimming.
        If normalizedFingerprint.Length = 0 Then Throw New ArgumentException("WA_BATCH_FINGERPRINT_REQUIRED", "fingerprint")
        ' The same fingerprint as the active preview returns the existing instance, so repeated
        ' requests reuse one CommandId.
        If _active IsNot Nothing AndAlso String.Equals(_active.Fingerprint, normalizedFingerprint, StringComparison.Ordinal) Then Return _active
        ' This blocks an immediate resend of a batch just completed. Trace: complete A, then ask
        ' for A again and it throws; ask for B instead and the memory of A is cleared, so A can be
        ' issued again after that.
        If _active Is Nothing AndAlso String.Equals(_completedFingerprint, normalizedFingerprint, StringComparison.Ordinal) Then Throw New InvalidOperationException("WA_BATCH_COMMAND_COMPLETED")
        _active = New VelratoWhatsAppBatchCommandPreview(Guid.NewGuid(), normalizedFingerprint)
        _completedFingerprint = Nothing
        Return _active
    End Function

    Public Function ResolveCommandId(preview As VelratoWhatsAppBatchCommandPreview, fingerprint As String) As Guid
        ' The caller must present both the issued instance and a fingerprint that still matches
        ' after trimming, which catches batch contents that changed after the preview was shown.
        If preview Is Nothing OrElse _active Is Nothing OrElse Not ReferenceEquals(preview, _active) OrElse
           Not String.Equals(_active.Fingerprint, If(fingerprint, String.Empty).Trim(), StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_BATCH_PREVIEW_STALE")
        End If
        Return preview.CommandId
    End Function

    Public Sub Invalidate()
        _active = Nothing
        ' Clearing the completed fingerprint as well lets the same batch be issued again after an
        ' explicit reset.
        _completedFingerprint = Nothing
    End Sub

    Public Sub Complete(preview As VelratoWhatsAppBatchCommandPreview)
        If preview Is Nothing OrElse _active Is Nothing OrElse Not ReferenceEquals(preview, _active) Then Throw New InvalidOperationException("WA_BATCH_PREVIEW_STALE")
        ' The fingerprint is recorded before the preview is dropped, so CreateOrReuse can refuse
        ' it on the next call.
        _completedFingerprint = _active.Fingerprint
        _active = Nothing
    End Sub
End Class

Public NotInheritable Class VelratoWhatsAppBulkReviewSummary
    Public Property EligibleSelectedCount As Integer
    Public Property ExcludedOrUnselectedCount As Integer
    Public Property RequiresExplicitConfirmation As Boolean
End Class

Public NotInheritable Class VelratoWhatsAppAutomationRuleDraft
    Public Property RuleCode As String
    Public Property TriggerCode As String
    Public Property TemplateId As Long?
    Public Property IsEnabled As Boolean
End Class

Public NotInheritable Class VelratoWhatsAppIndividualSourceIdentity
    Public ReadOnly Property SourceKind As String
    Public ReadOnly Property SourceId As String

    Friend Sub New(sourceKind As String, sourceId As String)
        ' Null source values are stored as empty strings.
        Me.SourceKind = If(sourceKind, String.Empty)
        Me.SourceId = If(sourceId, String.Empty)
    End Sub
End Class
