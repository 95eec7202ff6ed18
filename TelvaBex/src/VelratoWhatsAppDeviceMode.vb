''' <summary>
''' How a device takes part in sending, stored in TblWhatsAppDeviceConfig.DeviceMode
''' (CHECK DeviceMode IN (0,1,2)) and shown by index in the device mode list.
''' </summary>
Public Enum VelratoWhatsAppDeviceMode
    Independent = 0
    SharedQueueDispatcher = 1
    SharedQueueMember = 2
End Enum
