''' <summary>
''' Plain data carrier for one legacy activation write: code, application, user, device, activation
''' type, full-version flag and trial window, with no validation of its own.
''' </summary>
Public NotInheritable Class VelratoLegacyActivationWriteRequest

    Public Property ActivationCode As String
    Public Property ApplicationCode As String
    Public Property UserName As String
    Public Property DeviceSerial As String
    Public Property ActivationType As String
    Public Property IsFullVersion As Boolean
    Public Property ActivatedAt As DateTime
    Public Property TrialDays As Integer
    Public Property TrialStartsAt As DateTime
    Public Property TrialExpiresAt As DateTime

End Class
