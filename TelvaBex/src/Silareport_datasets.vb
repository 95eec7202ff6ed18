Imports System.Globalization

''' <summary>نتيجة تنفيذ التقرير: جدول ناتج لمعاينته، أو خطأ موحد.</summary>
Public NotInheritable Class VelratoReportRunResult
    Public Property Ok As Boolean
    Public Property ErrorCode As String
    Public Property Message As String
    ''' <summary>JSON صور البيانات الذي استهلكه المحرك (للمعاينة/التشخيص).</summary>
    Public Property PreviewJson As Newtonsoft.Json.Linq.JObject
    Public Property OutputTable As DataTable
    ' ====== لوحة التحكم والطباعة: البيانات الخام القابلة لإعادة التجميع بالمحاور التفاعلية ======
    ''' <summary>صور البيانات قبل إسقاط الأعمدة غير المشتقة — قاعدة صحيحة لمحور تفاعلي داخلي.</summary>
    Public Property RawTable As DataTable
End Class

''' <summary>مقارن قيم خلايا مطبق على المجموعات المصنفة — الأرقام والتواريخ بقيمها، والباقي نصاً بمقارنة ترتيبية غير حساسة لحالة الأحرف.</summary>
Friend NotInheritable Class VelratoReportValueComparer
    Implements IComparer(Of Object)

    Public Shared ReadOnly Instance As VelratoReportValueComparer = New VelratoReportValueComparer()

    ''' <summary>
    ''' Null and DBNull sort after every value. Two nulls compare equal.
    ''' </summary>
    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer(Of Object).Compare
        Dim av As Boolean = a Is Nothing OrElse IsDBNull(a)
        Dim bv As Boolean = b Is Nothing OrElse IsDBNull(b)
        If av AndAlso bv Then Return 0
        If av Then Return 1
        If bv Then Return -1
        Try
            If TypeOf a Is Decimal AndAlso TypeOf b Is Decimal Then Return Decimal.Compare(CDec(a), CDec(b))
            ' Whole numbers and Decimal are widened to Decimal, so Integer 3 and Long 3 compare equal;
            ' a pair with a Double or Single is compared as Double.
            If IsNumberValue(a) AndAlso IsNumberValue(b) Then
                If TypeOf a Is Double OrElse TypeOf a Is Single OrElse TypeOf b Is Double OrElse TypeOf b Is Single Then Return CDbl(a).CompareTo(CDbl(b))
                Return CDec(a).CompareTo(CDec(b))
            End If
            If TypeOf a Is Date AndAlso TypeOf b Is Date Then Return Date.Compare(CDate(a), CDate(b))
            If TypeOf a Is Boolean AndAlso TypeOf b Is Boolean Then Return CBool(a).CompareTo(CBool(b))
        Catch
        End Try
        ' Any pair not handled above, including a failed typed comparison, is compared as
        ' invariant-culture text ignoring case.
        Return String.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsNumberValue(v As Object) As Boolean
        Return TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single OrElse TypeOf v Is Double
    End Function
End Class

''' <summary>مفتاح مجموعة مركب متميز وآمن الأنواع — يمنع كاملاً تقاطع النص لقيم مختلفة مثل "3|4" و "3","4".</summary>
Friend NotInheritable Class VelratoReportTypedKey
    Private ReadOnly parts As String()

    ''' <summary>
    ''' A key column missing from the row encodes like a null value.
    ''' </summary>
    Public Sub New(row As DataRow, keys As List(Of String))
        ReDim parts(keys.Count - 1)
        For i As Integer = 0 To keys.Count - 1
            Dim v As Object = If(row.Table.Columns.Contains(keys(i)), row(keys(i)), DBNull.Value)
            parts(i) = Encode(v)
        Next
    End Sub

    Private Shared Function Encode(value As Object) As String
        ' "n" is never a type tag, so null never equals any real value.
        If value Is Nothing OrElse IsDBNull(value) Then Return "n|" & ChrW(31)
        ' The type tag keeps equal-looking values of different types apart: Integer 3 encodes as
        ' "i0000013" and Long 3 as "l0000013".
        Dim tag As String = If(TypeOf value Is Decimal, "d", If(TypeOf value Is Long, "l", If(TypeOf value Is Integer, "i", If(TypeOf value Is Date, "t", If(TypeOf value Is Boolean, "b", "s")))))
        Dim payload As String = If(tag = "t", CDate(value).ToString("yyyy-MM-ddTHH:mm:ss.fffffff", CultureInfo.InvariantCulture), Convert.ToString(value, CultureInfo.InvariantCulture))
        ' The six-digit length prefix bounds each payload. For example, the string "3|4" encodes
        ' as "s0000033|4", one part distinct from the two parts "3" and "4".
        Return tag & payload.Length.ToString("000000", CultureInfo.InvariantCulture) & payload
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As VelratoReportTypedKey = TryCast(obj, VelratoReportTypedKey)
        If other Is Nothing OrElse other.parts.Length <> parts.Length Then Return False
        For i As Integer = 0 To parts.Length - 1
            If Not String.Equals(parts(i), other.parts(i), StringComparison.Ordinal) Then Return False
        Next
        Return True
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim h As Integer = 17
        For Each part As String In parts
            h = h Xor StringComparer.Ordinal.GetHashCode(If(part, ""))
        Next
        Return h
    End Function
End Class
