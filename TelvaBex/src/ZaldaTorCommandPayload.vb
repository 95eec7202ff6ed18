Imports System.Globalization
Imports System.Web.Script.Serialization

''' <summary>
''' يفكك حمولة الأمر (JSON) إلى معاملات بسيطة.
'''
''' عمدًا يعيد القيم عبر StringValue / IntValue بدلًا من Dictionary مكتوبة:
''' - إصدارات أقدم من العميل قد تُرسل حقولًا إضافية — نتجاهلها بصمت.
''' - إصدارات أحدث قد تستخدم قيم string | int متعددة الأشكال.
''' - قيمة رقمية قد تأتي كـ int أو long حسب JavaScriptSerializer؛ الـ IntValue تحاول تحويلها.
''' </summary>
Public NotInheritable Class ZaldaTorCommandPayload

    Private ReadOnly _values As Dictionary(Of String, Object)

    Private Sub New(values As Dictionary(Of String, Object))
        ' A null dictionary becomes an empty one, so every reader below can call TryGetValue
        ' without a null check.
        _values = If(values, New Dictionary(Of String, Object)())
    End Sub

    ''' <summary>يفكك نص JSON المُسلَّم من السيرفر إلى حمولة للقراءة.</summary>
    Public Shared Function Parse(text As String) As ZaldaTorCommandPayload
        Try
            If String.IsNullOrWhiteSpace(text) Then Return New ZaldaTorCommandPayload(Nothing)
            Dim ser As New JavaScriptSerializer()
            ' JSON that parses to something other than an object, such as an array or a number,
            ' fails the TryCast and yields an empty payload. Malformed text is caught below and
            ' gives the same result.
            Dim obj = TryCast(ser.DeserializeObject(If(text, "{}")), Dictionary(Of String, Object))
            Return New ZaldaTorCommandPayload(obj)
        Catch
            Return New ZaldaTorCommandPayload(Nothing)
        End Try
    End Function

    ''' <summary>القاموس الخام للقيم.</summary>
    Public Function RawDictionary() As Dictionary(Of String, Object)
        ' This returns the live dictionary rather than a copy, so a caller's changes show up in
        ' later reads.
        Return _values
    End Function

    ''' <summary>يقرأ قيمة نصية أو null عند عدم وجودها.</summary>
    Public Function StringValue(name As String) As String
        Dim obj As Object = Nothing
        If Not _values.TryGetValue(name, obj) OrElse obj Is Nothing Then Return Nothing
        Dim s = TryCast(obj, String)
        If s IsNot Nothing Then Return s
        Try
            Return Convert.ToString(obj, CultureInfo.InvariantCulture)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>يقرأ قيمة عدد صحيح وإلا <paramref name="fallback"/>.</summary>
    Public Function IntValue(name As String, fallback As Integer) As Integer
        Dim s = StringValue(name)
        If String.IsNullOrEmpty(s) Then Return fallback
        Dim n As Integer
        ' For example, "42" parses directly. A value such as "4.5" fails TryParse, and
        ' Convert.ToInt32 then rounds the raw number. Text that is not a number, or a number
        ' outside Int32 range, falls back.
        If Integer.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then Return n
        Try
            Return Convert.ToInt32(_values(name), CultureInfo.InvariantCulture)
        Catch
            Return fallback
        End Try
    End Function

    ''' <summary>يقرأ مصفوفة نصية أو قائمة فارغة.</summary>
    Public Function StringList(name As String) As List(Of String)
        Dim out As New List(Of String)()
        Dim obj As Object = Nothing
        If Not _values.TryGetValue(name, obj) OrElse obj Is Nothing Then Return out
        Dim arr = TryCast(obj, System.Collections.ArrayList)
        If arr Is Nothing Then Return out
        For Each it In arr
            Dim s = TryCast(it, String)
            ' Non-string elements such as numbers or nulls are dropped, not converted.
            If s IsNot Nothing Then out.Add(s)
        Next
        Return out
    End Function

    ''' <summary>
    ''' يقرأ قائمة ملفات التحديث المُرفقة بأمر تحديث التطبيق.
    ''' لكل ملف: مسار نسبي داخل مجلد الإصدار + sha256 + رابط تنزيل.
    ''' يتجاهل بصمت العناصر الناقصة (التي لا تحوي path أو url) دون استثناء.
    ''' </summary>
    Public Function HotfixFiles() As List(Of ZaldaTorHotfixFile)
        Dim out As New List(Of ZaldaTorHotfixFile)()
        Dim obj As Object = Nothing
        If Not _values.TryGetValue("files", obj) OrElse obj Is Nothing Then Return out
        Dim arr = TryCast(obj, System.Collections.ArrayList)
        If arr Is Nothing Then Return out
        For Each it In arr
            Dim item = TryCast(it, Dictionary(Of String, Object))
            If item Is Nothing Then Continue For
            Dim f As New ZaldaTorHotfixFile()
            ' A missing sha256 keeps its empty default, and the entry is still returned.
            If item.ContainsKey("path") AndAlso item("path") IsNot Nothing Then
                f.RelativePath = Convert.ToString(item("path"), CultureInfo.InvariantCulture)
            End If
            If item.ContainsKey("sha256") AndAlso item("sha256") IsNot Nothing Then
                f.Sha256 = Convert.ToString(item("sha256"), CultureInfo.InvariantCulture)
            End If
            If item.ContainsKey("url") AndAlso item("url") IsNot Nothing Then
                f.Url = Convert.ToString(item("url"), CultureInfo.InvariantCulture)
            End If
            ' An entry is kept only if it has both a path and a url. Values that are only
            ' whitespace count as missing.
            If Not String.IsNullOrWhiteSpace(f.RelativePath) AndAlso Not String.IsNullOrWhiteSpace(f.Url) Then
                out.Add(f)
            End If
        Next
        Return out
    End Function

End Class

''' <summary>
''' ملف تحديث مفرد: المسار النسبي (داخل مجلد الإصدار على الجهاز)، الـ sha-256 المتوقع،
''' ورابط التنزيل اللازم لتحميل الملف.
''' </summary>
Public NotInheritable Class ZaldaTorHotfixFile

    Public Property RelativePath As String = ""
    Public Property Sha256 As String = ""
    Public Property Url As String = ""

End Class
