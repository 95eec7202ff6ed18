Imports System.Data.SqlClient

''' <summary>
''' نتيجة فحص صحة خادم سيلا ويب المحلي واتصاله بقاعدة البيانات.
''' </summary>
Friend NotInheritable Class SilaWebServerHealth

    ''' <summary>هل أجاب الخادم على نقطة الفحص؟</summary>
    Public Property ApiRunning As Boolean

    ''' <summary>هل اجتاز الخادم فحص قاعدة البيانات؟</summary>
    Public Property Ok As Boolean

    ''' <summary>رمز سبب إخفاق الاتصال بقاعدة البيانات.</summary>
    Public Property DbCode As String = ""

    ''' <summary>حالة SQL (sqlstate) المرتبطة بالخطأ.</summary>
    Public Property DbSqlstate As String = ""

    ''' <summary>الرقم الداخلي لخطأ SQL Server (إن وُجد).</summary>
    Public Property DbNative As Integer?

    ''' <summary>
    ''' هل سبب الإخفاق هو رفض تسجيل الدخول إلى قاعدة البيانات؟ الخادم قد
    ''' يكون شغّالاً لكن حساب الربط لا يستطيع الدخول إلى قاعدة البيانات.
    ''' </summary>
    Public ReadOnly Property DbLoginFailed As Boolean
        Get
            ' These four codes mean the server is running but the link account cannot sign in. A
            ' new login-related code must be added both here and in ReasonText.
            Select Case DbCode
                Case "SQL_LOGIN_FAILED", "SQL_WINDOWS_ONLY_MODE",
                     "SQL_LOGIN_DISABLED", "SQL_LOGIN_LOCKED"
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>وصف عربي للسبب، بدون ادّعاءات تخمينية.</summary>
    Public Function ReasonText() As String
        ' An unknown or empty code gets the generic text. The native number is appended only when
        ' a sqlstate is also present.
        Select Case DbCode
            Case "SQL_LOGIN_FAILED"
                Return "الخادم يرفض دخول حساب الربط إلى قاعدة البيانات (خطأ SQL " & NativeText() & ")"
            Case "SQL_WINDOWS_ONLY_MODE"
                Return "خادم قاعدة البيانات يقبل دخول ويندوز فقط"
            Case "SQL_LOGIN_DISABLED"
                Return "حساب ربط سيلا ويب معطّل في قاعدة البيانات"
            Case "SQL_LOGIN_LOCKED"
                Return "حساب ربط سيلا ويب مقفول بعد محاولات دخول فاشلة"
            Case "SERVER_UNREACHABLE"
                Return "الخادم لا يستطيع الوصول إلى خادم قاعدة البيانات"
            Case "TLS_CERTIFICATE_FAILED"
                Return "فشل الاتصال المشفر مع قاعدة البيانات (شهادة)"
            Case "ODBC_DRIVER_MISSING"
                Return "محرك ODBC ناقص على الخادم"
            Case Else
                Return "خطأ اتصال الخادم بقاعدة البيانات" &
                       If(DbSqlstate.Length > 0,
                          " (sqlstate " & DbSqlstate & If(DbNative.HasValue, " / " & NativeText(), "") & ")", "")
        End Select
    End Function

    ''' <summary>
    ''' Invariant culture keeps the error number free of locale digits and separators. Returns empty
    ''' when no native number was reported.
    ''' </summary>
    Private Function NativeText() As String
        Return If(DbNative.HasValue, DbNative.Value.ToString(Globalization.CultureInfo.InvariantCulture), "")
    End Function

End Class
