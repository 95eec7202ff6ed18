''' <summary>
''' A snapshot of one instrument's listener: one device, one listening port.
''' </summary>
Public NotInheritable Class LabDeviceListenerStatus
    '✅ 1) #
    Public Property InstrumentID As Long

    '✅ 2) اسم الجهاز
    Public Property InstrumentName As String = ""

    '✅ 3) البورت
    Public Property Port As Integer

    '✅ 4) عنوان IP للجهاز
    Public Property DeviceAddress As String = ""

    '✅ 5) هل يتوصل بالاجهزة
    Public Property ConnectsToDevice As Boolean

    Public Property State As String = ""

    ' ✅ 6) حالة العمل
    Public Property Detail As String = ""


    ''' <summary>
    ''' Nullable: Nothing means no message time is recorded, so check HasValue before formatting or
    ''' comparing it.
    ''' </summary>
    Public Property LastMessageAt As Date?

    '  الاتصالات المنفَّذة
    Public Property Connections As Integer

    ' ✅ 7) عدد الرسائل المستلمة
    Public Property MessagesReceived As Long

End Class
