' Checks that the ZaldaTor.Core assembly is compatible, derives a hashed storage scope key, and
' lets one operation run at a time. It also moves protected files from a legacy folder to a
' machine folder, reads the first ticket id from a table, and classifies SQL error numbers.
' Exceptions and server error text become SupportSubmissionFailure values that carry Arabic
' messages and diagnostic codes. FromExceptionDetails falls back to FromResultDetails, which falls
' back to a generic unexpected failure, so each path returns a failure. Only the gate keeps
' per-instance state; the other helper classes are static with private constructors.
Option Strict On
Option Explicit On

Imports System.Net.Sockets
Imports System.Text
Imports ZaldaTor.Core

''' <summary>
''' Reports whether the loaded ZaldaTor.Core has the display catalog type and at least
''' MinimumVersion, as a result with an Arabic message and a diagnostic code.
''' </summary>
Public NotInheritable Class SupportAssemblyCompatibilityGuard
    ''' <summary>
    ''' Version compares part by part from major to revision, so an otherwise equal version with a
    ''' lower revision is rejected.
    ''' </summary>
    Private Shared ReadOnly MinimumVersion As New Version(2026, 8, 13, 1)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Prefers an assembly already loaded under that simple name, matched ignoring case, so the
    ''' copy in use is the one judged; only if none is loaded does it ask the runtime to load one.
    ''' </summary>
    Public Shared Function CheckCurrent() As SupportAssemblyCompatibilityResult
        Try
            Dim supportAssembly = AppDomain.CurrentDomain.GetAssemblies().
                FirstOrDefault(Function(item) String.Equals(item.GetName().Name, "ZaldaTor.Core", StringComparison.OrdinalIgnoreCase))
            If supportAssembly Is Nothing Then
                supportAssembly = Reflection.Assembly.Load("ZaldaTor.Core")
            End If
            ' With False, GetType returns Nothing instead of throwing when the type is absent, and
            ' Evaluate reads that as an incomplete install.
            Dim catalog = supportAssembly.GetType("ZaldaTor.Core.SupportDisplayCatalog", False)
            Return Evaluate(supportAssembly.GetName().Version, catalog IsNot Nothing)
        Catch
            Return Evaluate(Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' The catalog check runs first, so a missing catalog gives SUPPORT-COMPONENT-MISSING even when
    ''' the version is also too low; a null version with the catalog present gives
    ''' SUPPORT-VERSION-MISMATCH.
    ''' </summary>
    Public Shared Function Evaluate(version As Version, hasDisplayCatalog As Boolean) As SupportAssemblyCompatibilityResult
        If Not hasDisplayCatalog Then
            Return New SupportAssemblyCompatibilityResult(False, "ملفات الدعم غير مكتملة. ثبّت حزمة التحديث كاملة ثم أعد تشغيل البرنامج.", "SUPPORT-COMPONENT-MISSING")
        End If

        If version Is Nothing OrElse version < MinimumVersion Then
            Return New SupportAssemblyCompatibilityResult(False, "إصدار ملفات الدعم لا يطابق البرنامج. ثبّت حزمة التحديث كاملة ثم أعد التشغيل.", "SUPPORT-VERSION-MISMATCH")
        End If

        Return New SupportAssemblyCompatibilityResult(True, "ملفات الدعم متوافقة.", "SUPPORT-COMPATIBLE")
    End Function

End Class

Public NotInheritable Class ZaldaTorStorageScope

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a short, stable key from the server named in the connection string plus the three
    ''' identity values; credentials and other connection settings do not change it.
    ''' </summary>
    Public Shared Function ComputeKey(activationConnection As String, appCode As String, activationCode As String, fingerprint As String) As String
        Dim dataSource = String.Empty
        Try
            ' Nothing becomes an empty string before parsing; if parsing fails, dataSource stays
            ' empty.
            dataSource = New System.Data.SqlClient.SqlConnectionStringBuilder(If(activationConnection, String.Empty)).DataSource
        Catch
            ' A malformed connection string still gets a deterministic, non-secret scope.
        End Try

        ' Example: Data Source " SRV1 " with app code A, activation code B and fingerprint F gives
        ' "srv1|A|B|F"; only the server part is trimmed and lower-cased, and null values hash the
        ' same as empty ones.
        Dim identity = dataSource.Trim().ToLowerInvariant() & "|" &
            (If(appCode, String.Empty)) & "|" &
            (If(activationCode, String.Empty)) & "|" &
            (If(fingerprint, String.Empty))
        Using sha = Security.Cryptography.SHA256.Create()
            ' BitConverter gives upper-case hex pairs joined by dashes; removing the dashes leaves
            ' 64 characters, and the first 24 (96 bits) form the key.
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(identity))).Replace("-", String.Empty).Substring(0, 24)
        End Using
    End Function

End Class

''' <summary>
''' Admits one caller at a time through a one-slot semaphore; _busy records that the slot is held so
''' ExitGate releases at most once per entry.
''' </summary>
Public NotInheritable Class ZaldaTorSingleFlightGate
    Private ReadOnly _semaphore As New System.Threading.SemaphoreSlim(1, 1)
    Private _busy As Integer

    ''' <summary>
    ''' Waits zero milliseconds, so it returns False at once when the gate is already held.
    ''' </summary>
    Public Function TryEnter() As Boolean
        If Not _semaphore.Wait(0) Then Return False
        Threading.Interlocked.Exchange(_busy, 1)
        Return True
    End Function

    ''' <summary>
    ''' Waits until the slot frees or the token is cancelled; on cancellation the exception
    ''' propagates and _busy is not set.
    ''' </summary>
    Public Async Function EnterAsync(cancellationToken As System.Threading.CancellationToken) As Task
        Await _semaphore.WaitAsync(cancellationToken).ConfigureAwait(False)
        Threading.Interlocked.Exchange(_busy, 1)
    End Function

    ''' <summary>
    ''' Clears the flag atomically and releases only if it was set, so a repeated ExitGate after the
    ''' flag is cleared does nothing.
    ''' </summary>
    Public Sub ExitGate()
        If Threading.Interlocked.Exchange(_busy, 0) = 0 Then Return
        Try
            _semaphore.Release()
        Catch ex As System.Threading.SemaphoreFullException
        End Try
    End Sub

    Public ReadOnly Property IsBusy As Boolean
        Get
            ' Reads the flag rather than the semaphore count, so it turns true only once entry
            ' finishes and false as soon as ExitGate clears it.
            Return Threading.Volatile.Read(_busy) <> 0
        End Get
    End Property
End Class

Public NotInheritable Class ZaldaTorLegacyMigration

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Copies recognised files from the legacy tree to the same relative paths under machineRoot,
    ''' re-protecting each with the machine protector, and returns how many were written.
    ''' </summary>
    Public Shared Function Migrate(legacyRoot As String, machineRoot As String, legacyProtector As IZaldaTorDataProtector, machineProtector As IZaldaTorDataProtector) As Integer
        ' A missing legacy folder returns 0 before the other arguments are checked, so the
        ' protectors may be Nothing in that case.
        If String.IsNullOrWhiteSpace(legacyRoot) OrElse Not IO.Directory.Exists(legacyRoot) Then Return 0
        If String.IsNullOrWhiteSpace(machineRoot) Then Throw New ArgumentException("Machine storage path is required.", NameOf(machineRoot))
        If legacyProtector Is Nothing Then Throw New ArgumentNullException(NameOf(legacyProtector))
        If machineProtector Is Nothing Then Throw New ArgumentNullException(NameOf(machineProtector))

        Dim migrated = 0
        For Each legacyFile In IO.Directory.GetFiles(legacyRoot, "*", IO.SearchOption.AllDirectories)
            If Not IsMigratable(legacyFile) Then Continue For
            Try
                ' Example: root C:\old and file C:\old\a\x.ack give "a\x.ack" and a target of
                ' machineRoot\a\x.ack; without the trim, a leading separator would make Combine
                ' treat the path as rooted.
                Dim relativePath = legacyFile.Substring(legacyRoot.Length).TrimStart(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
                Dim targetFile = IO.Path.Combine(machineRoot, relativePath)
                ' Existing targets are never overwritten, so a repeat run skips files already
                ' moved.
                If IO.File.Exists(targetFile) Then Continue For

                Dim plaintext = legacyProtector.Unprotect(IO.File.ReadAllBytes(legacyFile))
                Dim encrypted = machineProtector.Protect(plaintext)
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(targetFile))

                ' Writing to a unique temp name first keeps a partial write from ever appearing
                ' under the target name.
                Dim tempFile = targetFile & ".migrate-" & Guid.NewGuid().ToString("N") & ".tmp"
                Try
                    IO.File.WriteAllBytes(tempFile, encrypted)
                    ' Checked again after the write in case the target appeared meanwhile;
                    ' Continue For still runs the Finally, which removes the temp file.
                    If IO.File.Exists(targetFile) Then Continue For
                    IO.File.Move(tempFile, targetFile)
                    migrated += 1
                Finally
                    ' After a successful Move the temp path is gone, so this only cleans up
                    ' skipped or failed attempts.
                    If IO.File.Exists(tempFile) Then IO.File.Delete(tempFile)
                End Try
            Catch
                ' Keep the legacy record intact.
            End Try
        Next
        Return migrated
    End Function

    ''' <summary>
    ''' Matches the device token by exact file name and other records by the .support or .ack
    ''' extension, all ignoring case.
    ''' </summary>
    Private Shared Function IsMigratable(filePath As String) As Boolean
        Dim fileName = IO.Path.GetFileName(filePath)
        Dim extension = IO.Path.GetExtension(filePath)
        Return String.Equals(fileName, "support-device-token.bin", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(extension, ".support", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(extension, ".ack", StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public NotInheritable Class ZaldaTorTicketSelection
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns 0 for a null or empty table, a table without TicketId, or a null first-row value;
    ''' any other value goes through Convert.ToInt64.
    ''' </summary>
    Public Shared Function ResolveFirstTicketId(tickets As DataTable) As Long
        If tickets Is Nothing OrElse tickets.Rows.Count = 0 OrElse Not tickets.Columns.Contains("TicketId") Then Return 0
        Dim value = tickets.Rows(0)("TicketId")
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Return Convert.ToInt64(value)
    End Function
End Class

Public NotInheritable Class ZaldaTorSqlTransientClassifier
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only for the listed numbers; every other number, including 0, counts as not
    ''' transient.
    ''' </summary>
    Public Shared Function IsTransientNumber(number As Integer) As Boolean
        Select Case number
            Case -2, 53, 64, 233, 258, 4060, 10053, 10054, 10060, 11001
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class

Public NotInheritable Class ZaldaTorFailurePresenter

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the failure details and renders them with ToDisplayText.
    ''' </summary>
    Public Shared Function FromException(exception As Exception, operationName As String) As String
        Return FromExceptionDetails(exception, operationName).ToDisplayText()
    End Function

    Public Shared Function FromResult(errorMessage As String, operationName As String) As String
        Return FromResultDetails(errorMessage, operationName).ToDisplayText()
    End Function

    Public Shared Function FromExceptionDetails(exception As Exception, operationName As String) As SupportSubmissionFailure
        ' Domain exceptions are classified by their ResultCode text, not their message, using the
        ' same rules as server result strings.
        Dim domainException = TryCast(exception, ZaldaTorDomainException)
        If domainException IsNot Nothing Then
            Return FromResultDetails(domainException.ResultCode, operationName)
        End If
        If exception Is Nothing Then Return Unexpected(operationName)
        Dim sql = TryCast(exception, Data.SqlClient.SqlException)
        ' A non-SQL exception gets 0, which matches none of the number checks below.
        Dim sqlNumber = If(sql Is Nothing, 0, sql.Number)
        ' Of the exception-specific branches, only the connection branch is marked retryable.
        If TypeOf exception Is TimeoutException OrElse TypeOf exception Is SocketException OrElse TypeOf exception Is ZaldaTorTransportUnavailableException OrElse
            sqlNumber = -2 OrElse sqlNumber = -1 OrElse sqlNumber = 53 OrElse sqlNumber = 258 OrElse sqlNumber = 10060 Then
            Return Failure(SupportSubmissionFailureKind.ConnectionUnavailable, "تعذر الاتصال بخدمة الدعم الآن.", "تحقق من الإنترنت ثم أعد المحاولة.", "SUPPORT-CONNECTION", True, False)
        End If
        If sqlNumber = 4060 Then
            Return Failure(SupportSubmissionFailureKind.DatabaseUnavailable, "خدمة الدعم غير جاهزة على الخادم الحالي.", "شغّل مثبت قاعدة الدعم ثم أعد الفحص.", "SUPPORT-DATABASE", False, False)
        End If
        If sqlNumber = 229 Then
            Return Failure(SupportSubmissionFailureKind.PermissionDenied, "الاتصال الحالي لا يملك صلاحية استخدام خدمة الدعم.", "راجع إعدادات اتصال الدعم لدى مدير النظام.", "SUPPORT-PERMISSION", False, False)
        End If
        If sqlNumber = 2812 Then
            Return Failure(SupportSubmissionFailureKind.InstallationIncomplete, "تثبيت خدمة الدعم على الخادم غير مكتمل.", "شغّل مثبت الاستضافة المشتركة ثم أعد الفحص.", "SUPPORT-INSTALLATION", False, False)
        End If
        ' Anything not matched by type or number falls back to matching the exception message
        ' text.
        Return FromResultDetails(exception.Message, operationName)
    End Function

    Public Shared Function FromResultDetails(errorMessage As String, operationName As String) As SupportSubmissionFailure
        ' Matching uses Contains on a trimmed, upper-cased copy, and the first matching branch
        ' wins. So CUSTOMER_REQUIRED is caught before the generic REQUIRED branch, and the
        ' attachment MIME text ending in DOES NOT MATCH before the broader MIME branch.
        Dim normalized = If(errorMessage, String.Empty).Trim().ToUpperInvariant()
        If normalized.Contains("INVALID_KEY") OrElse normalized.Contains("APP_MISMATCH") OrElse normalized.Contains("NOT_ACTIVATED") Then
            Dim licenseMessage = "تعذر التحقق من ربط هذا الجهاز بخدمة الدعم."
            ' Later checks overwrite earlier ones, so text holding both INVALID_KEY and
            ' NOT_ACTIVATED gets the NOT_ACTIVATED message.
            If normalized.Contains("INVALID_KEY") Then licenseMessage = "لم تتعرف خدمة الدعم على كود التفعيل المرتبط بهذا الجهاز."
            If normalized.Contains("APP_MISMATCH") Then licenseMessage = "كود التفعيل المرتبط بالدعم يخص منتجًا آخر."
            If normalized.Contains("NOT_ACTIVATED") Then licenseMessage = "كود التفعيل معروف، لكن هذا الجهاز غير مرتبط به في خدمة الدعم."
            ' The last two arguments are canRetry and the fallback flag; the license and customer
            ' branches are the only ones that set the fallback.
            Return Failure(SupportSubmissionFailureKind.LicenseUnavailable, licenseMessage, "راجع بيانات التفعيل ثم حدّث الطلبات. تسجيل المشكلة والمساعدة عن بُعد يظلان متاحين.", "SUPPORT-LICENSE", False, True)
        ElseIf normalized.Contains("CUSTOMER_REQUIRED") Then
            Return Failure(SupportSubmissionFailureKind.CustomerUnavailable, "تعذر تحديد العميل المرتبط بهذا الجهاز.", "راجع ربط العميل والترخيص، أو افتح RustDesk للمساعدة.", "SUPPORT-CUSTOMER", False, True)
        ElseIf normalized.Contains("PERMISSION") OrElse normalized.Contains("DENIED") Then
            Return Failure(SupportSubmissionFailureKind.PermissionDenied, "لا تسمح الصلاحية الحالية بإكمال طلب الدعم.", "راجع إعدادات الاتصال لدى مدير النظام.", "SUPPORT-PERMISSION", False, False)
        ElseIf normalized.Contains("INSTALLATION") OrElse normalized.Contains("COULD NOT FIND STORED PROCEDURE") Then
            Return Failure(SupportSubmissionFailureKind.InstallationIncomplete, "تثبيت خدمة الدعم على الخادم غير مكتمل.", "شغّل مثبت الاستضافة المشتركة ثم أعد الفحص.", "SUPPORT-INSTALLATION", False, False)
        ElseIf normalized.Contains("ATTACHMENT MIME OR CONTENT SIGNATURE DOES NOT MATCH") Then
            Return Failure(SupportSubmissionFailureKind.InstallationIncomplete, "قاعدة الدعم تحتاج ترقية حتى تقبل الرسائل الصوتية.", "شغّل سكربت ترقية مركز التفعيل والدعم يدويًا، ثم أعد إرسال التسجيل المحفوظ.", "SUPPORT-VOICE-UPGRADE", True, False)
        ElseIf normalized.Contains("CK_SUPPORT_ATTACHMENTS_KIND") Then
            Return Failure(SupportSubmissionFailureKind.InstallationIncomplete, "قاعدة الدعم تحتاج ترقية حتى تسمح بحفظ الرسائل الصوتية.", "شغّل سكربت ترقية مركز التفعيل والدعم يدويًا، ثم أعد إرسال التسجيل المحفوظ.", "SUPPORT-VOICE-UPGRADE", True, False)
        ElseIf normalized.Contains("EXTENSION IS NOT ALLOWED") OrElse normalized.Contains("MIME OR CONTENT SIGNATURE") OrElse normalized.Contains("FILE NAME IS INVALID") OrElse normalized.Contains("CONTENT DOES NOT MATCH ITS DECLARED FILE TYPE") Then
            Return Failure(SupportSubmissionFailureKind.Validation, "خادم الدعم لم يقبل نوع أحد المرفقات.", "أرفق صورة أو PDF أو Word أو Excel أو ملفًا نصيًا ثم أعد الإرسال.", "SUPPORT-ATTACHMENT-TYPE", False, False)
        ElseIf normalized.Contains("LIMIT REACHED") OrElse normalized.Contains("EXCEEDS") Then
            Return Failure(SupportSubmissionFailureKind.Validation, "تجاوزت مرفقات الطلب الحد المسموح (10 ملفات أو 10 ميجابايت للملف أو 50 ميجابايت للطلب).", "احذف بعض المرفقات أو افتح طلبًا جديدًا ثم أعد الإرسال.", "SUPPORT-ATTACHMENT-LIMIT", False, False)
        ElseIf normalized.Contains("CLOSED OR CANCELLED") OrElse normalized.Contains("TICKET WAS NOT FOUND") OrElse normalized.Contains("WAS CHANGED, CLOSED") Then
            Return Failure(SupportSubmissionFailureKind.Validation, "هذا الطلب مغلق أو تغيّر على خادم الدعم.", "حدّث «طلباتي» ثم أعد المحاولة، أو أرسل طلبًا جديدًا.", "SUPPORT-TICKET-STATE", True, False)
        ElseIf normalized.Contains("REQUIRED") OrElse normalized.Contains("غير صالح") OrElse normalized.Contains("مطلوب") Then
            Return Failure(SupportSubmissionFailureKind.Validation, If(String.IsNullOrWhiteSpace(errorMessage), "بيانات طلب الدعم غير مكتملة.", errorMessage.Trim()), "أكمل البيانات المطلوبة ثم أعد الإرسال.", "SUPPORT-VALIDATION", False, False)
        End If
        ' Text that matches no branch, including empty or Nothing, ends as an unexpected failure.
        Return Unexpected(operationName)
    End Function

    Private Shared Function Unexpected(operationName As String) As SupportSubmissionFailure
        ' A blank operation name is replaced with a generic phrase, so the message never has a
        ' gap.
        Dim action = If(String.IsNullOrWhiteSpace(operationName), "عملية الدعم", operationName.Trim())
        Return Failure(SupportSubmissionFailureKind.Unexpected, "تعذر إكمال " & action & ".", "أعد المحاولة، وإذا استمرت المشكلة أرسل رمز التشخيص إلى فريق الدعم الفني.", "SUPPORT-UNEXPECTED", True, False)
    End Function

    ''' <summary>
    ''' Fills every field of SupportSubmissionFailure in one place, with one fixed argument order
    ''' across all branches.
    ''' </summary>
    Private Shared Function Failure(kind As SupportSubmissionFailureKind, message As String, action As String, diagnosticCode As String, canRetry As Boolean, allowRustDeskFallback As Boolean) As SupportSubmissionFailure

        Return New SupportSubmissionFailure With {
            .Kind = kind,
            .Message = message,
            .Action = action,
            .DiagnosticCode = diagnosticCode,
            .CanRetry = canRetry,
            .AllowRustDeskFallback = allowRustDeskFallback
        }
    End Function
End Class

''' <summary>
''' Data holder for a reported problem; the string properties start empty rather than Nothing, and
''' IssueID keeps the default Guid until it is set.
''' </summary>
Public NotInheritable Class ZaldaTorProblemInfo
    Public Property IssueID As Guid
    Public Property ClientName As String = ""
    Public Property ClientContact As String = ""
    Public Property RequestedBy As String = ""
    Public Property Product As String = ""
    Public Property Version As String = ""
    Public Property Subject As String = ""
    Public Property Description As String = ""
    Public Property DiagnosticReference As String = ""
End Class
