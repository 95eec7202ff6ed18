''' <summary>
''' نسخة إيصال ترخيص الفرع الموقع من السحابة.
''' </summary>
Public NotInheritable Class SilaBranchLicenceGrant
    ''' <summary>
    ''' نطاق المسجل الموقّع.
    ''' </summary>
    Public Property RegistryScope As String = String.Empty
    ''' <summary>
    ''' String properties start as String.Empty rather than Nothing, so an unset field reads as
    ''' empty text.
    ''' </summary>
    Public Property CloudAuthorityUtc As DateTime
    Public Property Route As String = String.Empty
    Public Property ConfirmedUtc As DateTime
    Public Property TimeSource As String = String.Empty
    ''' <summary>
    ''' Nullable, unlike the other time fields, so readers must handle a receipt with no end time.
    ''' </summary>
    Public Property LicenceUntilUtc As DateTime?
    Public Property BusinessId As Guid
    Public Property Database As String = String.Empty
    Public Property Product As String = String.Empty
    Public Property Machine As String = String.Empty
    Public Property CompanyKey As String = String.Empty
    ''' <summary>نافذة التنبيه (أيام).</summary>
    Public Property WarningDays As Integer
    ''' <summary>سقف الحجب (أيام).</summary>
    Public Property BlockDays As Integer
    Public Property SeenUtc As DateTime
End Class
