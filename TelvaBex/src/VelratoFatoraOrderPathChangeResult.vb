''' <summary>
''' نتيجة محاولة تغيير مسار الطلب.
''' </summary>
Public NotInheritable Class VelratoFatoraOrderPathChangeResult
    ''' <summary>
    ''' Both statuses are nullable. The database allows a path with no status, and a first history
    ''' entry has no previous status.
    ''' </summary>
    Public Property Outcome As SilaFatoraOrderPathChangeOutcome
    Public Property OrderPathID As Long?

    ''' <summary>
    ''' الحالة السابقة المحفوظة قبل التغيير.
    ''' </summary>
    Public Property PreviousStatus As SilaFatoraOrderPathStatus?

    ''' <summary>
    ''' الحالة الجديدة بعد اكتمال التغيير أو الحالة الحالية بعد تعطيله.
    ''' </summary>
    Public Property CurrentStatus As SilaFatoraOrderPathStatus?
End Class
