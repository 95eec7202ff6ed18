' A serializable data holder for license state, written and read as JSON through Newtonsoft.Json.
' It mixes plain legacy fields such as serial, owner, dates and flag with newer subscription
' terms, offline thresholds and the latest authority decision. Only IsMachineProtected is kept out
' of the JSON.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports Newtonsoft.Json
<Serializable>
Public Class LicenseJsonData

    ''' <summary>
    ''' JsonIgnore means this value is neither written nor read, so an object restored from JSON
    ''' always has it False until code sets it again.
    ''' </summary>
    <JsonIgnore>
    Public Property IsMachineProtected As Boolean
    Public Property LastObservedUtc As Date
    Public Property System_ACTIVATION As String
    Public Property System_Serial As String
    Public Property System_onwer As String
    Public Property System_date As DateTime
    Public Property lastonlinecheck As DateTime
    Public Property nextonlineckeck As DateTime
    Public Property lic_flg As Boolean
    Public Property ActivationType As String
    Public Property System_Expiredate As DateTime
    Public Property System_TrailDays As Integer
    Public Property ActivationModule As String
    Public Property IsModernLicense As Boolean
    Public Property LicenseKind As String
    Public Property LicenseStatus As String
    ''' <summary>
    ''' Nullable dates serialize as null when unset, unlike the plain Date properties, which fall
    ''' back to Date.MinValue.
    ''' </summary>
    Public Property ValidUntilUtc As Date?
    Public Property BillingStartsAtUtc As Date?
    Public Property AllowEarlyActivation As Boolean
    Public Property DurationMonths As Integer?
    Public Property LastVerifiedUtc As Date
    Public Property LastServerUtc As Date
    Public Property MaximumDevices As Integer
    Public Property EntitlementsVersion As Integer
    Public Property ExpiryWarningDays As Integer
    Public Property OfflineWarningDays As Integer
    Public Property OfflineBlockDays As Integer
    Public Property Generation As Long
    Public Property AuthorityDecision As String
    Public Property AuthorityResultCode As String
    Public Property AuthorityStopScope As String
    Public Property AuthorityDecisionUtc As Date
End Class
