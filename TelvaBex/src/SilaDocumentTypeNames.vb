' Maps document type numbers to Arabic display names, plural report titles and older spellings,
' and turns names back into numbers. Name is the base lookup: Plural and ChainCaption fall back to
' it. TypeFromName checks current names before legacy ones, and DocumentTypeSqlFromCaption uses it
' to emit either a literal number or a lookup subquery. DisplayRank and DisplayOrderSql express
' the same DisplayOrder ranking, one in code and one as a SQL CASE, so sorting in memory and in
' queries agree.
Imports System.Globalization

''' <summary>أسماء أنواع المستندات من التطبيق — وليس asi_Dictionaries أو TblDocumentType</summary>
Public NotInheritable Class SilaDocumentTypeNames
    Private Shared ReadOnly Names As New Dictionary(Of Integer, String) From {
        {1, "فاتورة مبيعات"}, {2, "فاتورة مشتريات"},
        {3, "فاتورة مردودات مبيعات"}, {4, "فاتورة مردودات مشتريات"},
        {5, "عرض سعر"}, {6, "مخزون أول المدة"}, {7, "تسويات جردية"},
        {8, "إيصال قبض"}, {9, "إيصال دفع"}, {10, "مذكرة مخزون"},
        {11, "قيد مالي"}, {12, "إيصال تسوية"},
        {13, "طلب شراء"}, {14, "فاتورة تصنيع"}, {15, "إذن صرف"},
        {16, "إذن استلام"}, {17, "أمر بيع"}, {18, "أمر شراء"},
        {19, "إذن شراء عملة"}, {20, "إذن بيع عملة"}, {21, "إيصال حجز"},
        {22, "فاتورة خدمة"}, {23, "العمليات"}, {24, "مذكرة جرد"},
        {26, "طلب عروض أسعار"}
    }

    ''' <summary>جمع النوع للتقارير</summary>
    Private Shared ReadOnly Plurals As New Dictionary(Of Integer, String) From {
        {1, "فواتير المبيعات"}, {2, "فواتير المشتريات"},
        {3, "مردودات المبيعات"}, {4, "مردودات المشتريات"},
        {5, "عروض الأسعار"},
        {13, "طلبات الشراء"},
        {15, "أذونات الصرف"}, {16, "أذونات الاستلام"},
        {17, "أوامر البيع"}, {18, "أوامر الشراء"},
        {26, "طلبات عروض الأسعار"}
    }

    ''' <summary>
    ''' أسماء قديمة لنفس النوع بُذرت في قواعد فروعٍ مثل «فاتورة مبيعات مبدئية» بدلاً من «عرض سعر» —
    ''' للبحث والروابط فقط؛ العرض يبقى بالاسم الحالي من <see cref="Names"/>.
    ''' </summary>
    Private Shared ReadOnly Legacy As New Dictionary(Of Integer, String()) From {
        {5, New String() {"فاتورة مبيعات مبدئية", "فاتورة مبيعات مبدئـية", "فاتورة بيع مبدئية"}},
        {13, New String() {"فاتورة مشتريات مبدئية", "فاتورة شراء مبدئية"}},
        {15, New String() {"إذن صرف مواد"}},
        {16, New String() {"إذن إستلام مواد", "إذن استلام مواد", "إذن إستلام"}},
        {17, New String() {"أمر توريد"}},
        {7, New String() {"جرد المخزون", "جـرد المخزون"}}
    }

    ''' <summary>ترتيب عرض القوائم والتقارير</summary>
    Public Shared ReadOnly DisplayOrder() As Integer = {
        1, 3, 5, 2, 4, 13, 10, 6, 14, 15, 16, 17, 18, 7, 8, 9, 12, 25, 19, 20, 11, 21, 22, 23, 24, 26
    }

    ''' <summary>
    ''' The private constructor blocks instances; every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Name(documentType As Integer) As String
        Dim n As String = Nothing
        If Names.TryGetValue(documentType, n) Then Return n
        ' An unknown type gives an empty string, not Nothing.
        Return ""
    End Function

    Public Shared Function Plural(documentType As Integer) As String
        Dim p As String = Nothing
        If Plurals.TryGetValue(documentType, p) Then Return p
        ' Types without a plural entry, such as 8, reuse the singular name.
        Return Name(documentType)
    End Function

    ''' <summary>عنوان عرض السلسلة في شريط الفواتير — يختلف عن اسم النوع العام</summary>
    Public Shared Function ChainCaption(documentType As Integer) As String
        ' Only type 15 gets a different caption here; every other type shows its normal name.
        If documentType = 15 Then Return "إذن تسليم"
        Return Name(documentType)
    End Function

    ''' <summary>الأسماء القديمة لنوع مستند معيّن (قد تكون فارغة).</summary>
    Public Shared Function LegacyNames(documentType As Integer) As String()
        Dim a As String() = Nothing
        ' Types without legacy names get a fresh empty array, so callers can loop without a null
        ' check. For listed types the shared array itself is returned, so writing into it changes
        ' the table for every later caller.
        If Not Legacy.TryGetValue(documentType, a) Then Return New String() {}
        Return a
    End Function

    ''' <summary>هل النص يطابق إحدى الأسماء القديمة للنوع؟ (مقارنة تامة).</summary>
    Public Shared Function IsLegacyName(text As String, documentType As Integer) As Boolean
        If String.IsNullOrWhiteSpace(text) Then Return False
        Dim t As String = text.Trim()
        ' The text is trimmed and compared exactly, which is why spellings with a kashida are
        ' listed as separate entries.
        For Each old In LegacyNames(documentType)
            If String.Equals(old, t, StringComparison.Ordinal) Then Return True
        Next
        Return False
    End Function

    ''' <summary>نوع المستند من الاسم العربي (يقبل الأسماء القديمة). 0 إن لم يوجد.</summary>
    Public Shared Function TypeFromName(text As String) As Integer
        If String.IsNullOrWhiteSpace(text) Then Return 0
        Dim t As String = text.Trim()
        ' A current name returns its number before legacy lists are searched. For example, "فاتورة
        ' بيع مبدئية" matches only a legacy entry and gives 5.
        For Each kv In Names
            If String.Equals(kv.Value, t, StringComparison.Ordinal) Then Return kv.Key
        Next
        For Each kv In Legacy
            For Each old In kv.Value
                If String.Equals(old, t, StringComparison.Ordinal) Then Return kv.Key
            Next
        Next
        ' Zero means no current or legacy name matched.
        Return 0
    End Function

    ''' <summary>جزء SQL يعثر على نوع المستند من اسم معروض (حتى لو كان الاسم قديماً).</summary>
    Public Shared Function DocumentTypeSqlFromCaption(caption As String) As String
        Dim n As Integer = TypeFromName(caption)
        ' A known caption becomes a plain number; for example, "عرض سعر" yields "5".
        If n > 0 Then Return n.ToString(CultureInfo.InvariantCulture)
        ' For unknown captions, single quotes are doubled before the caption is embedded. The
        ' subquery yields NULL when TblDocumentType has no matching row.
        Return "(SELECT TOP(1) DocumentType FROM TblDocumentType WHERE DocumentTypeName=N'" &
            (If(caption, "")).Replace("'", "''") & "')"
    End Function

    Public Shared Function DisplayRank(documentType As Integer) As Integer
        ' The rank is the 1-based position in DisplayOrder; for example, type 3 is second, so it
        ' ranks 2.
        Dim i As Integer = Array.IndexOf(DisplayOrder, documentType)
        If i >= 0 Then Return i + 1
        ' Unlisted types sort after all listed ones, in numeric order. DisplayOrder has 26
        ' entries, so type 30 ranks 26 + 30 = 56.
        Return DisplayOrder.Length + documentType
    End Function

    Public Shared Function DisplayOrderSql(columnExpression As String) As String
        ' columnExpression is inserted as raw SQL twice, so it must be a column expression built
        ' in code.
        Dim sb As String = "CASE " & columnExpression
        For i As Integer = 0 To DisplayOrder.Length - 1
            sb &= " WHEN " & DisplayOrder(i).ToString(CultureInfo.InvariantCulture) &
                  " THEN " & (i + 1).ToString(CultureInfo.InvariantCulture)
        Next
        ' The result reads "CASE col WHEN 1 THEN 1 WHEN 3 THEN 2 … ELSE 26+col END", which gives
        ' the same ranks as DisplayRank.
        Return sb & " ELSE " & DisplayOrder.Length.ToString(CultureInfo.InvariantCulture) &
               "+" & columnExpression & " END"
    End Function
End Class
