''' <summary>إيصال تفعيل جهاز.</summary>
Public Class VelratoCloudDeviceActivationReceipt
    Public Property CompanyId As Guid
    Public Property DeviceId As Guid
    Public Property RequestId As Guid
    ''' <summary>
    ''' State is matched against exact string literals, so a Nothing or unlisted value makes
    ''' AllowsExplicitSameRequestRetry return False.
    ''' </summary>
    Public Property State As String
    Public Property ErrorCode As String
    Public Property Denial As Object
    Public Property GrantsSqlAccess As Boolean

    ''' <summary>
    ''' For example, State "Uncertain" gives True, while an empty State gives False because it
    ''' matches none of the three values.
    ''' </summary>
    Public ReadOnly Property AllowsExplicitSameRequestRetry As Boolean
        Get
            ' Retrying with the same request is allowed only in these three states.
            Return State = "AwaitingCredentials" OrElse State = "Rejected" OrElse State = "Uncertain"
        End Get
    End Property
End Class

''' <summary>الوصول المرخّص للجهاز.</summary>
Public Class VelratoCloudDeviceAccess
    Public Property ScopeId As Guid
    Public Property CompanyId As Guid
    Public Property BusinessId As Guid
    Public Property DeviceId As Guid
    Public Property TenantId As Guid
    Public Property SqlServer As String
    Public Property SqlUser As String
    Public Property SqlPassword As String
    ''' <summary>
    ''' Databases and Features start as Nothing, unlike the collections on VelratoCloudBinding, so
    ''' they stay Nothing until a value is assigned.
    ''' </summary>
    Public Property Databases As List(Of String)
    Public Property AuthorityUntilUtc As DateTime
    Public Property ServerUtc As DateTime
    Public Property SubscriptionExpiresUtc As DateTime?
    Public Property BillingStartsAtUtc As DateTime?
    Public Property AllowEarlyActivation As Boolean
    Public Property IsEarlyAccess As Boolean
    Public Property Features As List(Of String)
    Public Property LicenseKind As String
    Public Property LicenseId As Long
    Public Property AgreementId As Long
    Public Property SeatId As Long
End Class

''' <summary>
''' VelratoCloudBinding keeps one instance of this type in TrialSetup, next to the other trial
''' fields.
''' </summary>
Public Class VelratoCloudCompanySetup
    Public Property ActivityType As Integer
    Public Property FiscalYearStart As Date
    Public Property ChartType As Integer
End Class

''' <summary>عقد الربط بين طلب التجربة وإثبات الهاتف.</summary>
Public Class VelratoCloudTrialPhoneContext
    ''' <summary>
    ''' VelratoCloudBinding holds this context in DraftTrialContext, and it is Nothing there until
    ''' set.
    ''' </summary>
    Public Property RequestId As Guid
    Public Property RequestNonce As String
    Public Property Fingerprint As String
End Class

Public Class VelratoCloudTrialPhoneChallenge
    Public Property ChallengeId As Guid
    Public Property Phone As String
    Public Property RetryAfterSeconds As Integer
    Public Property SendState As String
End Class
