' Validates and runs one tightly shaped UPDATE or INSERT against a company database, scans recent
' log files for recurring error lines, and dispatches a fixed set of restart recipes. For SQL,
' ExecuteSql calls ValidateChange and then ValidatePreimage, which share Normalize,
' CommonViolation and TablesViolation. It then opens one transaction in which it checks each named
' table in the catalog, captures the preimage SELECT as CSV, runs the change, and commits only
' when the row counts agree and dryRun is "false". ExecuteScanLogs reads the tail of each recent
' log file and groups error lines by a fingerprint in which GUIDs and digit runs become "#". All
' shared state is static regexes and constants, and each call works on its own locals.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaGuardedRemedy
    ' وسيلة التدخل المقيّدة (sql-guarded / recipe / scan-logs).
    '
    ' sql-guarded: تغيير على سجلات البيانات بجملة UPDATE/INSERT محدودة الشكل، تسبقها صورة
    ' قبل الإصلاح (SELECT على الجدول نفسه)، ثم التنفيذ داخل TRANSACTION بحد أقصى 50 صفًا
    ' ومهلة تنفيذ 15 ثانية، ومعاينة بلا حفظ افتراضيًا، مع إعادة الصورة في ملف CSV.
    '
    ' scan-logs: قراءة أسطر الأخطاء في آخر N يومًا في ملفات سجلات سيلا، وتقليل الضوضاء
    ' بتجميع الأنماط المتكررة (تطبيع الأرقام/المعرّفات)، وإصدار خلاصة في ملف.
    '
    ' recipe: وصفة مُعدّة مسبقًا (هذا الإصدار: إعادة تشغيل خدمة/موقع سيلا فقط).

    Public Const SqlKind As String = "sql-guarded"
    Public Const RecipeKind As String = "recipe"
    ''' <summary>
    ''' Caps the declared expectedRows, the number of preimage rows read and the rows a change may
    ''' affect, so all three gates use the same limit.
    ''' </summary>
    Public Const MaximumRows As Integer = 50
    ''' <summary>
    ''' Compared with the text after Normalize, so it counts characters after trimming and after one
    ''' trailing semicolon is removed.
    ''' </summary>
    Private Const MaximumSqlLength As Integer = 4000
    ''' <summary>
    ''' Compared with StringBuilder.Length, which counts characters. The check runs after each row
    ''' is appended, so the CSV can go past the limit by one row.
    ''' </summary>
    Private Const MaximumPreimageBytes As Integer = 2 * 1024 * 1024
    Public Const ScanLogsKind As String = "scan-logs"

    ' --- التحقق ---
    ' كلمات محظورة تامّة الحدود، تغطّي DDL والتنفيذ والربط البعيد وتضمين الملفات.
    Private Shared ReadOnly ForbiddenWords As New Regex(
    "\b(DELETE|TRUNCATE|DROP|ALTER|CREATE|EXEC|EXECUTE|MERGE|GRANT|DENY|REVOKE|" &
    "BACKUP|RESTORE|SHUTDOWN|DBCC|KILL|OPENROWSET|OPENQUERY|OPENDATASOURCE|" &
    "OPENXML|BULK|RECONFIGURE|WAITFOR|USE|GO|DECLARE|INTO\s+#|" &
    "SELECT\s+.*\bINTO\b)\b|\bxp_\w+|\bsp_\w+|@@|::",
    RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(200))

    ' الحراسة الجوهرية: لا رقابة ولا PII ولا نظام ولا أي سجل مالي أو مهمّ يكتب إليه تقنيًا.
    Private Shared ReadOnly ForbiddenTable As New Regex(
    "^(TblQaid|TblEsal|TblFatora|TblTree|TblUser|TblPermission|TblProgSetting|" &
    "TblStoreItem|TblShift|TblSalary|TblKhazna|TblBank|TblLicen|TblActivation|" &
    "TblCompany|TblBranch|TblPeriod|TblSecurity|TblGroupAndSheet|TblSheet|" &
    "TblMedical|TblLab|TblSick|TblEwa|TblPres|TblAlamalyat|TblDoctor|" &
    "TblEncounter|TblNurs|TblPatient|TblAdmission)|Invoice|Posting|Permission|" &
    "Role|Security",
    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(200))

    ' جملة التغيير: UPDATE على جدول واحد بشرط WHERE، أو INSERT ... VALUES فقط.
    Private Shared ReadOnly UpdateShape As New Regex(
    "\AUPDATE\s+(?<t>(?:\[?dbo\]?\.)?\[?[A-Za-z_][A-Za-z0-9_]*\]?)\s+SET\s+.+?" &
    "\s+WHERE\s+.+\z",
    RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(200))
    ''' <summary>
    ''' The pattern requires a parenthesised column list and text that ends with a closing
    ''' parenthesis after VALUES. An INSERT fed by a SELECT has no VALUES and fails the shape. Group
    ''' t allows an optional dbo prefix, with or without brackets.
    ''' </summary>
    Private Shared ReadOnly InsertShape As New Regex(
    "\AINSERT\s+(?:INTO\s+)?(?<t>(?:\[?dbo\]?\.)?\[?[A-Za-z_][A-Za-z0-9_]*\]?)" &
    "\s*\(.+?\)\s*VALUES\s*\(.+\)\z",
    RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(200))

    ' صورة قبل الإصلاح: SELECT على جدول واحد.
    Private Shared ReadOnly SelectShape As New Regex(
    "\ASELECT\s+(TOP\s*\(?\s*\d{1,3}\s*\)?\s+)?.+?\s+FROM\s+" &
    "(?<t>(?:\[?dbo\]?\.)?\[?[A-Za-z_][A-Za-z0-9_]*\]?)(\s+.*)?\z",
    RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(200))
    ''' <summary>
    ''' Captures every name after FROM, JOIN, INTO or UPDATE into the repeated group t, including
    ''' comma-separated followers with an optional alias. For "FROM a x, dbo.b" the captures are "a"
    ''' and "dbo.b". Multi-part names are accepted here so that TablesViolation can refuse a schema
    ''' other than dbo.
    ''' </summary>
    Private Shared ReadOnly OtherTables As New Regex(
    "\b(?:FROM|JOIN|INTO|UPDATE)\s+(?<t>(?:\[?\w+\]?\.)*\[?[A-Za-z_][A-Za-z0-9_]*\]?)" &
    "(?:(?:\s+(?:AS\s+)?\[?\w+\]?)?\s*,\s*(?<t>(?:\[?\w+\]?\.)*\[?[A-Za-z_][A-Za-z0-9_]*\]?))*",
    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(200))

    ' --- scan-logs ---
    ' سطر يُعدّ خطأً: يضمّ إحدى كلمات الخطأ في أي موضع منه.
    Private Shared ReadOnly ErrorLine As New Regex(
    "(Exception|Error|خطأ|فشل|تعذر|Failed|Timeout|Deadlock|Violation|Unhandled)",
    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(100))
    ' أرقام/معرّفات — تُطبَّع لتجميع الأنماط المتكررة.
    Private Shared ReadOnly Volatile As New Regex(
    "[0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12}|\d+",
    RegexOptions.CultureInvariant,
    TimeSpan.FromMilliseconds(100))
    ' ختم زمني بادئ السطر.
    Private Shared ReadOnly LineStamp As New Regex(
    "\A\s*\[?\d{4}-\d{2}-\d{2}[ T]\d{2}:\d{2}(:\d{2})?",
    RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(100))

    ''' <summary>
    ''' Private constructor, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يتحقّق من جملة التغيير. تعيد رمز الرفض، أو فارغًا إن سُمح.
    ''' </summary>
    Public Shared Function ValidateChange(sqlText As String) As String
        ' Normalize returns Nothing for null or whitespace input and strips one trailing
        ' semicolon, so "UPDATE ...;" is still accepted.
        Dim clean As String = Normalize(sqlText)
        If clean Is Nothing Then Return "REMEDY_SQL_REQUIRED"

        ' Length, statement separators, comments, quoting and forbidden words are checked before
        ' the shape, so any text carrying these is refused whatever its form.
        Dim common As String = CommonViolation(clean)
        If common IsNot Nothing Then Return common

        ' Both shape patterns are anchored with \A and \z, so the whole text must be a single
        ' statement. UpdateShape requires a WHERE clause after SET, so an UPDATE without WHERE
        ' falls through to InsertShape and is refused.
        Dim shape = UpdateShape.Match(clean)
        If Not shape.Success Then shape = InsertShape.Match(clean)
        If Not shape.Success Then Return "REMEDY_SHAPE_REFUSED"

        ' Checks every table the text mentions, not only the target, so a subquery in the WHERE
        ' clause is bound by the same table rules.
        Dim tableError As String = TablesViolation(clean)
        If tableError IsNot Nothing Then Return tableError

        ' UPDATE ... FROM/JOIN مرفوض؛ تُستبعد السلاسل النصية قبل الفحص.
        Dim flat As String = Regex.Replace(clean, "N?'(?:[^']|'')*'", "0",
            RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200))
        ' With literals reduced to 0, "UPDATE T SET a = 'from x' WHERE id = 1" passes, but "WHERE
        ' id IN (SELECT id FROM U)" is refused because FROM remains. INSERT statements skip this
        ' check.
        If clean.StartsWith("UPDATE", StringComparison.OrdinalIgnoreCase) AndAlso
           Regex.IsMatch(flat, "\b(FROM|JOIN)\b", RegexOptions.IgnoreCase Or
                         RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200)) Then
            Return "REMEDY_UPDATE_FROM_REFUSED"
        End If

        ' Nothing means accepted, and callers test the result with Is Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' يتحقّق من صورة قبل الإصلاح: SELECT صارم بالفحوص نفسها، وجدوله هو جدول جملة
    ''' التغيير. تعيد رمز الرفض، أو فارغًا إن سُمح.
    ''' </summary>
    Public Shared Function ValidatePreimage(sqlText As String, changeSql As String) As String
        ' Runs the same normalize-then-common-checks order as ValidateChange, so a preimage faces
        ' every rule the change faces.
        Dim clean As String = Normalize(sqlText)
        If clean Is Nothing Then Return "REMEDY_PREIMAGE_REQUIRED"
        Dim common As String = CommonViolation(clean)
        If common IsNot Nothing Then Return common

        ' SelectShape allows an optional TOP of up to three digits, with or without parentheses.
        ' Group t is the first name after FROM, and anything after it is free text still subject
        ' to TablesViolation.
        Dim shape = SelectShape.Match(clean)
        If Not shape.Success Then Return "REMEDY_PREIMAGE_SHAPE_REFUSED"

        Dim tableError As String = TablesViolation(clean)
        If tableError IsNot Nothing Then Return tableError

        ' The change text is normalized and matched again only to find its target table. When
        ' changeSql is null or blank, changeShape stays Nothing and the mismatch code is returned.
        Dim changeClean As String = Normalize(changeSql)
        Dim changeShape = If(changeClean Is Nothing, Nothing, UpdateShape.Match(changeClean))
        If changeShape Is Nothing OrElse Not changeShape.Success Then
            changeShape = If(changeClean Is Nothing, Nothing, InsertShape.Match(changeClean))
        End If
        ' Both sides go through TableName, which drops brackets and any schema part, so
        ' "[dbo].[TblX]" and "tblx" count as the same table.
        If changeShape Is Nothing OrElse Not changeShape.Success OrElse
           Not String.Equals(TableName(changeShape.Groups("t").Value),
                         TableName(shape.Groups("t").Value),
                         StringComparison.OrdinalIgnoreCase) Then
            Return "REMEDY_PREIMAGE_TABLE_MISMATCH"
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Only one trailing semicolon is removed, so "x;;" keeps one, and CommonViolation then refuses
    ''' it.
    ''' </summary>
    Private Shared Function Normalize(sqlText As String) As String
        If String.IsNullOrWhiteSpace(sqlText) Then Return Nothing
        Dim value As String = sqlText.Trim()
        If value.EndsWith(";", StringComparison.Ordinal) Then
            value = value.Substring(0, value.Length - 1).TrimEnd()
        End If
        Return value
    End Function

    ''' <summary>
    ''' Semicolons and comment markers are tested on the raw text, so a string literal holding ";"
    ''' or "--" is refused as well.
    ''' </summary>
    Private Shared Function CommonViolation(text As String) As String
        If text.Length > MaximumSqlLength Then Return "REMEDY_SQL_TOO_LONG"
        If text.Contains(";") Then Return "REMEDY_MULTIPLE_STATEMENTS"
        If text.Contains("--") OrElse text.Contains("/*") OrElse text.Contains("*/") _
            Then Return "REMEDY_COMMENTS_REFUSED"

        ' إزالة السلاسل أولاً؛ أي علامة ' متبقية تعني سلسلة غير مغلقة فتُرفض.
        Dim flat As String = Regex.Replace(text, "N?'(?:[^']|'')*'", "0",
            RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200))
        ' Each closed literal, including doubled quotes, becomes 0. "SET a = 'it''s'" flattens to
        ' "SET a = 0", while "SET a = 'x" leaves a quote and is refused.
        If flat.Contains("'") Then Return "REMEDY_QUOTES_UNBALANCED"
        ' Double quotes outside literals would let a quoted identifier slip past the bare-name
        ' patterns, so they are refused.
        If flat.Contains("""") Then Return "REMEDY_QUOTED_IDENTIFIER_REFUSED"

        ' Runs on the flattened text, so a forbidden word inside a string literal, such as 'DROP',
        ' does not cause a refusal.
        If ForbiddenWords.IsMatch(flat) Then Return "REMEDY_FORBIDDEN_WORD"

        Return Nothing
    End Function

    ''' <summary>
    ''' Literals are flattened first, so words in string values are not read as table references.
    ''' </summary>
    Private Shared Function TablesViolation(text As String) As String
        Dim flat As String = Regex.Replace(text, "N?'(?:[^']|'')*'", "0",
            RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200))
        For Each target As Capture In OtherTables.Matches(flat).Cast(Of Match)() _
            .SelectMany(Function(m) m.Groups("t").Captures.Cast(Of Capture)())
            ' Brackets are removed before the split, so "[dbo].[T]" becomes the parts "dbo" and
            ' "T".
            Dim parts As String() =
                target.Value.Replace("[", "").Replace("]", "").Split("."c)
            ' "T" and "dbo.T" pass. "x.T" is refused for its schema, and "db.dbo.T" is refused for
            ' having three parts.
            If parts.Length > 2 OrElse
               (parts.Length = 2 AndAlso Not String.Equals(parts(0), "dbo",
                                                           StringComparison.OrdinalIgnoreCase)) Then
                Return "REMEDY_SCHEMA_REFUSED"
            End If
            Dim tableName As String = parts(parts.Length - 1)
            ' This is a prefix test, so any name starting with "sys", such as "SystemLog", is
            ' refused too.
            If tableName.StartsWith("sys", StringComparison.OrdinalIgnoreCase) _
               OrElse tableName.StartsWith("INFORMATION_SCHEMA",
                                           StringComparison.OrdinalIgnoreCase) Then
                Return "REMEDY_SYSTEM_TABLE_REFUSED"
            End If
            ' The ^ anchors only the first parenthesised group. Invoice, Posting, Permission, Role
            ' and Security match anywhere in the name, so "CustomerRoles" is refused. The refusal
            ' code carries the table name.
            If ForbiddenTable.IsMatch(tableName) Then Return "REMEDY_PROTECTED_TABLE:" & tableName
            ' Names beginning with View, vw or syn are refused by name alone. The catalog check in
            ' ExecuteSql then refuses anything that is not a dbo user table.
            If Regex.IsMatch(tableName, "\A(View|vw|syn)", RegexOptions.IgnoreCase Or
                                RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(100)) Then
                Return "REMEDY_TARGET_NOT_TABLE"
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the bare names in first-seen order, without duplicates regardless of case.
    ''' ExecuteSql feeds them to the catalog and trigger check.
    ''' </summary>
    Private Shared Function TableNames(text As String) As List(Of String)
        Dim flat As String = Regex.Replace(text, "N?'(?:[^']|'')*'", "0",
            RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200))
        Dim result As New List(Of String)
        For Each target As Capture In OtherTables.Matches(flat).Cast(Of Match)() _
            .SelectMany(Function(m) m.Groups("t").Captures.Cast(Of Capture)())
            Dim tableName As String = SilaGuardedRemedy.TableName(target.Value)
            If Not result.Contains(tableName, StringComparer.OrdinalIgnoreCase) Then
                result.Add(tableName)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Keeps only the last dot-separated part, so "a.b.c" yields "c" and a name without a dot is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function TableName(raw As String) As String
        Dim parts As String() = raw.Replace("[", "").Replace("]", "").Split("."c)
        Return parts(parts.Length - 1)
    End Function

    ''' <summary>
    ''' Reads the "sql", "preimage", "expectedRows", "dryRun" and "database" payload values. A
    ''' refusal before the connection opens means nothing ran. After that, every step runs in one
    ''' transaction that is rolled back on any refusal or error.
    ''' </summary>
    Public Shared Function ExecuteSql(context As ZaldaTorCommandHostContext,
                               payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        Dim sql As String = payload.StringValue("sql")
        Dim preimageSql As String = payload.StringValue("preimage")
        ' The preimage is validated only after the change passes, so the first refusal code wins.
        Dim refusal As String = ValidateChange(sql)
        If refusal Is Nothing Then refusal = ValidatePreimage(preimageSql, sql)
        If refusal IsNot Nothing Then
            Return ZaldaTorCommandResult.Failure(refusal,
                "رُفض الإصلاح قبل أي تنفيذ؛ لم يتغير شيء.")
        End If

        Dim expectedRows As Integer
        ' NumberStyles.None accepts digits only, so "+5", " 5" and "5.0" all fail. Together with
        ' the range test, only 1 to MaximumRows is accepted.
        If Not Integer.TryParse(payload.StringValue("expectedRows"),
                                Globalization.NumberStyles.None,
                                Globalization.CultureInfo.InvariantCulture, expectedRows) _
           OrElse expectedRows < 1 OrElse expectedRows > MaximumRows Then
            Return ZaldaTorCommandResult.Failure("REMEDY_EXPECTED_ROWS_REQUIRED",
                "يلزم عدد صفوف متوقع من 1 إلى " &
                MaximumRows.ToString(Globalization.CultureInfo.InvariantCulture) & ".")
        End If

        ' Dry run is the default. Only a dryRun value of "false", in any case, lets the change
        ' commit.
        Dim dryRun As Boolean = Not String.Equals(payload.StringValue("dryRun"), "false",
                                                StringComparison.OrdinalIgnoreCase)
        ' A Nothing connection string ends the call before any database work.
        Dim connection As String = context.ResolveCompanyConnection(
            payload.StringValue("database"))
        If connection Is Nothing Then
            Return ZaldaTorCommandResult.Failure("NO_COMPANY_CONNECTION", Nothing)
        End If

        Dim preimage As New StringBuilder()
        Dim preimageRows As Integer = 0
        ' -1 marks that the change has not run yet.
        Dim affected As Integer = -1
        Dim committed As Boolean = False

        Try
            Using cn As New SqlConnection(connection)
                cn.Open()
                ' The catalog checks, preimage read and change all share this transaction and
                ' connection, so the preimage reflects what the change will act on.
                Using tx As SqlTransaction = cn.BeginTransaction(Data.IsolationLevel.ReadCommitted)
                    ' Any exception inside the transaction is rolled back here and rethrown to the
                    ' outer catches, which turn it into a failure result.
                    Try
                        ' فحص الأهداف: لا تنفيذ على ما ليس جدولًا عاديًا أو على جدول عليه
                        ' إجراء تلقائي (trigger) قد يغيّر جداول أخرى.
                        For Each targetTable As String In TableNames(Normalize(sql)) _
                            .Concat(TableNames(Normalize(preimageSql))) _
                            .Distinct(StringComparer.OrdinalIgnoreCase)
                            ' Returns 0 when the name is not a user table in dbo (a view, synonym
                            ' or missing object), 2 when it has an enabled trigger, and 1
                            ' otherwise. The name is passed as a parameter and wrapped with
                            ' QUOTENAME, so it is never concatenated into the SQL.
                            Using checkCommand As New SqlCommand(
                                "SELECT CASE WHEN OBJECT_ID(N'dbo.' + QUOTENAME(@n), N'U') IS NULL " &
                                "THEN 0 WHEN EXISTS(SELECT 1 FROM sys.triggers WHERE " &
                                "parent_id = OBJECT_ID(N'dbo.' + QUOTENAME(@n), N'U') AND " &
                                "is_disabled = 0) THEN 2 ELSE 1 END", cn, tx)
                                checkCommand.CommandTimeout = 15
                                checkCommand.Parameters.AddWithValue("@n", targetTable)
                                ' A result of 1 matches no Case, so the loop moves on to the next
                                ' table.
                                Select Case Convert.ToInt32(checkCommand.ExecuteScalar(),
                                            Globalization.CultureInfo.InvariantCulture)
                                    Case 0
                                        tx.Rollback()
                                        Return ZaldaTorCommandResult.Failure(
                                            "REMEDY_TARGET_NOT_TABLE",
                                            "رُفض الإصلاح: «" & targetTable &
                                            "» ليس جدولًا عاديًا؛ لم يتغير شيء.")
                                    Case 2
                                        tx.Rollback()
                                        Return ZaldaTorCommandResult.Failure(
                                            "REMEDY_TARGET_HAS_TRIGGER",
                                            "رُفض الإصلاح: على الجدول «" & targetTable &
                                            "» إجراء تلقائي (trigger) قد يغيّر جداول " &
                                            "أخرى؛ لم يتغير شيء.")
                                End Select
                            End Using
                        Next

                        ' التقط الصورة الحالية قبل أي تغيير.
                        Using previewCommand As New SqlCommand(Normalize(preimageSql), cn, tx)
                            previewCommand.CommandTimeout = 15
                            ' The header row is written from the column names even when the SELECT
                            ' returns no rows.
                            Using previewReader As SqlDataReader = previewCommand.ExecuteReader()
                                Dim names As New List(Of String)()
                                For i As Integer = 0 To previewReader.FieldCount - 1
                                    names.Add(previewReader.GetName(i))
                                Next
                                preimage.AppendLine(String.Join(",", names))
                                While previewReader.Read()
                                    ' The counter rises before the limit test. On a 51st row,
                                    ' preimageRows becomes 51 and reading stops, so an UPDATE
                                    ' would then fail the preimage-count comparison.
                                    preimageRows += 1
                                    If preimageRows > MaximumRows Then Exit While
                                    Dim values As New List(Of String)()
                                    For i As Integer = 0 To previewReader.FieldCount - 1
                                        ' Commas become the Arabic comma and line breaks become a
                                        ' space, so each row stays on one line with the
                                        ' header's column count. No CSV quoting is used.
                                        values.Add(If(previewReader.IsDBNull(i), "NULL",
                                                   Convert.ToString(previewReader.GetValue(i),
                                                       Globalization.CultureInfo.InvariantCulture) _
                                                       .Replace(",", "،").Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")))
                                    Next
                                    ' Each row is appended before the size test, so the last row
                                    ' read is always included.
                                    preimage.AppendLine(String.Join(",", values))
                                    If preimage.Length > MaximumPreimageBytes Then Exit While
                                End While
                            End Using
                        End Using

                        ' ثم جملة التغيير نفسها داخل المعاملة والمهلة.
                        Using changeCommand As New SqlCommand(Normalize(sql), cn, tx)
                            changeCommand.CommandTimeout = 15
                            ' ExecuteNonQuery returns the rows affected, which drives the count
                            ' gate below.
                            affected = changeCommand.ExecuteNonQuery()
                        End Using

                        ' بوّابة العدد: أي انحراف عمّا صرّحت به الخطة يُتراجع عنه.
                        If affected <> expectedRows OrElse affected > MaximumRows OrElse
                           (preimageRows > 0 AndAlso UpdateShape.IsMatch(Normalize(sql)) AndAlso
                            preimageRows <> affected) Then
                            ' Reached when affected differs from expectedRows or exceeds
                            ' MaximumRows, or when an UPDATE with a non-empty preimage affects a
                            ' different number of rows than the preimage returned. For example,
                            ' expectedRows 3 with affected 4 rolls back. INSERT and an empty
                            ' preimage skip the preimage comparison.
                            tx.Rollback()
                            Dim mismatched = ZaldaTorCommandResult.Failure(
                                "REMEDY_ROWS_MISMATCH",
                                "تراجعت عن الإصلاح: الصفوف المتأثرة " &
                                affected.ToString(Globalization.CultureInfo.InvariantCulture) &
                                " والمتوقع " & expectedRows.ToString(Globalization.CultureInfo.InvariantCulture) &
                                " والصورة " & preimageRows.ToString(Globalization.CultureInfo.InvariantCulture) &
                                ".")
                            ' The CSV is attached even on a mismatch, so the caller can compare
                            ' the captured rows with the counts in the message. UTF8Encoding(True)
                            ' writes a byte-order mark.
                            mismatched.Files.Add(New ZaldaTorResultFile() With {
                                .FileName = "صورة-قبل-الإصلاح.csv",
                                .Content = New UTF8Encoding(True).GetBytes(preimage.ToString())})
                            Return mismatched
                        End If

                        ' A dry run rolls back only after every gate has passed, so a preview
                        ' reports the real rowsAffected without keeping the change.
                        If dryRun Then
                            tx.Rollback()
                        Else
                            tx.Commit()
                            committed = True
                        End If
                    Catch
                        ' Rollback can itself fail, for example on a broken connection. That error
                        ' is swallowed so the original exception is the one rethrown.
                        Try
                            tx.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch sqlError As SqlException
            ' Only the SQL error number is reported, not the message text.
            Return ZaldaTorCommandResult.Failure("SQL_FAILED",
                "SQL " & sqlError.Number.ToString(Globalization.CultureInfo.InvariantCulture) &
                "؛ لم يتغير شيء.")
        Catch ex As Exception
            ' Any other exception reports only its type name.
            Return ZaldaTorCommandResult.Failure("SQL_FAILED", ex.GetType().Name)
        End Try

        ' committed is true only after Commit. A dry run reports ok true with committed false.
        Dim success As New ZaldaTorCommandResult() With {
            .Succeeded = True,
            .ResultJson = New ZaldaTorCommandJson.Builder() _
            .Add("kind", SqlKind).Add("ok", True).Add("dryRun", dryRun) _
            .Add("committed", committed).Add("rowsAffected", affected) _
            .Add("preimageRows", preimageRows).ToJson()
        }
        success.Files.Add(New ZaldaTorResultFile() With {
            .FileName = "صورة-قبل-الإصلاح.csv",
            .Content = New UTF8Encoding(True).GetBytes(preimage.ToString())})
        Return success
    End Function

    Public Shared Function ExecuteScanLogs(context As ZaldaTorCommandHostContext,
                                    payload As ZaldaTorCommandPayload) _
                                    As ZaldaTorCommandResult
        ' يمسح آخر N يومًا (افتراضي 14) في ملفات سجلات سيلا ويجمّع الأسطر التي فيها خطأ.
        ' تقليل الضوضاء: تطبيع المعرّفات/الأرقام ثم التجميع ببصمة الخطأ؛ أعلى 150 بصمة
        ' بترتيب الحداثة ثم التكرار؛ يُقرأ من كل ملف آخر 5MB على الأكثر.
        Dim days As Integer = Math.Max(1, Math.Min(30, payload.IntValue("days", 14)))
        ' days is clamped to 1..30, so 90 becomes 30 and 0 becomes 1. since is in local time, like
        ' FileInfo.LastWriteTime, which it is compared against.
        Dim since As DateTime = DateTime.Now.AddDays(-days)
        ' The roots are the user log roots, the service log root and a Logs folder under the
        ' application root. They are deduplicated case-insensitively before scanning.
        Dim roots As New List(Of String)(context.UserLogRoots)
        If Not String.IsNullOrWhiteSpace(context.ServiceLogRoot) Then
            roots.Add(context.ServiceLogRoot)
        End If
        If Not String.IsNullOrWhiteSpace(context.ApplicationRoot) Then
            roots.Add(IO.Path.Combine(context.ApplicationRoot, "Logs"))
        End If

        Dim files As New List(Of IO.FileInfo)()
        For Each root In roots.Distinct(StringComparer.OrdinalIgnoreCase)
            ' An error while enumerating a root skips the rest of that root. Files already added
            ' from it stay in the list.
            Try
                If String.IsNullOrWhiteSpace(root) OrElse Not IO.Directory.Exists(root) Then
                    Continue For
                End If
                For Each pattern In {"*.txt", "*.log"}
                    For Each f In New IO.DirectoryInfo(root).EnumerateFiles(pattern, IO.SearchOption.AllDirectories)
                        ' Subfolders are searched, and a file qualifies by its last write time,
                        ' not by the dates inside it.
                        If f.LastWriteTime >= since Then files.Add(f)
                    Next
                Next
            Catch
            End Try
        Next
        ' ملفات سجلات إضافية يحددها السياق صراحةً.
        For Each extraLog In context.ExtraLogFiles
            Try
                ' Extra log files are added without the age filter.
                If IO.File.Exists(extraLog) Then files.Add(New IO.FileInfo(extraLog))
            Catch
            End Try
        Next
        ' Duplicate paths collapse to one entry, and only the 300 most recently written files are
        ' kept.
        Dim selected As List(Of IO.FileInfo) =
        files.GroupBy(Function(f) f.FullName, StringComparer.OrdinalIgnoreCase) _
       .Select(Function(g) g.First()) _
       .OrderByDescending(Function(f) f.LastWriteTime).Take(300).ToList()

        ' مسح + تجميع بصمات.
        Dim signatures As New Dictionary(Of String, LogSignature)(StringComparer.Ordinal)
        Dim totalBytes As Long = 0
        Dim filesRead As Integer = 0
        For Each f In selected
            ' The 60 MB budget is checked before each file, so the file that crosses it is still
            ' read in full.
            If totalBytes > 60 * 1024 * 1024 Then Exit For
            Try
                ' Sharing ReadWrite and Delete lets the scan open files that a running process
                ' still has open for writing.
                Using stream = New IO.FileStream(f.FullName, IO.FileMode.Open, IO.FileAccess.Read,
                    IO.FileShare.ReadWrite Or IO.FileShare.Delete)
                    Dim readSpan As Long = Math.Min(CLng(stream.Length), CLng(5 * 1024 * 1024))
                    ' Seeking to the last 5 MB can start mid-line or mid-character, so the first
                    ' line read from a large file may be a fragment.
                    stream.Position = stream.Length - readSpan
                    totalBytes += readSpan
                    filesRead += 1
                    ' The byte-order mark is detected only at the read position, so a tail read of
                    ' a large file falls back to UTF-8.
                    Using reader As New IO.StreamReader(stream, System.Text.Encoding.UTF8, True)
                        Dim current As LogSignature = Nothing
                        Dim currentLine As Integer = 0
                        Dim text As String = reader.ReadLine()
                        While text IsNot Nothing
                            ' After a new signature is created, up to three following lines are
                            ' appended to its sample, each trimmed to 250 characters, while the
                            ' sample stays under 900 characters. A following error line is both
                            ' appended and counted on its own.
                            If current IsNot Nothing AndAlso currentLine < 3 AndAlso current.Sample.Length < 900 Then
                                current.Sample &= vbLf & "  " & text.Trim().Substring(0, Math.Min(250, text.Trim().Length))
                                currentLine += 1
                            End If
                            If text.Length > 0 AndAlso ErrorLine.IsMatch(text) Then
                                Dim piece As String = text.Trim()
                                If piece.Length > 300 Then piece = piece.Substring(0, 300)
                                ' A GUID is tried before digit runs at each position, so it
                                ' collapses to a single "#". "Timeout 30 on order 1234" becomes
                                ' "Timeout # on order #".
                                Dim key As String = Volatile.Replace(piece, "#")
                                Dim existing As LogSignature = Nothing
                                ' Once 2000 signatures exist, new patterns are not recorded or
                                ' counted, while lines matching known keys still are.
                                If Not signatures.TryGetValue(key, existing) Then
                                    existing = Nothing
                                    If signatures.Count < 2000 Then
                                        existing = New LogSignature() With {.FirstSeen = f.LastWriteTime, .Sample = piece}
                                        signatures(key) = existing
                                        current = existing
                                        currentLine = 0
                                    End If
                                Else
                                    ' A repeat of a known key ends context collection, so only a
                                    ' signature's first occurrence gathers context lines.
                                    current = Nothing
                                End If
                                If existing IsNot Nothing Then
                                    existing.Count += 1
                                    existing.Files.Add(f.Name)
                                    ' A leading timestamp, with its opening bracket removed and T
                                    ' replaced by a space, takes precedence. Otherwise the file's
                                    ' last write time stands in.
                                    Dim stamp As DateTime = f.LastWriteTime
                                    Dim stampMatch = LineStamp.Match(text)
                                    If stampMatch.Success Then
                                        Dim parsedStamp As DateTime
                                        If DateTime.TryParse(stampMatch.Value.Trim().TrimStart("["c).Replace("T", " "), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedStamp) Then
                                            stamp = parsedStamp
                                        End If
                                    End If
                                    ' A new signature starts with the file time as FirstSeen. The
                                    ' first hit resets both bounds to its own stamp, so later hits
                                    ' only widen the range.
                                    If existing.Count = 1 Then
                                        existing.FirstSeen = stamp : existing.LastSeen = stamp
                                    End If
                                    If stamp > existing.LastSeen Then existing.LastSeen = stamp
                                    If stamp < existing.FirstSeen Then existing.FirstSeen = stamp
                                End If
                            End If
                            text = reader.ReadLine()
                        End While
                    End Using
                End Using
            Catch
            End Try
        Next

        ' The most recently seen signatures come first, ties are broken by count, and at most 150
        ' are written.
        Dim ordered As List(Of LogSignature) =
            signatures.Values.OrderByDescending(Function(s) s.LastSeen) _
                            .ThenByDescending(Function(s) s.Count).Take(150).ToList()

        Dim summary As New StringBuilder()
        ' The header counts every signature found, even when only the first 150 are listed.
        summary.AppendLine("خلاصة أخطاء سجلات سيلا — آخر " & days.ToString(Globalization.CultureInfo.InvariantCulture) &
                           " يومًا؛ ملفات: " & filesRead.ToString(Globalization.CultureInfo.InvariantCulture) &
                           "؛ بصمات: " & signatures.Count.ToString(Globalization.CultureInfo.InvariantCulture))
        For Each s In ordered
            summary.AppendLine()
            ' Each entry shows the count, first day, last date and time, and up to three file
            ' names in the set's enumeration order.
            summary.AppendLine("[" & s.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " مرة] " &
                               s.FirstSeen.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) &
                               " .. " &
                               s.LastSeen.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) &
                               " | " & String.Join(", ", s.Files.Take(3)))
            summary.AppendLine(s.Sample)
        Next
        Dim summaryText As String = summary.ToString()
        ' Only the JSON copy is cut to 60000 characters, while the attached file carries the full
        ' summary.
        Dim fileContent As String = If(summaryText.Length > 60000,
                                   summaryText.Substring(0, 60000), summaryText)

        Dim result As New ZaldaTorCommandResult() With {
            .Succeeded = True,
            .ResultJson = New ZaldaTorCommandJson.Builder() _
                .Add("kind", ScanLogsKind).Add("ok", True).Add("days", days).Add("files", filesRead) _
                .Add("signatures", signatures.Count) _
                .Add("summary", fileContent).ToJson()
        }
        result.Files.Add(New ZaldaTorResultFile() With {
            .FileName = "خلاصة-أخطاء-السجلات.txt",
            .Content = New UTF8Encoding(True).GetBytes(summaryText)})
        Return result
    End Function

    ''' <summary>
    ''' الوصفات المُعدّة العلاجية المسموحة.
    ''' </summary>
    Public Shared ReadOnly Property RecipeIds As String()
        Get
            ' Must list the same ids as the Case labels in ExecuteRecipe. Adding a recipe means
            ' changing both.
            Return New String() {"restart-sila-service", "restart-sila-web"}
        End Get
    End Property

    Public Shared Function ExecuteRecipe(context As ZaldaTorCommandHostContext,
                                  payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        ' A missing id becomes an empty string, and matching ignores surrounding spaces and case.
        Select Case If(payload.StringValue("id"), "").Trim().ToLowerInvariant()
            Case "restart-sila-service"
                ' A new payload with a fixed service name is built, so nothing from the caller's
                ' payload except id reaches the restart.
                Return ZaldaTorCommandExecutorCore.ExecuteRestartService(context,
                    ZaldaTorCommandPayload.Parse("{""service"":""SilaService""}"))
            Case "restart-sila-web"
                Return ZaldaTorCommandExecutorCore.ExecuteRestartService(context,
                    ZaldaTorCommandPayload.Parse("{""service"":""SilaWebApi""}"))
            Case Else
                Return ZaldaTorCommandResult.Failure("RECIPE_UNKNOWN",
                    "هذه الوصفة غير موجودة في هذا الإصدار.")
        End Select
    End Function

    ' بصمة خطأ مجمّعة — تقليل الضوضاء لأخطاء متكررة.
    Private NotInheritable Class LogSignature
        ''' <summary>
        ''' Counts every matching line, including the first.
        ''' </summary>
        Public Count As Integer
        ''' <summary>
        ''' Bounds come from the parsed line stamps, or from the file time when a line has none.
        ''' </summary>
        Public FirstSeen, LastSeen As DateTime
        ''' <summary>
        ''' Holds the first occurrence, trimmed to 300 characters, plus up to three context lines.
        ''' </summary>
        Public Sample As String = ""
        ''' <summary>
        ''' A set that ignores case, so each file name is listed once however many times the pattern
        ''' occurs in it.
        ''' </summary>
        Public Files As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    End Class
End Class
