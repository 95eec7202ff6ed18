''' <summary>
''' Lists the states a connection can be in; Unknown is zero, so an unset value reads as Unknown.
''' </summary>
Public Enum MVWhatsAppConnectionState
    Unknown = 0
    LoggedOut = 1
    Connecting = 2
    Connected = 3
    Disconnected = 4
    Failed = 5
    Timeout = 6
End Enum
