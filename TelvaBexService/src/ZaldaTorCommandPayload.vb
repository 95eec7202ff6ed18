' Wraps a JSON command payload as a string-keyed dictionary and offers typed getters that return a
' fallback instead of throwing. Parse never fails: blank text, malformed JSON or a top-level value
' that is not an object all give an empty payload that callers can still query. StringValue is the
' base that IntValue builds on. StringList and HotfixFiles accept a value only when it is an
' ArrayList, and HotfixFiles turns each object in the files list into a ZaldaTorHotfixFile.
Imports System.Globalization
Imports System.Web.Script.Serialization

''' <summary>
''' حاوية قراءة الـ payload القادم من Worker مع أنواع آمنة.
''' نستخدمها بدل JavaScriptSerializer مباشرة كي يكون الباك-إند
''' محصَّناً ضد تغيّر شكل الـ JSON مستقبلاً.
''' </summary>
Public NotInheritable Class ZaldaTorCommandPayload

    ''' <summary>
    ''' This is never Nothing, because the constructor puts an empty dictionary in its place, so the
    ''' getters need no null check.
    ''' </summary>
    Private ReadOnly _values As Dictionary(Of String, Object)

    Private Sub New(values As Dictionary(Of String, Object))
        _values = If(values, New Dictionary(Of String, Object)())
    End Sub

    Public Shared Function Parse(text As String) As ZaldaTorCommandPayload
        Try
            If String.IsNullOrWhiteSpace(text) Then Return New ZaldaTorCommandPayload(Nothing)
            Dim ser As New JavaScriptSerializer()
            Dim obj As Object = ser.DeserializeObject(If(text, "{}"))
            ' A top-level JSON array or scalar fails this cast, which gives Nothing and so an
            ' empty payload.
            Dim dict As Dictionary(Of String, Object) = TryCast(obj, Dictionary(Of String, Object))
            Return New ZaldaTorCommandPayload(dict)
        Catch
            Return New ZaldaTorCommandPayload(Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Returns the same dictionary instance the getters read, so any change the caller makes is
    ''' seen by later calls.
    ''' </summary>
    Public Function RawDictionary() As Dictionary(Of String, Object)
        Return _values
    End Function

    Public Function StringValue(name As String) As String
        Dim v As Object = Nothing
        ' A missing key and an explicit JSON null both give Nothing.
        If Not _values.TryGetValue(name, v) OrElse v Is Nothing Then Return Nothing
        Dim s As String = TryCast(v, String)
        If s IsNot Nothing Then Return s
        Try
            ' Values that are not strings are formatted with the invariant culture, so 42 becomes
            ' "42" and true becomes "True".
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        Catch
            Return Nothing
        End Try
    End Function

    Public Function IntValue(name As String, fallback As Integer) As Integer
        Dim s As String = StringValue(name)
        If String.IsNullOrEmpty(s) Then Return fallback
        Dim parsed As Integer
        If Integer.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, parsed) Then Return parsed
        Try
            ' This is reached when the text does not parse as an integer, as with 3.0. The raw
            ' value is then converted directly, which rounds a number (3.0 gives 3), while text
            ' such as "abc" throws and falls back.
            Return Convert.ToInt32(_values(name), CultureInfo.InvariantCulture)
        Catch
            Return fallback
        End Try
    End Function

    Public Function StringList(name As String) As List(Of String)
        Dim result As New List(Of String)()
        Dim v As Object = Nothing
        If Not _values.TryGetValue(name, v) OrElse v Is Nothing Then Return result
        Dim arr As ArrayList = TryCast(v, ArrayList)
        ' Any value that is not an ArrayList yields an empty list. Non-string elements are
        ' skipped, so ["a", 1, "b"] gives a and b.
        If arr Is Nothing Then Return result
        For Each item As Object In arr
            Dim s As String = TryCast(item, String)
            If s IsNot Nothing Then result.Add(s)
        Next
        Return result
    End Function

    ''' <summary>
    ''' قائمة الملفات المُلتقطة لأمر hotfix_apply — نحوّل كل عنصر إلى
    ''' ZaldaTorHotfixFile كي يبقى القارئ بعيداً عن شكل الـ ArrayList.
    ''' </summary>
    Public Function HotfixFiles() As List(Of ZaldaTorHotfixFile)
        Dim result As New List(Of ZaldaTorHotfixFile)()
        Dim v As Object = Nothing
        If Not _values.TryGetValue("files", v) OrElse v Is Nothing Then Return result
        Dim arr As ArrayList = TryCast(v, ArrayList)
        If arr Is Nothing Then Return result
        For Each item As Object In arr
            Dim d As Dictionary(Of String, Object) = TryCast(item, Dictionary(Of String, Object))
            If d Is Nothing Then Continue For
            Dim f As New ZaldaTorHotfixFile()
            If d.ContainsKey("path") AndAlso d("path") IsNot Nothing Then f.RelativePath = Convert.ToString(d("path"), CultureInfo.InvariantCulture)
            If d.ContainsKey("sha256") AndAlso d("sha256") IsNot Nothing Then f.Sha256 = Convert.ToString(d("sha256"), CultureInfo.InvariantCulture)
            If d.ContainsKey("url") AndAlso d("url") IsNot Nothing Then f.Url = Convert.ToString(d("url"), CultureInfo.InvariantCulture)
            ' An entry is dropped when its path or url is blank, but a missing sha256 only leaves
            ' the empty default and does not reject the entry.
            If Not String.IsNullOrWhiteSpace(f.RelativePath) AndAlso Not String.IsNullOrWhiteSpace(f.Url) Then result.Add(f)
        Next
        Return result
    End Function
End Class

''' <summary>
''' ملف واحد داخل أمر hotfix_apply.
''' </summary>
Public NotInheritable Class ZaldaTorHotfixFile
    ''' <summary>
    ''' The defaults are empty strings, so fields the payload did not supply read as empty text.
    ''' </summary>
    Public Property RelativePath As String = ""
    Public Property Sha256 As String = ""
    Public Property Url As String = ""
End Class
