''' <summary>
''' Plain property classes describe WhatsApp sessions: one holds the options for a session, others
''' hold a session's status, a user's id, name and Lid, and a message's id, Jid and status. Three
''' response wrappers pair a Success flag and Message text with a Data payload, which is one
''' session, a list of sessions or one user. MVWhatsAppException carries errors and only forwards
''' its message and inner exception to the base Exception.
''' </summary>
Public Class MVWhatsAppSessionOptions
    Public Property Name As String
    Public Property PhoneNumber As String
    ''' <summary>
    ''' Each Boolean? here can hold Nothing as well as True or False, so an option left unset stays
    ''' distinct from an explicit False.
    ''' </summary>
    Public Property AccountProtection As Boolean?
    Public Property LogMessages As Boolean?
    Public Property WebhookUrl As String
    Public Property WebhookEnabled As Boolean?
    Public Property WebhookEvents As List(Of String)
    Public Property ReadIncomingMessages As Boolean?
    Public Property AutoRejectCalls As Boolean?
    Public Property IgnoreGroups As Boolean?
    Public Property IgnoreChannels As Boolean?
    Public Property IgnoreBroadcasts As Boolean?
    Public Property ProxyUrl As String
    Public Property AlwaysOnline As Boolean?
End Class

''' <summary>
''' Without an access modifier this class is Friend, visible only inside its own assembly, unlike
''' the Public classes here.
''' </summary>
Class MVWhatsAppSessionResponse
    Public Property Success As Boolean
    Public Property Data As MVWhatsAppSession
    Public Property Message As String
End Class

Class MVWhatsAppSessionsResponse
    Public Property Success As Boolean
    Public Property Data As List(Of MVWhatsAppSession)
    Public Property Message As String
End Class

Public Class MVWhatsAppSessionStatus
    Public Property Status As String
End Class

Public Class MVWhatsAppUserInfo
    Public Property Id As String
    Public Property Name As String
    Public Property Lid As String
End Class

Class MVWhatsAppUserInfoResponse
    Public Property Success As Boolean
    Public Property Data As MVWhatsAppUserInfo
    Public Property Message As String
End Class

Public Class MVWhatsAppException
    Inherits Exception

    Public Sub New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

Public Class MVWhatsAppMessage
    Public Property MsgId As Integer
    Public Property Jid As String
    Public Property Status As String
End Class
