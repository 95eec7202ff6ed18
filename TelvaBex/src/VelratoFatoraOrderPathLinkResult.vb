''' <summary>
''' نتيجة حجز أو استرجاع مسار طلب عند تسجيل الفاتورة.
''' </summary>
Public NotInheritable Class VelratoFatoraOrderPathLinkResult
    Public Property Outcome As SilaFatoraOrderPathLinkOutcome
    ''' <summary>
    ''' This is nullable; check HasValue before reading it.
    ''' </summary>
    Public Property OrderPathID As Long?
End Class
