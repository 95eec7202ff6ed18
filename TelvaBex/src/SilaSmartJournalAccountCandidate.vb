''' <summary>
''' One chart-of-accounts candidate for the user's text. String fields start empty rather than
''' Nothing, and Balance and Score default to zero until set.
''' </summary>
Friend Class SilaSmartJournalAccountCandidate

    ''' <summary>
    ''' معرف سطر شجرة الحسابات.
    ''' </summary>
    Public Property TreeId As Integer

    ''' <summary>
    ''' رقم الحساب.
    ''' </summary>
    Public Property TreeNum As String = ""

    ''' <summary>
    ''' اسم الحساب.
    ''' </summary>
    Public Property TreeName As String = ""

    ''' <summary>
    ''' اسم الحساب الأب المباشر.
    ''' </summary>
    Public Property ParentName As String = ""

    ''' <summary>
    ''' المسار الهرمي داخل الشجرة.
    ''' </summary>
    Public Property HierarchyPath As String = ""

    ''' <summary>
    ''' رصيد الحساب.
    ''' </summary>
    Public Property Balance As Decimal

    ''' <summary>
    ''' درجة المطابقة.
    ''' </summary>
    Public Property Score As Decimal

End Class
