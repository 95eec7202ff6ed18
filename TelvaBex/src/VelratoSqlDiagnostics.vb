Imports System.Data.SqlClient

''' <summary>
''' ترجمة أخطاء SQL Server الشائعة إلى سبب قابل للفهم يبيّن حالة
''' القفل (كلمة المرور، الشبكة، الصلاحيات، سياسة الكلمات).
''' </summary>
Public NotInheritable Class VelratoSqlDiagnostics

    Private Sub New()
    End Sub

    ''' <summary>
    ''' يبحث عن خطأ SqlException داخل سلسلة الاستثناءات (أحيانًا
    ''' يُلفّ داخل ADO.NET/EF) ويعيده، أو Nothing عند عدم وجوده.
    ''' </summary>
    Public Shared Function FindSqlException(ByVal ex As Exception) As SqlException
        Dim current As Exception = ex
        ' The guard stops the walk after eight exceptions, so a very deep or looping
        ' InnerException chain returns Nothing instead of running on.
        Dim guard As Integer = 0
        While current IsNot Nothing AndAlso guard < 8
            Dim sqlEx = TryCast(current, SqlException)
            If sqlEx IsNot Nothing Then
                Return sqlEx
            End If
            current = current.InnerException
            guard += 1
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' يترجم رقم خطأ SQL إلى سبب عربي قصير. يعيد سلسلة فارغة عند عدم
    ''' معرفة الرقم.
    ''' </summary>
    Public Shared Function DescribeNumber(ByVal number As Integer) As String
        Select Case number
            Case 18456, 4060
                ' رفض الدخول: كلمة المرور خاطئة، أو الحساب بلا صلاحية،
                ' أو قاعدة البيانات المطلوبة غير متاحة.
                Return "رفض دخول قاعدة البيانات: كلمة المرور أو الصلاحية أو القاعدة نفسها غير متاحة"
            Case 18452
                Return "خادم قاعدة البيانات يقبل دخول ويندوز فقط (لا يقبل حسابًا بكلمة مرور)"
            Case 18470
                Return "حساب قاعدة البيانات معطّل"
            Case 18486
                Return "حساب قاعدة البيانات مقفول بعد محاولات دخول فاشلة"
            Case -1, 2, 53, 10060, 10061, 11001, 11004, 1231
                Return "تعذر الوصول إلى خادم قاعدة البيانات (الاسم أو الشبكة)"
            ' The range is inclusive and covers every number from 15100 to 15138.
            Case 15100 To 15138
                Return "سياسة كلمات المرور رفضت كلمة مرور الحساب"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' يصف استثناءً واحدًا: يبحث داخل سلسلة الاستثناءات عن خطأ SQL،
    ''' فإذا وُجد يعيد نص الاستثناء (محدودًا طولًا لتناسب واجهة المستخدم)
    ''' مع رقم الخطأ وسببه؛ وإلا يعيد نص الاستثناء الأصلي.
    ''' </summary>
    Public Shared Function Describe(ByVal ex As Exception) As String
        Dim sqlEx As SqlException = FindSqlException(ex)
        If sqlEx Is Nothing Then
            ' A Nothing argument is replaced by a new InvalidOperationException, so the caller
            ' still gets a message instead of an exception.
            Return (If(ex, New InvalidOperationException())).GetBaseException().Message
        End If

        Dim reason As String = DescribeNumber(sqlEx.Number)
        ' The text comes from the innermost exception of the whole chain, which need not be the
        ' SqlException itself.
        Dim baseMessage As String = ex.GetBaseException().Message
        ' A long message is cut to 220 characters plus an ellipsis, so the returned text stays
        ' short enough for the user interface.
        If baseMessage.Length > 220 Then
            baseMessage = baseMessage.Substring(0, 220) & "…"
        End If

        ' For example, error 18456 yields "… (خطأ SQL 18456 — reason)"; an unknown number drops
        ' the dash and the reason. The invariant culture prints the number without group
        ' separators.
        Return baseMessage _
            & " (خطأ SQL " & sqlEx.Number.ToString(System.Globalization.CultureInfo.InvariantCulture) _
            & If(reason = "", "", " — " & reason) & ")"
    End Function

End Class
