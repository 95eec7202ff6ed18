''' <summary>
''' Carries a chat user's login in progress, with an attempt counter that starts at zero and an
''' expiry ten minutes after the object is created.
''' </summary>
Public Class SilaTelegramPendingLogin
    Public Property LicenseWork As SilaLicenseWork
    Public Property ChatId As Long
    Public Property TelegramUserId As Long
    Public Property UserNo As Integer
    Public Property UserName As String = ""
    Public Property GroupNo As Integer
    Public Property GroupName As String = ""
    Public Property Attempts As Integer = 0
    Public Property ExpiresAt As Date = Date.Now.AddMinutes(10)
End Class
