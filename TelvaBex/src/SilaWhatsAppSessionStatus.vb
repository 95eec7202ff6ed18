''' <summary>
''' State of a device's WhatsApp session, kept in TblWhatsAppDeviceConfig.SessionStatus and read
''' back as a number.
''' </summary>
Public Enum SilaWhatsAppSessionStatus
    Unknown = 0
    Connecting = 1
    Connected = 2
    Disconnected = 3
    NeedScan = 4
    NeedPasskey = 5
    LoggedOut = 6
    Expired = 7
End Enum
