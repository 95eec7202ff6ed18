''' <summary>
''' Runs one company-registry read. Transient failures get exactly one delayed
''' retry; every outcome is explicit and carries an Arabic message plus the
''' original exception for the technical diagnostic text.
''' </summary>
Public NotInheritable Class SilaCompanyRegistryLoadCoordinator

    ''' <summary>
    ''' Delay in milliseconds before the single retry, passed to waitAction rather than slept on
    ''' directly.
    ''' </summary>
    Private Const RetryDelayMilliseconds As Integer = 300

    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs operation up to twice and uses classify to decide what happens after a throw. Only a
    ''' TransientConnection kind on the first attempt causes a wait and a second try; any other
    ''' kind, or a transient kind on the second attempt, returns Failed with that kind and
    ''' exception. A test can pass a no-op waitAction to skip the delay.
    ''' </summary>
    Public Shared Function Load(operation As Func(Of DataTable),
                                classify As Func(Of Exception, SilaCompanyRegistryLoadFailureKind),
                                Optional waitAction As Action(Of Integer) = Nothing) As SilaCompanyRegistryLoadResult
        If operation Is Nothing Then Throw New ArgumentNullException(NameOf(operation))
        If classify Is Nothing Then Throw New ArgumentNullException(NameOf(classify))
        ' The default blocks the calling thread for the delay.
        If waitAction Is Nothing Then
            waitAction = Sub(milliseconds) System.Threading.Thread.Sleep(milliseconds)
        End If

        ' Example: attempt 1 throws and is classified TransientConnection, so it waits 300 ms and
        ' runs attempt 2. If attempt 2 throws a transient failure again, attempt is 2, so it
        ' returns Failed(TransientConnection, thatException).
        For attempt = 1 To 2
            Try
                Dim table = operation()
                ' A Nothing table from operation becomes an empty DataTable, so a success result
                ' never has Companies as Nothing.
                Return New SilaCompanyRegistryLoadResult() With {
                    .IsSuccess = True,
                    .Companies = If(table, New DataTable()),
                    .FailureKind = SilaCompanyRegistryLoadFailureKind.None,
                    .ArabicMessage = String.Empty,
                    .TechnicalDiagnostic = String.Empty
                }
            Catch failure As Exception
                ' Exceptions thrown by classify itself are not caught and leave Load.
                Dim kind = classify(failure)
                If kind = SilaCompanyRegistryLoadFailureKind.TransientConnection AndAlso attempt = 1 Then
                    waitAction(RetryDelayMilliseconds)
                    Continue For
                End If
                Return Failed(kind, failure)
            End Try
        Next

        Return Failed(SilaCompanyRegistryLoadFailureKind.TransientConnection, Nothing)
    End Function

    ''' <summary>
    ''' Storage checks run before the transient list, so a number or message match here wins. For
    ''' example, number 4060 with a message containing "device is not ready" gives
    ''' StorageUnavailable, not TransientConnection. A Nothing message is treated as empty, and
    ''' matching ignores case.
    ''' </summary>
    Public Shared Function ClassifySqlFailure(number As Integer, message As String) As SilaCompanyRegistryLoadFailureKind
        Dim text = If(message, String.Empty)
        If number = 21 OrElse number = 823 OrElse number = 824 OrElse number = 825 OrElse
            text.IndexOf("error 21", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
            text.IndexOf("device is not ready", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
            text.IndexOf("operating system returned error 21", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return SilaCompanyRegistryLoadFailureKind.StorageUnavailable
        End If

        ' Only these numbers lead Load to retry when this function is used as its classify
        ' delegate; every other number is General.
        Select Case number
            Case -2, 53, 64, 233, 258, 4060, 10053, 10054, 10060, 11001
                Return SilaCompanyRegistryLoadFailureKind.TransientConnection
            Case Else
                Return SilaCompanyRegistryLoadFailureKind.General
        End Select
    End Function

    ''' <summary>
    ''' Companies is Nothing on failure. TechnicalDiagnostic is the exception type name, a colon and
    ''' the message, or fixed English text when there is no exception.
    ''' </summary>
    Private Shared Function Failed(kind As SilaCompanyRegistryLoadFailureKind,
                                   failure As Exception) As SilaCompanyRegistryLoadResult
        Return New SilaCompanyRegistryLoadResult() With {
            .IsSuccess = False,
            .Companies = Nothing,
            .FailureKind = kind,
            .ArabicMessage = ArabicFailureMessage(kind),
            .Failure = failure,
            .TechnicalDiagnostic = If(failure Is Nothing,
                "Company registry load failed without an exception.",
                failure.GetType().Name & ": " & failure.Message)
        }
    End Function

    ''' <summary>
    ''' ClassifySqlFailure never yields RegistryAbsent or RegistryTableMissing, so those texts come
    ''' only from another classify delegate. None and General both get the Else message.
    ''' </summary>
    Private Shared Function ArabicFailureMessage(kind As SilaCompanyRegistryLoadFailureKind) As String
        Select Case kind
            Case SilaCompanyRegistryLoadFailureKind.StorageUnavailable
                Return "تعذر قراءة ملفات قاعدة النظام من القرص. تحقق من اتصال القرص وتشغيله، ولا تنشئ قاعدة جديدة فوق الملفات الحالية. يمكنك فتح الدعم الفني من هذه الشاشة."
            Case SilaCompanyRegistryLoadFailureKind.TransientConnection
                Return "تعذر الاتصال بخدمة SQL Server بعد إعادة المحاولة. تحقق من تشغيل خدمة SQL Server ثم أعد المحاولة، أو افتح الدعم الفني."
            Case SilaCompanyRegistryLoadFailureKind.RegistryAbsent
                Return "لا يوجد سجل أنشطة على هذا الخادم بعد؛ القائمة فارغة وسليمة. أضف أول نشاط من زر «إضافة نشاط»."
            Case SilaCompanyRegistryLoadFailureKind.RegistryTableMissing
                Return "قاعدة سجل الأنشطة موجودة لكن جدول الشركات مفقود منها؛ القائمة فارغة مؤقتًا. أضف نشاطًا من زر «إضافة نشاط» وسيُنشأ الجدول عند التأكيد النهائي مع الحفاظ على البيانات."
            Case Else
                Return "تعذر تحميل قائمة الشركات. تحقق من إعدادات الاتصال بقاعدة النظام، أو افتح الدعم الفني."
        End Select
    End Function

End Class
