''' <summary>
''' Data-only shapes for the cloud account, trial, enrollment and company flows, carrying no
''' behavior of their own. SilaCloudProfile supplies the SQL credentials, access mode and company
''' list that SilaCloudPolicy.ConnectionString checks, and its defaults shape that check.
''' </summary>
Public Class SilaCloudTrialPhoneProof
    Public Property ChallengeId As Guid
    Public Property Phone As String
    Public Property Proof As String
End Class

Public Class SilaCloudTrialVerification
    Public Property Context As VelratoCloudTrialPhoneContext
    Public Property Result As SilaCloudTrialPhoneProof
End Class

Public Class SilaCloudSavedAccount
    Public Property AccountId As String
    Public Property TenantId As Guid
    Public Property CustomerName As String
    Public Property BindingJson As String
End Class

Public Class SilaCloudCompany
    Public Property CompanyId As Guid
    Public Property CompanyName As String
    Public Property DatabaseName As String
    Public Property BusinessId As Guid
    Public Property Lifecycle As String
    ''' <summary>
    ''' Nothing means the date is not set.
    ''' </summary>
    Public Property TrialExpiresUtc As Date?
    Public Property LicenseId As Long?
    Public Property Features As List(Of String)
    Public Property LicenseKind As String
    Public Property LicenseExpiresUtc As Date?
    Public Property BillingStartsAtUtc As Date?
    Public Property AllowEarlyActivation As Boolean
    Public Property LicenseBlocked As Boolean
End Class

Public Class SilaCloudCompanyCreationPolicy
    ''' <summary>
    ''' Defaults to True, so an instance whose value is never set requires administration.
    ''' </summary>
    Public Property RequiresAdministration As Boolean = True
End Class

Public Class SilaCloudProfile
    ''' <summary>
    ''' The "Legacy" default lets ConnectionString open listed company databases; any other value
    ''' limits a device to the registry database.
    ''' </summary>
    Public Property DeviceAccessMode As String = "Legacy"
    Public Property TenantId As Guid
    Public Property CustomerName As String
    Public Property SqlServer As String
    Public Property RegistryDatabase As String
    Public Property SqlUser As String
    Public Property SqlPassword As String
    ''' <summary>
    ''' Starts as an empty list, but it can still be set to Nothing, which ConnectionString guards
    ''' against.
    ''' </summary>
    Public Property Companies As List(Of SilaCloudCompany) = New List(Of SilaCloudCompany)()
    Public Property ServerUtc As Date
    Public Property EntitlementValidUntilUtc As Date
End Class

Public Class SilaCloudEnrollment
    Public Property DeviceToken As String
End Class

Public Class SilaCloudTrialRelease
    Public Property Released As Boolean
    Public Property PreviousAccountRemoved As Boolean
End Class

Public Class SilaCloudJob
    Public Property RequestId As Guid
    Public Property State As String
    Public Property Message As String
End Class
