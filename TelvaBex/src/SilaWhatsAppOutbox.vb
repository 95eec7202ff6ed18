''' <summary>
''' Holds a WhatsApp outbox's authorization check along with plain data shapes for enqueue requests
''' (with an optional attachment), queued jobs, device settings and per-batch pacing. The
''' authorization policy is built from two caller-supplied delegates, one for an entitlement lookup
''' and one for a user permission lookup. Both of its queue entry points route through one private
''' check, so enqueuing and processing are granted or refused together. The remaining classes are
''' mutable property bags with no validation. Only the job's save note and the standalone policy
''' factory compute anything.
''' </summary>
Public NotInheritable Class SilaWhatsAppRuntimeAuthorizationPolicy
    Implements ISilaWhatsAppRuntimeAuthorizationPolicy

    ''' <summary>
    ''' These two values are passed verbatim to the injected delegates, so renaming either changes
    ''' what the entitlement and permission lookups search for.
    ''' </summary>
    Public Const RequiredEntitlementTitle As String = "الواتساب"
    Public Const RequiredPermissionName As String = "BarWhatsApp"

    Private ReadOnly _hasEntitlement As Func(Of String, Boolean)
    Private ReadOnly _hasAuthenticatedPermission As Func(Of Long?, String, Boolean)

    ''' <summary>
    ''' Rejecting null delegates here lets IsAuthorized invoke them later without checking for null.
    ''' </summary>
    Public Sub New(hasEntitlement As Func(Of String, Boolean),
                   hasAuthenticatedPermission As Func(Of Long?, String, Boolean))
        If hasEntitlement Is Nothing Then
            Throw New ArgumentNullException(NameOf(hasEntitlement))
        End If
        If hasAuthenticatedPermission Is Nothing Then
            Throw New ArgumentNullException(NameOf(hasAuthenticatedPermission))
        End If
        _hasEntitlement = hasEntitlement
        _hasAuthenticatedPermission = hasAuthenticatedPermission
    End Sub

    ''' <summary>
    ''' For the same user this gives the same answer as CanProcessQueue, since both return
    ''' IsAuthorized(userId).
    ''' </summary>
    Public Function CanEnqueue(userId As Long?, sourceKind As String, sourceId As String) As Boolean Implements ISilaWhatsAppQueueAuthorizationPolicy.CanEnqueue
        Return IsAuthorized(userId)
    End Function

    Public Function CanProcessQueue(userId As Long?) As Boolean Implements ISilaWhatsAppRuntimeAuthorizationPolicy.CanProcessQueue
        Return IsAuthorized(userId)
    End Function

    ''' <summary>
    ''' AndAlso short-circuits in order, so a missing or negative userId (for example, -1) returns
    ''' False without calling either delegate, and the permission delegate runs only after the
    ''' entitlement delegate returns True.
    ''' </summary>
    Private Function IsAuthorized(userId As Long?) As Boolean
        Return userId.HasValue AndAlso userId.Value >= 0 AndAlso
               _hasEntitlement.Invoke(RequiredEntitlementTitle) AndAlso
               _hasAuthenticatedPermission.Invoke(userId, RequiredPermissionName)
    End Function
End Class

Public NotInheritable Class SilaWhatsAppDeviceConfiguration
    Public Property DeviceFingerprint As String
    Public Property Mode As VelratoWhatsAppDeviceMode
    Public Property DispatcherFingerprint As String
    Public Property SessionId As String
    Public Property Enabled As Boolean
End Class

Public NotInheritable Class SilaWhatsAppOutboxJob
    Public Property OutboxId As Long
    Public Property RequestId As Guid
    Public Property BatchId As Guid?
    Public Property RecipientE164 As String
    Public Property Text As String
    Public Property MessageKind As String
    Public Property AssignedDispatcherFingerprint As String
    Public Property SessionId As String
    Public Property Status As VelratoWhatsAppJobStatus
    Public Property LeaseToken As String
    Public Property NextAttemptAtUtc As Date
    Public Property AttemptCount As Integer
    Public Property CancellationRequested As Boolean
    Public Property AccountPhoneWasSaved As Boolean
    Public Property AccountPhoneSaveDenied As Boolean

    ''' <summary>
    ''' If both flags are set, the saved message wins over the denied one. The leading NewLine lets
    ''' the result be appended straight after other text, and the empty result when neither flag is
    ''' set appends nothing.
    ''' </summary>
    Public ReadOnly Property AccountPhoneSaveNote As String
        Get
            If AccountPhoneWasSaved Then
                Return Environment.NewLine & "تم حفظ رقم الهاتف في بيانات الحساب."
            ElseIf AccountPhoneSaveDenied Then
                Return Environment.NewLine & "لم يُحفظ هاتف الحساب لعدم توفر صلاحية تعديل الحسابات."
            End If
            Return String.Empty
        End Get
    End Property
End Class

Public NotInheritable Class SilaWhatsAppOutboxAttachment
    Public Property AttachmentId As Long
    Public Property MediaBlobId As Long?
    Public Property AttachmentKind As String
    Public Property SafeFileName As String
    Public Property MimeType As String
    Public Property SizeBytes As Long
    Public Property Sha256 As String
    Public Property TemporaryBytes As Byte()
    Public Property ActualSizeBytes As Long?
    Public Property ValidationDiagnosticCode As String
End Class

Public NotInheritable Class SilaWhatsAppEnqueueRequest
    Public Property RequestId As Guid
    Public Property BatchId As Guid?
    Public Property RecipientE164 As String
    Public Property Text As String
    Public Property MessageKind As String
    Public Property SourceKind As String
    Public Property SourceId As String
    Public Property CreatingDeviceFingerprint As String
    Public Property UserId As Long?
    Public Property ConsentAccountId As Long?
    Public Property AccountPhoneToSaveId As Long?
    Public Property Attachment As SilaWhatsAppOutboxAttachment
End Class

Public NotInheritable Class SilaWhatsAppBatchExecutionPolicy
    Public Property BatchId As Guid?
    Public Property RetryDefiniteFailures As Boolean
    Public Property DelayMinSeconds As Integer
    Public Property DelayMaxSeconds As Integer
    Public Property PauseEveryCount As Integer?
    Public Property PauseMinSeconds As Integer?
    Public Property PauseMaxSeconds As Integer?
    Public Property AcceptedCount As Integer

    ''' <summary>
    ''' Builds the policy for a send with no batch. It retries definite failures and sets a 5 to 6
    ''' second delay range. The three pause values stay Nothing, so no periodic pause is configured,
    ''' and AcceptedCount starts at 0.
    ''' </summary>
    Public Shared Function ForStandalone() As SilaWhatsAppBatchExecutionPolicy
        Return New SilaWhatsAppBatchExecutionPolicy() With {
            .BatchId = Nothing,
            .RetryDefiniteFailures = True,
            .DelayMinSeconds = 5,
            .DelayMaxSeconds = 6,
            .AcceptedCount = 0
        }
    End Function
End Class
