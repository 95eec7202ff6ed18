' Turns exceptions into three outputs: a short Arabic message fit to show a customer, a MessageBox
' icon that separates expected refusals from internal faults, and a redacted diagnostic report
' saved under a fresh reference. CustomerFailureMessage captures a report and then filters text
' through CustomerMessage. ClassifySeverity relies on IsBusyFailure and KnownReasonCode, and
' PlainReason walks the inner-exception chain and hands SQL errors to SqlPlainReason. Capture
' builds the report, saves it to the first writable folder, prunes old files, caches a copy and
' notifies CapturedObserver. FindRecent resolves a reference from that cache, then from saved
' files named the same way. The cache, its lock, the two hook properties and the lazy module hash
' are shared process-wide.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public NotInheritable Class VelratoFailureDiagnostics
    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Invoked near the end of Capture with the live record (not a copy) and the raw, unsanitized
    ''' stage string; anything it throws is swallowed so capture still returns its record.
    ''' </summary>
    Public Shared Property CapturedObserver As Action(Of SilaFailureRecord, String)
    ''' <summary>مزوّد دليل يُلحق بملف التشخيص قبل حفظه</summary>
    Public Shared Property OperationEvidenceProvider As Func(Of String)
    ''' <summary>
    ''' Guards both Recent and RecentOrder; they change together so the queue names exactly the keys
    ''' held in the dictionary.
    ''' </summary>
    Private Shared ReadOnly RecentSync As New Object()
    ''' <summary>
    ''' Copies of recent records keyed by reference; case is ignored, so an upper-case reference
    ''' still finds its entry.
    ''' </summary>
    Private Shared ReadOnly Recent As New Dictionary(Of String, SilaFailureRecord)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' References in insertion order; Capture dequeues from the front to keep at most 32 cached
    ''' records.
    ''' </summary>
    Private Shared ReadOnly RecentOrder As New Queue(Of String)()
    ''' <summary>
    ''' Computed once, on first use in Capture; because ComputeModuleFileHash catches its own
    ''' errors, a failed read caches "UNAVAILABLE" for the life of the process.
    ''' </summary>
    Private Shared ReadOnly ModuleFileHash As New Lazy(Of String)(AddressOf ComputeModuleFileHash)

    ''' <summary>
    ''' رسائل عربية معروفة ورمز السبب الموحّد لكل منها.
    ''' </summary>
    ' الأطول يأتي أولًا لأن بعض المفاتيح أسبابٌ فرعية من مفاتيح أعمّ،
    ' فيُطابق السبب الأدق قبل الأعمّ.
    Private Shared ReadOnly KnownReasons As String()() = New String()() {
        New String() {"تعذر التحقق من صلاحية تعديل المستند الحالية", "VELRATO_INVOICE_LEGACY_EDIT_UNVERIFIED"},
        New String() {"لا تملك صلاحية تعديل هذا المستند الآن", "VELRATO_INVOICE_LEGACY_EDIT_DENIED"},
        New String() {"تعذر التحقق من صلاحية تعديل المستند", "VELRATO_INVOICE_AUTHORITY_UNAVAILABLE"},
        New String() {"تغيرت صلاحية تعديل المستند", "VELRATO_INVOICE_EDIT_SCOPE_DENIED"},
        New String() {"لا تملك صلاحية «تعديل المسودة»", "VELRATO_INVOICE_EDITDRAFT_NOT_GRANTED"},
        New String() {"تغيرت بيانات رأس المستند", "VELRATO_INVOICE_HEADER_STALE"},
        New String() {"تغيرت بيانات الفاتورة أثناء الحفظ", "VELRATO_INVOICE_LINE_DIMENSIONS_CHANGED"},
        New String() {"أعد تحميل المستند قبل الحفظ", "VELRATO_INVOICE_HEADER_NOT_LOADED"},
        New String() {"تغير المستند قبل الحفظ", "VELRATO_INVOICE_HEADER_ROWCOUNT"},
        New String() {"تعذر التقاط رأس المستند المحفوظ", "VELRATO_INVOICE_HEADER_WITNESS"},
        New String() {"تعذر بدء ترصيد الفاتورة", "VELRATO_INVOICE_APPLOCK_TIMEOUT"},
        New String() {"حُذف المستند في جلسة أخرى", "VELRATO_INVOICE_DELETED_ELSEWHERE"},
        New String() {"المستند مرحّل", "VELRATO_INVOICE_POSTED"},
        New String() {"فك قفل المستند", "VELRATO_DOCUMENT_LOCKED"},
        New String() {"المستند مقفل", "VELRATO_DOCUMENT_LOCKED"},
        New String() {"القيد مقفل", "VELRATO_INVOICE_JOURNAL_LOCKED"},
        New String() {"لا تملك صلاحية نقل المستند", "VELRATO_INVOICE_STORE_MOVE_DENIED"},
        New String() {"تعذر قراءة حالة المستند", "VELRATO_INVOICE_STATE_UNREADABLE"},
        New String() {"انتهت مهلة حفظ الصنف", "VELRATO_INVOICE_ENTRY_SESSION_TIMEOUT"},
        New String() {"هذا المستند محذوف ومعروض للقراءة فقط", "VELRATO_INVOICE_DELETED_READONLY"},
        New String() {"Timeout expired", "VELRATO_SQL_TIMEOUT"},
        New String() {"Execution Timeout Expired", "VELRATO_SQL_TIMEOUT"},
        New String() {"was deadlocked", "VELRATO_SQL_DEADLOCK"}
    }

    ''' <summary>
    ''' Decides whether a message may be shown as is or must be replaced; the checks run in order
    ''' and the first rejection returns the replacement. Example: an Arabic sentence containing
    ''' "dbo.Items" passes the Arabic-letter test but hits the technical pattern and yields the
    ''' fallback.
    ''' </summary>
    Friend Shared Function CustomerMessage(value As String, fallback As String) As String
        Dim visible = (If(value, "")).Trim()
        ' An unknown-commit marker wins over everything, even a caller's fallback, so the user is
        ' always told to re-read the record before retrying.
        If HasUnknownCommit(visible) Then
            Return "تعذر تأكيد نتيجة الحفظ. أعد قراءة السجل قبل إعادة المحاولة."
        End If
        ' Only Nothing selects the built-in text; an empty fallback stays empty, so the method can
        ' return "".
        Dim replacement = If(fallback, "تعذر إكمال العملية. أعد القراءة ثم حاول مرة أخرى.").Trim()
        ' Rejects empty text, anything over 600 characters, and text with no character in the
        ' Arabic letter range ء..ي, so a purely English message never passes.
        If visible = "" OrElse visible.Length > 600 OrElse Not Regex.IsMatch(visible, "[ء-ي]") Then
            Return replacement
        End If
        ' With Multiline, ^ tests every line: a single line starting with a Latin letter,
        ' underscore, brace or bracket is enough to reject, e.g. a second line beginning
        ' "System.".
        If Regex.IsMatch(visible, "^\s*[A-Za-z_{\[]", RegexOptions.Multiline Or RegexOptions.CultureInvariant) Then
            Return replacement
        End If
        ' Covers exception and SQL vocabulary, internal table and reason-code names,
        ' connection-string keys, SQL statements and several Arabic phrases treated as technical.
        ' The \b groups need whole words, so "Tbl" inside a longer word does not match.
        Dim technicalPattern = "(?:Exception|StackTrace|HRESULT|System\.(?:Data|IO|Net)|0x[0-9a-f]{6,}|" &
            "\b(?:Tbl[A-Za-z_][A-Za-z0-9_]*|dbo\.|VELRATO_[A-Z0-9_]+|db_owner|db_ddladmin|ProgGroupNo|IDNumber)\b|" &
            "Invalid (?:column|object)|deadlock|syntax error|permission(?: was)? denied|FOREIGN KEY|PRIMARY KEY|" &
            "timeout expired|تفاصيل SQL|تشخيص الموظفين|أعمدة موظفي المرتبات الناقصة|قيم محفوظة في القاعدة|" &
            "الفهرس خارج حدود|مرجع كائن|" &
            "\b(?:Data Source|Initial Catalog|Password|Pwd|User ID)\s*=|" &
            "\b(?:SELECT|INSERT|UPDATE|DELETE|ALTER|CREATE|DROP)\s+(?:TOP|INTO|FROM|TABLE|dbo\.|\[))"
        If Regex.IsMatch(visible, technicalPattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            Return replacement
        End If
        ' Catches common .NET runtime message fragments embedded inside otherwise Arabic text.
        If Regex.IsMatch(visible,
                "Index was outside|Object reference|SQL Server|Input string was not|Cross-thread operation|" &
                "Value cannot be null|Cannot access a disposed|Sequence contains",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
            Return replacement
        End If
        ' Text that passes every check is returned trimmed but otherwise unchanged.
        Return visible
    End Function

    ''' <summary>
    ''' True when the text carries any unknown-outcome marker in either spelling, case ignored;
    ''' Nothing is treated as empty and gives False. Example: "commit outcome unknown" matches
    ''' COMMIT[_ ]OUTCOME[_ ]UNKNOWN.
    ''' </summary>
    Friend Shared Function HasUnknownCommit(value As String) As Boolean
        Return Regex.IsMatch(If(value, ""),
            "(?:COMMIT[_ ]OUTCOME[_ ]UNKNOWN|CommitOutcomeUnknown|SaveOutcomeUnknown|MutationOutcomeUnknown)",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    End Function

    ''' <summary>
    ''' Writes a diagnostic report first, then picks what the customer sees. The caller's value is
    ''' used only when the exception is one of four expected types and its own message starts with
    ''' an Arabic letter; otherwise, or when CustomerMessage rejects value, the generic Arabic text
    ''' is returned. The report reference is not part of the result.
    ''' </summary>
    Friend Shared Function CustomerFailureMessage(failure As Exception, stage As String, value As String) As String
        ' The returned record is discarded; the call is kept for its side effects: the saved file,
        ' the cached copy and the observer notification.
        Capture(failure, stage)
        Dim fallback As String = Nothing
        If TypeOf failure Is ArgumentException OrElse TypeOf failure Is InvalidOperationException OrElse
            TypeOf failure Is UnauthorizedAccessException OrElse TypeOf failure Is DBConcurrencyException Then
            ' The Arabic test is made on the exception's message, while the text that may be shown
            ' is the caller's value.
            Dim arabicFirst = Regex.IsMatch(If(failure.Message, "").Trim(), "^[ء-ي]")
            If arabicFirst Then fallback = value
        End If
        Return CustomerMessage(fallback, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
    End Function

    ''' <summary>
    ''' Only a requested Hand icon is reconsidered; each step below that recognises an expected
    ''' refusal lowers it to Exclamation, and Hand remains when none does. If failure is Nothing and
    ''' reaches the Nothing check, Hand is returned without the diagnostic text being read.
    ''' </summary>
    Friend Shared Function ClassifySeverity(failure As Exception, diagnostic As String,
                                           requested As MessageBoxIcon) As MessageBoxIcon
        If requested <> MessageBoxIcon.Hand Then Return requested
        If IsBusyFailure(failure) Then Return MessageBoxIcon.Exclamation
        If SilaBranchMode.IsGuardError(failure) Then Return MessageBoxIcon.Exclamation
        If failure Is Nothing Then Return MessageBoxIcon.Hand
        ' Printer errors are lowered only while the CashierPrintRecovery switch is on; the base
        ' exception is checked too, so a wrapped InvalidPrinterException still counts.
        If VelratoStartupPerformanceSwitches.CashierPrintRecovery AndAlso
            (TypeOf failure Is InvalidPrinterException OrElse
                TypeOf failure.GetBaseException() Is InvalidPrinterException) Then
            Return MessageBoxIcon.Exclamation
        End If
        If TypeOf failure Is UnauthorizedAccessException OrElse TypeOf failure Is DBConcurrencyException Then
            Return MessageBoxIcon.Exclamation
        End If
        If TypeOf failure Is DllNotFoundException Then Return MessageBoxIcon.Exclamation
        ' Same Arabic-first rule used by CustomerFailureMessage and PlainReason to tell a
        ' deliberate refusal from an internal fault.
        If TypeOf failure Is ArgumentException OrElse TypeOf failure Is InvalidOperationException Then
            ' رسالة عربية انتقاها المبرمج لهذا التحقق المقصود مسبقًا لا خلل داخلي.
            If Regex.IsMatch(If(failure.Message, "").Trim(), "^[ء-ي]") Then
                Return MessageBoxIcon.Exclamation
            End If
        End If
        Try
            ' The surrounding Try means any exception while inspecting the base exception simply
            ' skips this check.
            Dim baseFailure = failure.GetBaseException()
            If baseFailure IsNot Nothing AndAlso Not Object.ReferenceEquals(baseFailure, failure) AndAlso
                (TypeOf baseFailure Is ArgumentException OrElse TypeOf baseFailure Is InvalidOperationException OrElse
                TypeOf baseFailure Is UnauthorizedAccessException OrElse
                TypeOf baseFailure Is DBConcurrencyException) Then
                ' الرسالة العربية المنتقاة على النوع الجذري لا خلل داخلي، ولو وصلت مغلّفة
                ' باستثناء آخر؛ وإلا طُلب الدعم بشأن عملية سليمة.
                If Regex.IsMatch(If(baseFailure.Message, "").Trim(), "^[ء-ي]") Then
                    Return MessageBoxIcon.Exclamation
                End If
            End If
        Catch
        End Try
        ' failure.Message is tried before diagnostic; a blank entry is skipped, and the first
        ' entry that matches decides.
        For Each message In {failure.Message, diagnostic}
            Dim value = If(message, "").Trim()
            If value = "" Then Continue For
            Dim knownReason = KnownReasonCode(value)
            ' Known reasons with the VELRATO_SQL_ prefix do not lower severity here. A timeout or
            ' deadlock seen only as text stays Hand, while real SqlException numbers are handled
            ' by IsBusyFailure above.
            If knownReason <> "" AndAlso Not knownReason.StartsWith("VELRATO_SQL_", StringComparison.Ordinal) Then
                Return MessageBoxIcon.Exclamation
            End If
            ' Without Multiline, ^ anchors to the start of the text and .* stops at the first
            ' newline, so only the first line is tested. For example, "VELRATO_INVOICE_POSTED" and
            ' "PERMISSION_X" both match.
            If Regex.IsMatch(value, "^(PERMISSION_|.*_(DENIED|STALE|CHANGED|NOT_GRANTED|LOCKED|POSTED|DELETED_ELSEWHERE)\b)",
                RegexOptions.CultureInvariant) Then Return MessageBoxIcon.Exclamation
        Next
        ' Nothing recognised in type, base exception or text, so the failure is treated as a real
        ' fault.
        Return MessageBoxIcon.Hand
    End Function

    ''' <summary>
    ''' Walks the exception and up to 15 inner exceptions (16 levels) looking for a TimeoutException
    ''' or a SqlException whose number is in the busy list; deeper nesting is not examined and
    ''' Nothing returns False.
    ''' </summary>
    Friend Shared Function IsBusyFailure(failure As Exception) As Boolean
        Dim current = failure
        For depth = 0 To 15
            If current Is Nothing Then Exit For
            If TypeOf current Is TimeoutException Then Return True
            Dim sql = TryCast(current, SqlException)
            If sql IsNot Nothing Then
                ' -2 is the client timeout, 1205 a deadlock victim and 1222 a lock-request
                ' timeout. SqlPlainReason shows its busy text for -2, 1205, 1222, 51000 and 51001,
                ' but maps 64 and 121 to its connection text instead.
                If sql.Number = -2 OrElse sql.Number = 64 OrElse sql.Number = 121 OrElse
                    sql.Number = 1205 OrElse sql.Number = 1222 OrElse
                    sql.Number = 51000 OrElse sql.Number = 51001 Then Return True
            End If
            current = current.InnerException
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the code of the first KnownReasons entry whose phrase occurs in the message, "" when
    ''' none does or the message is empty. Matching is ordinal, so case and exact Arabic spelling
    ''' must agree: "timeout expired" in lower case finds nothing. Because the scan stops at the
    ''' first hit, a message with the longer edit-permission phrase gets ..._LEGACY_EDIT_UNVERIFIED
    ''' rather than the shorter phrase's ..._AUTHORITY_UNAVAILABLE. Two different phrases share
    ''' VELRATO_DOCUMENT_LOCKED.
    ''' </summary>
    Friend Shared Function KnownReasonCode(message As String) As String
        Dim visible = If(message, "")
        If visible = "" Then Return ""
        For Each candidate In KnownReasons
            If visible.IndexOf(candidate(0), StringComparison.Ordinal) >= 0 Then
                Return candidate(1)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Gives the first eight characters in upper case, e.g. a reference starting "3fa2c91b" gives
    ''' "3FA2C91B"; Nothing or anything shorter gives "".
    ''' </summary>
    Friend Shared Function ShortReference(reference As String) As String
        Try
            Dim visible = If(reference, "")
            If visible.Length < 8 Then Return ""
            Return visible.Substring(0, 8).ToUpperInvariant()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' سبب واحد بلغة الزبون يفسّر أصل الخطأ من جذره الفني دون أن يكشف اسمًا
    ''' داخليًا أو نصًا تقنيًا أو صفوف بيانات. يعيده فارغًا حين لا يفهم أصلًا
    ''' محددًا فيعود المُرسِل إلى وصفه المخصص.
    ''' </summary>
    Friend Shared Function PlainReason(failure As Exception) As String
        ' Walks up to 16 levels, and the first layer matching a rule decides. A SqlException with
        ' at least one error always decides, because SqlPlainReason never returns "" and falls
        ' back to a numbered generic text. Any exception during the walk gives "".
        Try
            Dim current = failure
            For depth = 0 To 15
                If current Is Nothing Then Exit For
                Dim sql = TryCast(current, SqlException)
                ' Only the first error's number is used; a SqlException with an empty Errors
                ' collection is passed over and the walk moves to its inner exception.
                If sql IsNot Nothing AndAlso sql.Errors.Count > 0 Then
                    Dim reason = SqlPlainReason(sql.Errors(0).Number, If(current.Message, ""))
                    If reason <> "" Then Return reason
                End If
                If TypeOf current Is TimeoutException Then _
                    Return "النظام مشغول الآن بحفظ من جهاز آخر أو الخادم بطيء. أعد المحاولة بعد لحظات."
                ' These runtime types are reported to the user as a fault inside the program
                ' rather than in their data.
                If TypeOf current Is NullReferenceException OrElse
                    TypeOf current Is IndexOutOfRangeException OrElse
                    TypeOf current Is ArgumentOutOfRangeException OrElse
                    TypeOf current Is Collections.Generic.KeyNotFoundException OrElse
                    TypeOf current Is InvalidCastException Then _
                    Return "خطأ داخل البرنامج نفسه وليس في بياناتك؛ أرسله إلى الدعم."
                If TypeOf current Is FormatException OrElse
                    TypeOf current Is OverflowException Then _
                    Return "قيمة بصيغة غير صحيحة (رقم أو تاريخ)."
                ' An Arabic-first message here ends the walk with "", so the caller's own
                ' description is kept and inner exceptions are not examined.
                If TypeOf current Is UnauthorizedAccessException Then
                    ' رسالة عربية انتقاها المبرمج لمنع وصول مقصود؛ يبقى وصف المُرسِل.
                    If Regex.IsMatch(If(current.Message, "").Trim(), "^[ء-ي]") Then Return ""
                    Return "Windows منع الوصول إلى ملف أو مجلد."
                End If
                If TypeOf current Is DllNotFoundException Then _
                    Return "تعذر العثور على برنامج الجهاز (كاميرا/ماسح)؛ ثبّته على هذا الجهاز ثم أعد المحاولة."
                If TypeOf current Is IO.IOException Then _
                    Return "تعذر قراءة ملف أو حفظه على الجهاز."
                If TypeOf current Is OutOfMemoryException Then _
                    Return "ذاكرة الجهاز لا تكفي. أغلق بعض البرامج ثم أعد المحاولة."
                ' Reached only when no rule matched this layer.
                current = current.InnerException
            Next
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>تفسير سبب خطأ SQL برقمه بلغة الزبون</summary>
    Private Shared Function SqlPlainReason(number As Integer, message As String) As String
        ' اسم العنصر المقتبس الأول في الرسالة (عمود أو جدول) بعد تنقيته.
        Dim element = QuotedSqlName(message, 0)
        ' Every branch returns non-empty text. The first quoted name is used only by 207, 208, 515
        ' and the permission group; the other groups ignore it.
        Select Case number
            Case -2, 1205, 1222, 51000, 51001 ' مهلة، اشتباك، مسار حفظ بلا اتصال
                Return "النظام مشغول الآن بحفظ من جهاز آخر أو الخادم بطيء. أعد المحاولة بعد لحظات."
            Case 207
                Return If(element <> "", _
                    "قاعدة البيانات تحتاج تحديثًا: الحقل «" & element & "» غير موجود.",
                    "قاعدة البيانات تحتاج تحديثًا: حقل غير موجود.")
            Case 208
                Return If(element <> "", _
                    "قاعدة البيانات تحتاج تحديثًا: الجدول «" & element & "» غير موجود.",
                    "قاعدة البيانات تحتاج تحديثًا: جدول غير موجود.")
            Case 515
                ' الاقتباس الثاني في رسالة 515 هو اسم الجدول المؤهّل (القاعدة.dbo.الجدول)،
                ' فيُقصّ إلى جزئه الأخير.
                Dim column = element
                ' Example: for "Cannot insert the value NULL into column 'Qty', table
                ' 'Shop.dbo.Items'", element is "Qty" and the second quote gives "Shop.dbo.Items",
                ' cut after the last dot to "Items".
                Dim table = QuotedSqlName(message, 1)
                If table <> "" Then
                    Dim dot = table.LastIndexOf("."c)
                    If dot >= 0 Then table = table.Substring(dot + 1)
                End If
                If column <> "" AndAlso table <> "" Then _
                    Return "الحقل «" & column & "» في «" & table & "» فارغ، ويجب أن يحتوي قيمة."
                Return If(column <> "", _
                    "الحقل «" & column & "» فارغ، ويجب أن يحتوي قيمة.",
                    "قيمة فارغة، ويجب أن تحتوي قيمة.")
            Case 547
                Return "السجل مرتبط بسجلات أخرى أو يشير إلى سجل غير موجود."
            Case 2601, 2627
                Return "القيمة مكررة؛ يوجد سجل محفوظ بالقيمة نفسها."
            Case 2628, 8152
                ' Looks for the name after the word "column" instead of the first quote, since a
                ' 2628 message quotes the table first; when no column is named the sentence ends
                ' without a field.
                Dim bounded = Regex.Match(If(message, ""),
                    "column\s+'([^']{1,128})'", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
                Dim field = If(bounded.Success, SafeSqlName(bounded.Groups(1).Value), "")
                Return "النص أطول من المسموح" & If(field <> "", " في الحقل «" & field & "»", "") & "."
            Case 8134
                Return "قسمة على صفر في عملية حسابية."
            Case 229, 230, 262, 297 ' صلاحية
                ' Adds the first quoted name in parentheses only when one survives sanitizing.
                Return "المستخدم لا يملك صلاحية على قاعدة البيانات" & If(element <> "", " («" & element & "»)", "") & "."
            Case 241, 242, 245, 8114, 8115
                Return "قيمة بصيغة غير صحيحة (رقم أو تاريخ)."
            Case 4060, 18456
                Return "تعذر الدخول إلى قاعدة البيانات."
            Case -1, 2, 53, 40, 64, 121, 10054, 10060, 11001
                Return "تعذر الاتصال بالخادم. تحقق من الشبكة وتشغيل الخادم ثم أعد المحاولة."
            Case Else
                ' Unlisted numbers still produce text, with the number written in invariant digits
                ' regardless of the user's culture.
                Return "خطأ من قاعدة البيانات رقم " & number.ToString(Globalization.CultureInfo.InvariantCulture) & "."
        End Select
    End Function

    ''' <summary>اسم العنصر المقتبس (بين اقتباسات مفردة) في رسالة SQL برقم التسلسل</summary>
    Private Shared Function QuotedSqlName(message As String, index As Integer) As String
        ' Index is zero-based over single-quoted runs of 1 to 128 characters; an index past the
        ' last match gives "".
        Dim matches = Regex.Matches(If(message, ""), "'([^']{1,128})'")
        If matches.Count <= index Then Return ""
        Return SafeSqlName(matches(index).Groups(1).Value)
    End Function

    Private Shared Function SafeSqlName(value As String) As String
        ' Keeps only ASCII letters, digits, underscore, space, dot and the Arabic Unicode block,
        ' then trims and cuts to 64 characters, so brackets, quotes and markup from the message
        ' never reach customer text. Example: "dbo.[Items]" becomes "dbo.Items".
        Dim name = Regex.Replace(If(value, ""), "[^A-Za-z0-9_ .\u0600-\u06FF]", "").Trim()
        If name.Length > 64 Then name = name.Substring(0, 64)
        Return name
    End Function

    ''' <summary>
    ''' Builds the report line by line. FindRecent relies on the exact first line and the
    ''' "Reference=" line, so their wording must stay in step with it. The record returned is the
    ''' caller's own; the cache keeps a separate copy.
    ''' </summary>
    Public Shared Function Capture(failure As Exception, stage As String,
        Optional safeDiagnostic As String = "",
        Optional preferredFolder As String = Nothing) As SilaFailureRecord
        Dim report = New SilaFailureRecord()
        ' "N" format gives 32 lower-case hex digits without dashes; the file name, Prune's pattern
        ' and FindRecent's parse all assume that shape.
        report.Reference = Guid.NewGuid().ToString("N")
        Dim record = report
        Dim text As New StringBuilder()
        text.AppendLine("Velrato diagnostic / تفاصيل المشكلة")
        text.AppendLine("Reference=" & record.Reference)
        text.AppendLine("Utc=" & DateTime.UtcNow.ToString("O", Globalization.CultureInfo.InvariantCulture))
        ' Version, module id and file hash together tie a report to the exact build that produced
        ' it.
        text.AppendLine("Version=" & FileVersionInfo.GetVersionInfo(GetType(VelratoFailureDiagnostics).Assembly.Location).FileVersion)
        text.AppendLine("ModuleVersionId=" & GetType(VelratoFailureDiagnostics).Module.ModuleVersionId.ToString("D"))
        text.AppendLine("ModuleFileSha256=" & ModuleFileHash.Value)
        text.AppendLine("Stage=" & SafeIdentifier(stage))
        ' Written only when stage starts with a Frm name followed by a dot and a letter, and a
        ' type with that name exists in TelvaBex in this assembly. For example, "FrmSales.Save"
        ' gives "FrmSales" only if TelvaBex.FrmSales exists.
        Dim stageMatch = Regex.Match(If(stage, ""), "\A(Frm[A-Za-z0-9_]{1,100})\.[A-Za-z]")
        If stageMatch.Success AndAlso GetType(VelratoFailureDiagnostics).Assembly.GetType(
            "TelvaBex." & stageMatch.Groups(1).Value, False) IsNot Nothing Then
            text.AppendLine("AffectedScreen=" & stageMatch.Groups(1).Value)
        End If
        ' 8-byte pointers give 64, 4-byte pointers give 32.
        text.AppendLine("ProcessBits=" & (IntPtr.Size * 8).ToString(Globalization.CultureInfo.InvariantCulture))

        ' دليل العملية من المزوّد المسجّل، إن وُجد، يُلحق بالتشخيص.
        Try
            ' The delegate is read into a local once before use; provider errors are ignored and
            ' empty evidence adds no line.
            Dim provider = OperationEvidenceProvider
            If provider IsNot Nothing Then
                Dim evidence = provider.Invoke()
                If Not String.IsNullOrEmpty(evidence) Then text.AppendLine(evidence)
            End If
        Catch
        End Try

        ' رمزٌ ثابت معروف يُكتب كما هو، وما سواه يُعقَّم قبل الكتابة.
        If Not String.IsNullOrEmpty(safeDiagnostic) Then
            Dim code = Regex.Match(safeDiagnostic, "\A(?:(?:CASH_SETTLEMENT|SETTLEMENT|COMMIT|NUMBER|AUTHORITY|PERMISSION|WHATSAPP_SEAT)_[A-Z0-9_]{1,100}|SQL_-?[0-9]{1,10})\z")
            ' Non-empty guidance means safeDiagnostic is one of the fixed activation codes, so it
            ' is written unchanged and followed by its guidance. Otherwise a whole-string match of
            ' an allowed code shape is written as is, e.g. "SQL_-2" or "COMMIT_TIMEOUT", and
            ' anything else goes through the sanitizer.
            Dim guidance = ActivationGuidance(safeDiagnostic)
            text.AppendLine("Diagnostic=" & If(guidance.Length > 0, safeDiagnostic,
                If(code.Success, code.Value, VelratoItemMasterDiagnosticSanitizer.ForLocalLog(safeDiagnostic))))
            If guidance.Length > 0 Then text.AppendLine(guidance)
        End If
        Dim current = failure
        ' Up to 16 exception layers are written, outermost first, numbered Exception[0],
        ' Exception[1] and so on.
        For depth = 0 To 15
            If current Is Nothing Then Exit For
            text.AppendLine("Exception[" & depth.ToString(Globalization.CultureInfo.InvariantCulture) & "]=" & SafeIdentifier(current.GetType().FullName))
            text.AppendLine("HResult=" & current.HResult.ToString(Globalization.CultureInfo.InvariantCulture))
            text.AppendLine("Message=" & SafeMessage(current.Message))
            ' A message that is entirely one upper-case code with a listed prefix becomes a Reason
            ' line; a known phrase found in the same layer adds a second Reason line.
            Dim reason = Regex.Match(If(current.Message, ""), "\A(?:VELRATO_|STARTUP_|PACKAGE_|SUPPORT_|WA_)[A-Z0-9_]{1,160}\z")
            If reason.Success Then text.AppendLine("Reason=" & reason.Value)
            ' السبب المعروف (انظر KnownReasonCode) يُستخرج من رسالة الخطأ الحرة
            ' في كل طبقة دون أن يعتمد على بادئة مشفرة مسبقًا.
            Dim knownCode = KnownReasonCode(current.Message)
            If knownCode <> "" Then text.AppendLine("Reason=" & knownCode)
            Dim sql = TryCast(current, SqlException)
            If sql IsNot Nothing Then
                ' At most 16 SQL errors per exception, and only numeric fields are written, never
                ' the error text.
                For s = 0 To Math.Min(sql.Errors.Count, 16) - 1
                    Dim e = sql.Errors(s)
                    text.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "SqlNumber={0}; State={1}; Class={2}; Line={3}",
                        e.Number, e.State, e.Class, e.LineNumber))
                    ' لا يُكتب متن كل خطأ، ولا اسم إجراء إلا إن اتبع تسمية البرنامج.
                    If Regex.IsMatch(If(e.Procedure, ""), _
                        "\A(?:velrato_[A-Za-z0-9_]+\.)?(?:v1_|Velrato|usp_Velrato)[A-Za-z0-9_]{1,100}\z") Then
                        text.AppendLine("Procedure=" & e.Procedure)
                    End If
                Next
            End If
            ' مكدس الاستدعاءات يكشف موقع الخلل في الشفرة ولا يتضمن قيم بيانات.
            Dim stack = New StackTrace(current, True)
            Dim stackFrames = stack.GetFrames()
            If stackFrames IsNot Nothing Then
                ' At most 100 frames; frames without a method or declaring type are skipped, and
                ' Line is 0 when no symbol file is available.
                For f = 0 To Math.Min(stackFrames.Length, 100) - 1
                    Dim method = stackFrames(f).GetMethod()
                    If method Is Nothing OrElse method.DeclaringType Is Nothing Then Continue For
                    text.AppendLine("At=" & SafeIdentifier(method.DeclaringType.FullName & "." & method.Name) & "; Line=" & stackFrames(f).GetFileLineNumber().ToString(Globalization.CultureInfo.InvariantCulture))
                Next
            End If
            current = current.InnerException
        Next
        text.AppendLine("Privacy=secrets and paths redacted; messages kept for Velrato support")
        record.Text = text.ToString()

        ' A preferredFolder, when given, replaces the local application data folder as first
        ' choice; the temp folder is always the second.
        Dim diagnosticFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs", "Diagnostics")
        Dim candidates As New List(Of String) From {If(preferredFolder, diagnosticFolder), Path.Combine(Path.GetTempPath(), "TelvaBex", "Diagnostics")}
        For Each folder In candidates
            Try
                Directory.CreateDirectory(folder)
                ' Name is UTC time to the second plus the reference, yyyyMMdd-HHmmss-<32 hex>.txt,
                ' which both Prune and FindRecent match by wildcard. Written as UTF-8 without a
                ' byte-order mark.
                Dim filePath = Path.Combine(folder, DateTime.UtcNow.ToString("yyyyMMdd-HHmmss", Globalization.CultureInfo.InvariantCulture) & "-" & record.Reference & ".txt")
                File.WriteAllText(filePath, record.Text, New UTF8Encoding(False))
                record.FilePath = filePath
                ' Pruning runs only in the folder just written, and only after the write
                ' succeeded.
                Prune(folder)
                Exit For
            Catch ex As Exception
                ' SaveFailure keeps the exception type of the latest folder that failed and is not
                ' cleared when the next folder succeeds; FilePath shows whether a file exists, and
                ' stays unset when both folders fail.
                record.SaveFailure = SafeIdentifier(ex.GetType().FullName)
            End Try
        Next
        ' The cached copy is isolated from later changes to the returned record; eviction drops
        ' the oldest references until 32 remain.
        SyncLock RecentSync
            Recent(record.Reference) = CopyRecord(record)
            RecentOrder.Enqueue(record.Reference)
            Do While RecentOrder.Count > 32
                Recent.Remove(RecentOrder.Dequeue())
            Loop
        End SyncLock
        ' المراقب المسجّل يُبلَّغ بكل حالة فشل مع مرحلتها.
        Try
            ' The observer receives the live record and the raw stage text, not the sanitized
            ' Stage line.
            Dim observer = CapturedObserver
            If observer IsNot Nothing Then observer(record, stage)
        Catch
        End Try
        Return record
    End Function

    ''' <summary>
    ''' Accepts only a 32-hex-digit reference in "N" form; anything else returns Nothing before
    ''' touching cache or disk. Cache hits return a fresh copy. Only the two default folders are
    ''' searched, so a report saved to a preferredFolder is found only while it is still cached.
    ''' </summary>
    Friend Shared Function FindRecent(reference As String) As SilaFailureRecord
        Dim parsed As Guid
        If Not Guid.TryParseExact(reference, "N", parsed) Then Return Nothing
        SyncLock RecentSync
            Dim exact As SilaFailureRecord = Nothing
            If Recent.TryGetValue(reference, exact) Then Return CopyRecord(exact)
        End SyncLock
        Try
            ' إن لم يكن المرجع في الذاكرة يُبحث عنه في ملفات التشخيص المحفوظة.
            Dim folders = New String() {
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs", "Diagnostics"),
                Path.Combine(Path.GetTempPath(), "TelvaBex", "Diagnostics")}
            For Each folder In folders
                If Not Directory.Exists(folder) Then Continue For
                ' The wildcard mirrors the file name Capture writes; subfolders are not searched.
                For Each candidate In Directory.GetFiles(folder, "????????-??????-" & reference & ".txt", SearchOption.TopDirectoryOnly)
                    ' Files over 512 KB are skipped rather than read.
                    If New FileInfo(candidate).Length > 512 * 1024 Then Continue For
                    Dim text = File.ReadAllText(candidate, Encoding.UTF8)
                    ' يُقبل الملف إن بدأ برأس التشخيص وحمل المرجع نفسه.
                    If text.StartsWith("Velrato diagnostic /", StringComparison.Ordinal) AndAlso
                        text.IndexOf("Reference=" & reference, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        ' A record read from disk carries the full file text but no SaveFailure;
                        ' any I/O error ends the search with Nothing.
                        Return New SilaFailureRecord With {.Reference = reference, .Text = text, .FilePath = candidate}
                    End If
                Next
            Next
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>إرشاد عملي مُقتصر على اسم الحالة الثابت الذي تنتجه وحدة التفعيل</summary>
    Friend Shared Function ActivationGuidance(code As String) As String
        ' Returns fixed Arabic guidance for an exact activation code and "" for anything else,
        ' including Nothing; Capture treats a non-empty result as the signal to log the code
        ' verbatim.
        Select Case code
            Case "ACTIVATION_LOCAL_WRITE_DENIED"
                Return "السبب: منع Windows حفظ ملفات التفعيل. الحل: امنح حساب المستخدم صلاحية التعديل على مجلد بيانات تفعيل سيلا، ثم أعد المحاولة بنفس الكود. لا تحذف بيانات الشركة."
            Case "ACTIVATION_LOCAL_FILE_BUSY"
                Return "السبب: تعذر فتح ملف التفعيل أو حفظه. الحل: أغلق نسخة سيلا المكررة، وتحقق من مساحة القرص وصلاحية المجلد وبرنامج الحماية، ثم أعد المحاولة بنفس الكود. لا تحذف الملفات يدويًا."
            Case "ACTIVATION_CENTER_UNAVAILABLE"
                Return "السبب: لم تكتمل استجابة مركز التفعيل. الحل: تحقق من الاتصال بالمركز وأعد المحاولة بنفس الكود. التفعيل المحفوظ لم يُحذف، وتُستكمل العملية السابقة دون تكرار الاستبدال."
            Case "ACTIVATION_DEVICE_CLOCK"
                Return "السبب: وقت آخر تشغيل محفوظ على الجهاز أحدث من ساعة الجهاز الحالية، وتعذر التأكد من الوقت الصحيح من مركز التفعيل. الحل: تأكد أن تاريخ الجهاز ووقته صحيحان واتصل بالإنترنت، ثم افتح البرنامج؛ يصحح البرنامج الوقت المحفوظ تلقائيًا من المركز. التفعيل المحفوظ لم يُحذف."
            Case "ACTIVATION_CODE_STOPPED"
                Return "السبب: الكود المُدخل موقوف من الإدارة. الحل: اطلب استئناف الكود من المركز أو أدخل كودًا آخر ساريًا. لم يُستبدل التفعيل الحالي بهذا الكود الموقوف."
            Case "ACTIVATION_CODE_INVALID"
                Return "السبب: الكود المُدخل غير صحيح أو حُذف من المركز. الحل: انسخ الكود الساري كما وصلك من سيلا، ثم أعد المحاولة. بيانات الشركة محفوظة."
            Case "ACTIVATION_CENTER_UPDATE_REQUIRED"
                Return "السبب: مركز التفعيل يحتاج ترقية تدعم الاستبدال التلقائي. الحل: تواصل مع سيلا لتحديث المركز، ثم أعد المحاولة بنفس الكود. لا تحذف ملفات التفعيل."
            Case "ACTIVATION_SAVE_PENDING"
                Return "الحالة: قَبِل المركز الكود، وبقي حفظ التفعيل على الجهاز. الحل: أعد المحاولة بنفس الكود لاستكمال العملية. لا تحذف ملفات الشركة. السبب الفني ونوع الخطأ مسجلان أدناه مع مرجع الدعم."
            Case "ACTIVATION_CLEANUP_PENDING"
                Return "الحالة: التفعيل الجديد ساري، وبقي ملف قديم مشغول. يمكنك متابعة العمل. سيُعاد تنظيفه تلقائيًا عند تشغيل البرنامج أو التحقق التالي؛ لا تحذفه يدويًا."
            Case "ACTIVATION_RETRY_REQUIRED"
                Return "الحالة: لم يتأكد اكتمال التفعيل بهذه المحاولة. الحل: افتح الشركة المطلوبة، وأعد المحاولة بنفس الكود الساري. إن استمر التعذر أرسل مرجع الدعم إلى سيلا. بيانات الشركة محفوظة."
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>يحوّل حالة التفعيل إلى استثناء برمز ثابت معروف</summary>
    Friend Shared Function ActivationFailure(status As String, failure As Exception) As Exception
        ' Only the part before the first "|" is used, in upper case. A "DENIED_" prefix (7
        ' characters) is removed for the lookup and added back afterwards. For example,
        ' "denied_expired|x" gives "VELRATO_ACTIVATION_DENIED_EXPIRED". Nothing or an unlisted
        ' status gives "VELRATO_ACTIVATION_UNKNOWN_STATUS" with the prefix dropped.
        Dim normalized = (If(status, String.Empty)).Split("|"c)(0).ToUpperInvariant()
        Dim denied = normalized.StartsWith("DENIED_", StringComparison.Ordinal)
        If denied Then normalized = normalized.Substring(7)
        ' Every listed name, including "OK", becomes part of the code; the DENIED_ prefix survives
        ' only for names in this list.
        Select Case normalized
            Case "OK", "STALE_CONTEXT", "BUSINESS_SELECTION_REQUIRED", "BUSINESS_MISMATCH",
                "SELECT_COMPANY_FIRST", "BUSINESS_NOT_COVERED", "BUSINESS", "EXPIRED",
                "NOT_STARTED", "CODE_BOUND_TO_OTHER_DEVICE", "CODEBOUNDELSEWHERE", "CODE_BOUND_ELSEWHERE",
                "LICENSE_SUSPENDED", "AGREEMENT_SUSPENDED", "DEVICE_SUSPENDED",
                "LICENSE_DISABLED", "CODE_DISABLED", "SUSPENDED", "DEVICE_BLOCKED", "DEACTIVATED", "REVOKED",
                "AGREEMENT", "DEVICE", "CODE_NOT_FOUND", "LICENSENOTFOUND", "INVALID_CODE",
                "CODENOTFOUND", "INVALID_KEY", "TRANSPORTUNAVAILABLE",
                "REPLACEMENT_CENTER_UPDATE_REQUIRED", "REPLACEMENT_NOT_STARTED",
                "REPLACEMENT_ATTEMPT_FAILED", "REPLACEMENT_RETRY_PENDING", "RESET_PENDING"
            Case Else
                normalized = "UNKNOWN_STATUS"
                denied = False
        End Select
        If denied Then normalized = "DENIED_" & normalized
        ' The original failure becomes InnerException, so Capture still walks and logs it, and the
        ' new message fits Capture's Reason pattern.
        Return New InvalidOperationException("VELRATO_ACTIVATION_" & normalized, failure)
    End Function

    ''' <summary>
    ''' Reads the assembly file with sharing that lets other processes write or delete it meanwhile,
    ''' and returns 64 upper-case hex characters with the dashes removed; any failure gives
    ''' "UNAVAILABLE".
    ''' </summary>
    Private Shared Function ComputeModuleFileHash() As String
        Try
            Using stream = File.Open(GetType(VelratoFailureDiagnostics).Assembly.Location,
                    FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Write Or FileShare.Delete)
                Using sha = SHA256.Create()
                    Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", String.Empty)
                End Using
            End Using
        Catch
            Return "UNAVAILABLE"
        End Try
    End Function

    ''' <summary>
    ''' Field-by-field copy of the four properties; Nothing in gives Nothing out.
    ''' </summary>
    Private Shared Function CopyRecord([record] As SilaFailureRecord) As SilaFailureRecord
        If [record] Is Nothing Then Return Nothing
        Return New SilaFailureRecord With {
            .Reference = [record].Reference,
            .Text = [record].Text,
            .FilePath = [record].FilePath,
            .SaveFailure = [record].SaveFailure
        }
    End Function

    ''' <summary>
    ''' Each disallowed character becomes one underscore, then the result is cut to 200 characters.
    ''' Example: "Frm Sales!" gives "Frm_Sales_"; Nothing gives "".
    ''' </summary>
    Private Shared Function SafeIdentifier(value As String) As String
        Dim cleaned = Regex.Replace(If(value, ""), "[^A-Za-z0-9_.+`<>\[\]-]", "_")
        Return cleaned.Substring(0, Math.Min(cleaned.Length, 200))
    End Function

    ''' <summary>
    ''' Order matters: line breaks are flattened so a message stays on one report line, key values
    ''' are masked, paths replaced, and only then is the text cut. Example:
    ''' "Server=db1;Password=abc" becomes "Server=***;Password=***". A regex failure returns ""
    ''' rather than the raw message.
    ''' </summary>
    Private Shared Function SafeMessage(value As String) As String
        Try
            Dim text = If(value, "")
            If text = "" Then Return ""
            text = Regex.Replace(text, "[\r\n\t]+", " ")
            text = Regex.Replace(text, " {2,}", " ")
            ' قيم مفاتيح الاتصال والمفاتيح السرية تُخفى دائمًا.
            text = Regex.Replace(text, "\b(User ID|Data Source|Initial Catalog|Integrated Security|AccountKey|ApiKey|Password|Pwd|UID|User|Server|Address|Database|Token|Secret)\s*=\s*[^;]*",
                Function(m) m.Groups(1).Value & "=***",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            ' مسارات الملفات تُستبدل بعلامة ولا تُكتب.
            text = Regex.Replace(text, "(?:[A-Za-z]:\\|\\\\)[^\s'""<>|;,]+", "<path>", RegexOptions.CultureInvariant)
            ' The 600-character limit is applied after redaction, so it counts the masked text.
            If text.Length > 600 Then text = text.Substring(0, 600)
            Return text
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps at most the 100 newest reports and deletes any older than 30 days; only names with the
    ''' 32-character reference pattern are touched. A single failing delete silently ends the pass.
    ''' </summary>
    Private Shared Sub Prune(folder As String)
        Try
            Dim files = New DirectoryInfo(folder).GetFiles("????????-??????-????????????????????????????????.txt")
            ' Sorted newest first by last write time, so index 100 onward is the overflow.
            Array.Sort(files, Function(a, b) b.LastWriteTimeUtc.CompareTo(a.LastWriteTimeUtc))
            For i = 0 To files.Length - 1
                ' Example: with 120 recent files the 20 oldest go; with 10 files of which 3 are 40
                ' days old, those 3 go.
                If i >= 100 OrElse files(i).LastWriteTimeUtc < DateTime.UtcNow.AddDays(-30) Then files(i).Delete()
            Next
        Catch
        End Try
    End Sub
    End Class
