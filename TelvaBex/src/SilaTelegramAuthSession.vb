''' <summary>
''' Holds a logged-in chat user's identity, group, numeric StoreID, TreeCostID, KhazenaID and
''' CardKhazenaID values, login and last-activity times, and an expiry defaulting to twelve hours
''' after construction. Security values are keyed case-insensitively.
''' </summary>
Public Class SilaTelegramAuthSession
    Public Property LicenseWork As SilaLicenseWork
    Public Property ChatId As Long
    Public Property TelegramUserId As Long
    Public Property UserNo As Integer
    Public Property UserName As String = ""
    Public Property GroupNo As Integer
    Public Property GroupName As String = ""
    Public Property StoreID As Integer
    Public Property TreeCostID As Integer
    Public Property KhazenaID As Integer
    Public Property CardKhazenaID As Integer
    Public Property LoginAt As Date = Date.Now
    Public Property LastActivityAt As Date = Date.Now
    Public Property ExpiresAt As Date = Date.Now.AddHours(12)
    Public Property SecurityValues As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
End Class
