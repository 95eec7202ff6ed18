''' <summary>
''' سجل انتقال لحالة مسار الطلب: الحالة السابقة، الحالة الجديدة، وقت التغيير والمستخدم المنفذ.
''' </summary>
Public NotInheritable Class VelratoFatoraOrderPathHistoryEntry
    ''' <summary>
    ''' رقم السجل.
    ''' </summary>
    Public Property HistoryID As Long

    ''' <summary>
    ''' الحالة السابقة إن وجدت.
    ''' </summary>
    Public Property PreviousStatus As SilaFatoraOrderPathStatus?

    ''' <summary>
    ''' الحالة الجديدة.
    ''' </summary>
    Public Property NewStatus As SilaFatoraOrderPathStatus

    ''' <summary>
    ''' تاريخ ووقت التغيير.
    ''' </summary>
    Public Property ChangedAt As Date

    ''' <summary>
    ''' رقم المستخدم الذي نفذ الانتقال.
    ''' </summary>
    Public Property ChangedByUserNo As Long

    ''' <summary>
    ''' اسم المستخدم الذي نفذ الانتقال.
    ''' </summary>
    Public Property ChangedByUserName As String
End Class
