Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Concurrent
Imports System.Globalization
Imports ZaldaTor.Data

''' <summary>
''' طبقة صلاحيات سيلا الموحّدة — واجهة رفيعة فوق نظام الصلاحيات الحقيقي
''' (SilaPermissionEvaluator). قاعدة: لا يُسمح لسيلا إلا بما يسمح به للمستخدم
''' نفسه، ولا صلاحية لأي مستخدم إلا بقرار المدير. لا كود صلاحيات ثانٍ خارج النظام الحالي.
''' </summary>
Public NotInheritable Class SilaAiAccess

    Private Sub New()
    End Sub

    ''' <summary>خريطة الكاش — قيمة (توقيت الإدخال، مسموح؟) لكل ربط.</summary>
    Private Shared ReadOnly _listed As New ConcurrentDictionary(Of String, Tuple(Of Date, Boolean))(StringComparer.Ordinal)

    ''' <summary>كاش موضوع الصلاحيات لكل مستخدم — يُقرأ من القاعدة مرة كل 60 ث.</summary>
    Private Shared ReadOnly _subjects As New ConcurrentDictionary(Of String, Tuple(Of Date, SilaPermissionSubject))(StringComparer.Ordinal)

    ''' <summary>هل يملك هذا المستخدم (المحرّر) الصلاحية؟ قرار المدير هو اللي ينفذ.</summary>
    Friend Shared Function Can(session As SilaTelegramAuthSession, permissionKey As String) As Boolean
        If session Is Nothing OrElse session.UserNo <= 0 OrElse String.IsNullOrWhiteSpace(permissionKey) Then Return False
        Try
            Dim uid = session.UserNo
            Dim cs = SilaSqlExecutor.GetConnectionString()
            ' Unlike CanListed, this loads the subject fresh on every call, so CreateDenial
            ' reflects the current grants.
            Dim subject = SilaPermissionSubject.ForUser(uid, SilaPermissionDiagnostics.LoadLegacyRow(uid, cs), SilaPermissionEvaluator.LoadSnapshot(uid))
            Return SilaPermissionEvaluator.EvaluateFor(subject, permissionKey, False).ExecuteAllowed
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' نموذج «القائمة»: يُبنى من الفحص الحقيقي نفسه (SilaPermissionEvaluator)
    ''' بلا منطق صلاحيات جديد — فقط كاش 60 ث لتفادي الضغط على القاعدة.
    ''' </summary>
    Friend Shared Function CanListed(session As SilaTelegramAuthSession, permissionKey As String) As Boolean
        ' Only a null session bypasses the cache.
        If session Is Nothing Then Return False
        ' The key joins the connection string's hash, the user number and the permission key,
        ' so a different database or user never reuses another's answer. For example, hash
        ' 12345, user 7 and key "k" give "12345|7|k".
        Dim cacheKey = SilaSqlExecutor.GetConnectionString().GetHashCode().ToString(CultureInfo.InvariantCulture) & "|" &
                       session.UserNo.ToString(CultureInfo.InvariantCulture) & "|" & permissionKey
        Dim hit As Tuple(Of Date, Boolean) = Nothing
        If _listed.TryGetValue(cacheKey, hit) Then
            ' An answer stays in use for up to 60 seconds, so a change the administrator makes
            ' can take up to a minute to show here.
            If (Date.UtcNow - hit.Item1).TotalSeconds < 60 Then Return hit.Item2
        End If
        Dim answer = False
        If session.UserNo > 0 AndAlso Not String.IsNullOrWhiteSpace(permissionKey) Then
            Try
                ' Cutting at the last "|" drops the permission part and leaves "hash|user".
                ' One loaded subject then serves every permission key for that user.
                Dim subjectKey = cacheKey.Substring(0, cacheKey.LastIndexOf("|"c))
                Dim sHit As Tuple(Of Date, SilaPermissionSubject) = Nothing
                If Not _subjects.TryGetValue(subjectKey, sHit) OrElse
                   (Date.UtcNow - sHit.Item1).TotalSeconds >= 60 Then
                    Dim uid = session.UserNo
                    sHit = Tuple.Create(Date.UtcNow, SilaPermissionSubject.ForUser(uid,
                        SilaPermissionDiagnostics.LoadLegacyRow(uid, SilaSqlExecutor.GetConnectionString()),
                        SilaPermissionEvaluator.LoadSnapshot(uid)))
                    _subjects(subjectKey) = sHit
                End If
                answer = SilaPermissionEvaluator.EvaluateFor(sHit.Item2, permissionKey, False).ExecuteAllowed
            Catch
                answer = False
            End Try
        End If
        ' Refusals and failures are cached too, including a non-positive user or a blank key.
        ' A failing database is therefore not queried again for 60 seconds.
        _listed(cacheKey) = Tuple.Create(Date.UtcNow, answer)
        Return answer
    End Function

    ''' <summary>
    ''' مفتاح الصلاحية لإنشاء مستند من نوعه. receipt/payment يأخذان مفتاحهما من
    ''' ReceiptPermissionKey؛ ويكون فارغاً لنوع غير معروف.
    ''' </summary>
    Friend Shared Function CreateKey(kind As String) As String
        Select Case If(kind, "").ToLowerInvariant
            Case "receipt" : Return SilaPermissionCatalog.ReceiptPermissionKey(8, "Create")
            Case "payment" : Return SilaPermissionCatalog.ReceiptPermissionKey(9, "Create")
            ' The key is returned only if the catalog defines it. Otherwise the empty result
            ' makes CreateDenial report an unknown type.
            Case "journal" : Return If(SilaPermissionCatalog.Find("accounting.journal.create") Is Nothing, "", "accounting.journal.create")
            Case "sales_invoice" : Return SilaPermissionCatalog.DocumentPermissionKey(1, "Create")
            Case "purchase_invoice" : Return SilaPermissionCatalog.DocumentPermissionKey(2, "Create")
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>اسم المستند المعروض في الرسائل ورفض صلاحية الإنشاء.</summary>
    Friend Shared Function DocumentName(kind As String) As String
        Select Case If(kind, "").ToLowerInvariant
            Case "receipt" : Return "إيصال قبض"
            Case "payment" : Return "إيصال دفع"
            Case "journal" : Return "القيد المالي"
            Case "sales_invoice" : Return "فاتورة مبيعات"
            Case "purchase_invoice" : Return "فاتورة مشتريات"
            Case Else : Return "المستند"
        End Select
    End Function

    ''' <summary>
    ''' رسالة رفض موحّدة لصلاحية الإنشاء غير الممنوحة؛ فارغة إذا كانت الصلاحية ممنوحة.
    ''' </summary>
    Friend Shared Function CreateDenial(session As SilaTelegramAuthSession, kind As String) As String
        Dim key = CreateKey(kind)
        ' This runs before Can, so an unknown kind gets its own message instead of a
        ' permission refusal.
        If key = "" Then Return "نوع المستند غير معروف لصلاحيات سيلا."
        ' An empty return means allowed.
        If Can(session, key) Then Return ""
        Return "لا تملك صلاحية «إنشاء» في «" & DocumentName(kind) & "». " &
               "اطلبها من مدير النظام في «صلاحيات المستخدمين». لا تحاول بطريق آخر."
    End Function
End Class
