''' <summary>
''' Lightweight user returned by the offline picker.
''' </summary>
Public NotInheritable Class SilaOfflineLoginUser
    Public Property UserNo As Long
    Public Property UserName As String = String.Empty
End Class

''' <summary>
''' Offline company list plus the number of rows skipped while reading it.
''' </summary>
Public NotInheritable Class SilaOfflineCompanyList
    ''' <summary>
    ''' Read-only in the sense that the list instance can't be replaced: callers add to and clear
    ''' the same list, which is created with the object and so is never Nothing.
    ''' </summary>
    Public ReadOnly Property Companies() As List(Of SilaOfflineCompanyCard)
        Get
            Return _Companies
        End Get
    End Property

    ''' <summary>
    ''' Separate from Companies, so a reader can report skipped rows while still returning the rows
    ''' it could read.
    ''' </summary>
    Public Property Skipped() As Integer

    Private _Companies As New List(Of SilaOfflineCompanyCard)
End Class

''' <summary>
''' Sign-in rule values.
''' </summary>
Public NotInheritable Class SilaOfflineSignInPolicy
    ''' <summary>
    ''' Defaults to 0 when no value is assigned.
    ''' </summary>
    Public Property MaxDays() As Integer = 0
End Class

''' <summary>
''' Active offline session.
''' </summary>
Public NotInheritable Class SilaOfflineSession
    Public Property UserNo() As Long
    Public Property UserName() As String = String.Empty
    Public Property Company() As SilaOfflineCompanyCard
    Public Property DeviceCode() As String = String.Empty
    Public Property SignedInUtc() As Date
    ''' <summary>
    ''' Starts at None, so a session carries no warnings unless some are set.
    ''' </summary>
    Public Property Warnings() As SilaOfflineSessionWarnings = SilaOfflineSessionWarnings.None

    ''' <summary>
    ''' The setter is Friend, so only code in this assembly can mark the licence as checked; other
    ''' callers can only read it.
    ''' </summary>
    Public Property LicenceChecked() As Boolean
        Get
            Return _licenceChecked
        End Get
        Friend Set(ByVal value As Boolean)
            _licenceChecked = value
        End Set
    End Property

    ''' <summary>
    ''' Uses a Friend setter like LicenceChecked, so only code in this assembly can set it; the
    ''' value starts at 0.
    ''' </summary>
    Public Property LicenceDaysLeft() As Integer
        Get
            Return _licenceDaysLeft
        End Get
        Friend Set(ByVal value As Integer)
            _licenceDaysLeft = value
        End Set
    End Property

    Private _licenceChecked As Boolean
    Private _licenceDaysLeft As Integer
End Class

''' <summary>
''' Human-readable sign-in result.
''' </summary>
Public NotInheritable Class SilaOfflineSignInResult
    ''' <summary>
    ''' Session is meant to be read together with Status.
    ''' </summary>
    Public Property Status() As SilaOfflineSignInStatus
    Public Property Session() As SilaOfflineSession
    Public Property AttemptsLeft() As Integer
    Public Property WaitSeconds() As Integer
    Public Property DaysSinceLastOnline() As Integer
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so it can be shown or joined without a null
    ''' check.
    ''' </summary>
    Public Property Reason() As String = String.Empty
End Class
