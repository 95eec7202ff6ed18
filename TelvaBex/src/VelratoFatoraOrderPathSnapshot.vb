''' <summary>
''' نتيجة قراءة مسار الطلب والتاريخ المرتبط به.
''' </summary>
Public NotInheritable Class VelratoFatoraOrderPathSnapshot
    ''' <summary>
    ''' يُشير إلى أن للفاتورة مسار طلب فعلي مرتبط.
    ''' </summary>
    Public Property Exists As Boolean

    ''' <summary>
    ''' نوع مستند الفاتورة.
    ''' </summary>
    Public Property DocumentType As Long

    ''' <summary>
    ''' رقم الفاتورة.
    ''' </summary>
    Public Property FatoraID As Long

    ''' <summary>
    ''' رقم المسار المرتبط بالفاتورة.
    ''' </summary>
    Public Property OrderPathID As Long?

    ''' <summary>
    ''' الحالة التشغيلية الحالية لمسار الطلب.
    ''' </summary>
    Public Property CurrentStatus As SilaFatoraOrderPathStatus?

    ''' <summary>
    ''' آخر وقت تغيير مسجل للمسار.
    ''' </summary>
    Public Property LastChangedAt As DateTime?

    ''' <summary>
    ''' المستخدم الأخير الذي عدّل المسار.
    ''' </summary>
    Public Property LastChangedByUserNo As Long?

    ''' <summary>
    ''' This can be Nothing; the matching column is nullable.
    ''' </summary>
    Public Property LastChangedByUserName As String

    ''' <summary>
    ''' سجل تدقيق حالات المسار مرتبًا زمنيًا.
    ''' </summary>
    Public ReadOnly Property History As List(Of VelratoFatoraOrderPathHistoryEntry)

    Public Sub New()
        ' History is created here so it is never Nothing. It starts empty, and because it is
        ' ReadOnly only its contents can change.
        Me.History = New List(Of VelratoFatoraOrderPathHistoryEntry)()
    End Sub
End Class
