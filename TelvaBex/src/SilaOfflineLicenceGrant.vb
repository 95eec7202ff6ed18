''' <summary>
''' One licence grant row, already decoded for local gating.
''' </summary>
Public NotInheritable Class SilaOfflineLicenceGrant
    ''' <summary>
    ''' TimeSource is meant to hold one of these two values, but the property is a plain string and
    ''' nothing in this class checks it.
    ''' </summary>
    Public Const SourceServer As String = "server"
    Public Const SourceLicenceClock As String = "licence-clock"

    Public Property Route As String = String.Empty
    Public Property ConfirmedUtc As Date
    Public Property TimeSource As String = String.Empty
    ''' <summary>
    ''' Nullable, so a grant may have no end date at all; callers must handle Nothing before
    ''' comparing dates.
    ''' </summary>
    Public Property LicenceUntilUtc As Date?
    Public Property BusinessId As Guid
    Public Property Machine As String = String.Empty
    Public Property DeviceKey As String = String.Empty
    Public Property CompanyKey As String = String.Empty
    ''' <summary>
    ''' WarningDays and BlockDays are plain integers with no range checks here.
    ''' </summary>
    Public Property WarningDays As Integer
    Public Property BlockDays As Integer
    Public Property EntrySeq As Long
    Public Property SeenUtc As Date
End Class
