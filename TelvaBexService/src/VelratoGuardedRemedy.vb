' Checks a single INSERT or UPDATE against layered text rules, then runs it in one transaction on
' a company database and returns a CSV of the rows read just before it. It also builds a local
' summary of recurring error lines from log files, and maps a fixed list of recipe ids to service
' restarts. ExecuteSql calls ValidateChange and then ValidatePreimage. Both share Normalize,
' CommonViolation and TablesViolation, so both statements meet the same text rules before any
' connection opens. Every class-level field is a constant or a compiled regex, so calls share no
' mutable state.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' الإصلاح الذكي المضبوط: ينفّذ أمر sql-guarded (قاعدة عملاء) بمعاملة
''' ذرّية، مع ثلاثة حواجز غير قابلة للتجاوز:
''' 1) بوابة البنية: تغيير واحد فقط (INSERT/UPDATE) على جدول عادي داخل
'''    dbo، بلا FROM/JOIN في UPDATE، بلا تعليقات أو اقتباسات
'''    معلّمة أو كلمات خطرة؛
''' 2) صورة قبل التغيير: SELECT للصفوف التي ستتغيّر داخل نفس المعاملة
'''    وتُعاد ملف CSV مع العملية؛
''' 3) التزام ذرّي واحد (commit) بعد مطابقة عدد الصفوف مع المتوقع؛ أي خلل
'''    → rollback والصفر تغيّر.
''' (dryRun يفعل كل ذلك ثم rollback فيصير سلوك الاختبار = التنفيذ.)
''' ScanLogs: خلاصة محلية للأخطاء المتكررة من سجلات الخدمة والتطبيق
''' ومجلدات سجلات المستخدم والملفات الإضافية — بلا خادم ولا اتصال.
''' </summary>
Public NotInheritable Class VelratoGuardedRemedy

    ''' <summary>
    ''' Written as the "kind" value of the success JSON from ExecuteSql.
    ''' </summary>
    Public Const SqlKind As String = "sql-guarded"
    Public Const RecipeKind As String = "recipe"
    ''' <summary>
    ''' Used three ways: as the upper bound for expectedRows, as the ceiling on rows the change may
    ''' affect, and as the limit on preimage rows written to the CSV.
    ''' </summary>
    Public Const MaximumRows As Integer = 50
    ''' <summary>
    ''' Compared after Normalize has trimmed the text and removed one trailing semicolon.
    ''' </summary>
    Private Const MaximumSqlLength As Integer = 4000
    ''' <summary>
    ''' Compared to the StringBuilder's character count after each row is appended, so the CSV can
    ''' go past it by up to one row.
    ''' </summary>
    Private Const MaximumPreimageBytes As Integer = 2 * 1024 * 1024
    Public Const ScanLogsKind As String = "scan-logs"

    ''' <summary>
    ''' Always run on text whose string literals were replaced by 0, so SET Note = 'DROP it' passes
    ''' while a bare DROP is refused. Besides whole words, it also matches any xp_ or sp_ name, @@
    ''' and ::.
    ''' </summary>
    Private Shared ReadOnly ForbiddenWords As New Regex(
        "\b(DELETE|TRUNCATE|DROP|ALTER|CREATE|EXEC|EXECUTE|MERGE|GRANT|DENY|REVOKE|" &
        "BACKUP|RESTORE|SHUTDOWN|DBCC|KILL|OPENROWSET|OPENQUERY|OPENDATASOURCE|OPENXML|" &
        "BULK|RECONFIGURE|WAITFOR|USE|GO|DECLARE|INTO\s+#|SELECT\s+.*\bINTO\b)\b|\bxp_\w+|\bsp_\w+|@@|::",
        RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
        TimeSpan.FromMilliseconds(200))
    ''' <summary>
    ''' Only the Tbl… alternatives are anchored at the start of the name; Invoice, Posting,
    ''' Permission, Role and Security match anywhere. So a name such as CustomerRoleMap is refused.
    ''' It is tested against the bare table name with brackets and schema removed.
    ''' </summary>
    Private Shared ReadOnly ForbiddenTable As New Regex(
        "^(TblQaid|TblEsal|TblFatora|TblTree|TblUser|TblPermission|TblProgSetting|TblStoreItem|" &
        "TblShift|TblSalary|TblKhazna|TblBank|TblLicen|TblActivation|TblCompany|TblBranch|" &
        "TblPeriod|TblSecurity|TblGroupAndSheet|TblSheet|TblMedical|TblLab|TblSick|TblEwa|TblPres|" &
        "TblAlamalyat|TblDoctor|TblEncounter|TblNurs|TblPatient|TblAdmission)|" &
        "Invoice|Posting|Permission|Role|Security",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
        TimeSpan.FromMilliseconds(200))
    ''' <summary>
    ''' Matches only when the whole text is UPDATE table SET … WHERE …, so an UPDATE with no WHERE
    ''' clause is refused. Group t holds the target, which may be written as dbo.X, [dbo].[X] or
    ''' plain X.
    ''' </summary>
    Private Shared ReadOnly UpdateShape As New Regex(
        "\AUPDATE\s+(?<t>(?:\[?dbo\]?\.)?\[?[A-Za-z_][A-Za-z0-9_]*\]?)\s+SET\s+.+?\s+WHERE\s+.+\z",
        RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
        TimeSpan.FromMilliseconds(200))
    ''' <summary>
    ''' Requires a parenthesised column list and a VALUES list that runs to the end of the text, so
    ''' INSERT … SELECT and INSERT without columns do not match.
    ''' </summary>
    Private Shared ReadOnly InsertShape As New Regex(
        "\AINSERT\s+(?:INTO\s+)?(?<t>(?:\[?dbo\]?\.)?\[?[A-Za-z_][A-Za-z0-9_]*\]?)\s*\(.+?\)\s*VALUES\s*\(.+\)\z",
        RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
        TimeSpan.FromMilliseconds(200))
    ''' <summary>
    ''' The lazy .+? binds group t to the first name after FROM. TOP is optional and accepts at most
    ''' three digits. Anything after the table name is allowed here and is checked by the other
    ''' gates.
    ''' </summary>
    Private Shared ReadOnly SelectShape As New Regex(
        "\ASELECT\s+(TOP\s*\(?\s*\d{1,3}\s*\)?\s+)?.+?\s+FROM\s+(?<t>(?:\[?dbo\]?\.)?\[?[A-Za-z_][A-Za-z0-9_]*\]?)(\s+.*)?\z",
        RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant,
        TimeSpan.FromMilliseconds(200))
    ''' <summary>
    ''' Captures the name after every FROM, JOIN, INTO or UPDATE and allows any number of dotted
    ''' prefixes. This lets TablesViolation see three-part or non-dbo names that the shape regexes
    ''' would never accept.
    ''' </summary>
    Private Shared ReadOnly OtherTables As New Regex(
        "\b(?:FROM|JOIN|INTO|UPDATE)\s+(?<t>(?:\[?\w+\]?\.)*\[?[A-Za-z_][A-Za-z0-9_]*\]?)",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
        TimeSpan.FromMilliseconds(200))

    ''' <summary>
    ''' A line is treated as an error line when any of these words, English or Arabic, appears
    ''' anywhere in it, in any case.
    ''' </summary>
    Private Shared ReadOnly ErrorLine As New Regex(
        "(Exception|Error|خطأ|فشل|تعذر|Failed|Timeout|Deadlock|Violation|Unhandled)",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
        TimeSpan.FromMilliseconds(100))
    ''' <summary>
    ''' GUIDs and digit runs are replaced with # to build the grouping key. For example, "Timeout 30
    ''' ms on id 17" and "Timeout 45 ms on id 902" both become "Timeout # ms on id #".
    ''' </summary>
    Private Shared ReadOnly Volatile As New Regex(
        "[0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12}|\d+",
        RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(100))
    ''' <summary>
    ''' Recognises a leading year-month-day and hour:minute stamp. A bracket before it, a T
    ''' separator and seconds are all optional.
    ''' </summary>
    Private Shared ReadOnly LineStamp As New Regex(
        "\A\s*\[?\d{4}-\d{2}-\d{2}[ T]\d{2}:\d{2}(:\d{2})?", RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(100))

    ''' <summary>
    ''' Private, because the class exposes only Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ' ----------------------------------------------------------------
    '  بوابة البنية
    ' ----------------------------------------------------------------
    Public Shared Function ValidateChange(sqlText As String) As String
        ' Returns a code for the first rule broken, or Nothing when the statement is accepted. The
        ' text checks run first and the table-name checks last.
        Dim text = Normalize(sqlText)
        If text Is Nothing Then Return "REMEDY_SQL_REQUIRED"
        Dim common = CommonViolation(text)
        If common IsNot Nothing Then Return common
        Dim update = UpdateShape.Match(text)
        ' InsertShape is tried only when UpdateShape fails; the variable named update may hold
        ' either match.
        If Not update.Success Then update = InsertShape.Match(text)
        If Not update.Success Then Return "REMEDY_SHAPE_REFUSED"
        ' Scans the whole statement, so names inside WHERE subqueries are subject to the table
        ' rules too.
        Dim tableViolation = TablesViolation(text)
        If tableViolation IsNot Nothing Then Return tableViolation
        ' For UPDATE, any FROM or JOIN outside a literal is refused, so the only table touched is
        ' the target. For example, WHERE Id IN (SELECT Id FROM Cust) is refused, while SET Note =
        ' 'from branch' passes.
        If text.StartsWith("UPDATE", StringComparison.OrdinalIgnoreCase) AndAlso
           Regex.IsMatch(Regex.Replace(text, "N?'(?:[^']|'')*'", "0",
                             RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200)),
                         "\b(FROM|JOIN)\b", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
                         TimeSpan.FromMilliseconds(200)) Then
            Return "REMEDY_UPDATE_FROM_REFUSED"
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the same text rules to the preimage SELECT, then re-parses changeSql to compare
    ''' target tables by bare name. For example, SELECT * FROM [dbo].[Cust] WHERE Id = 5 pairs with
    ''' UPDATE Cust SET …, since both reduce to Cust.
    ''' </summary>
    Public Shared Function ValidatePreimage(sqlText As String, changeSql As String) As String
        Dim text = Normalize(sqlText)
        If text Is Nothing Then Return "REMEDY_PREIMAGE_REQUIRED"
        Dim common = CommonViolation(text)
        If common IsNot Nothing Then Return common
        Dim select_ = SelectShape.Match(text)
        If Not select_.Success Then Return "REMEDY_PREIMAGE_SHAPE_REFUSED"
        Dim tableViolation = TablesViolation(text)
        If tableViolation IsNot Nothing Then Return tableViolation
        Dim changeText = Normalize(changeSql)
        Dim change = If(changeText Is Nothing, Nothing, UpdateShape.Match(changeText))
        If change Is Nothing OrElse Not change.Success Then change = If(changeText Is Nothing, Nothing, InsertShape.Match(changeText))
        ' OrElse short-circuits, so Groups is read only on a successful match. A changeSql that is
        ' blank or fails both shapes also ends in the mismatch code.
        If Not (change IsNot Nothing AndAlso change.Success) OrElse
           Not String.Equals(TableName(change.Groups("t").Value), TableName(select_.Groups("t").Value),
                             StringComparison.OrdinalIgnoreCase) Then
            Return "REMEDY_PREIMAGE_TABLE_MISMATCH"
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for null or blank input and strips exactly one trailing semicolon. "UPDATE
    ''' …;" is accepted, but "UPDATE …;;" keeps one semicolon and CommonViolation refuses it.
    ''' </summary>
    Private Shared Function Normalize(sqlText As String) As String
        If String.IsNullOrWhiteSpace(sqlText) Then Return Nothing
        Dim text = sqlText.Trim()
        If text.EndsWith(";", StringComparison.Ordinal) Then
            text = text.Substring(0, text.Length - 1).TrimEnd()
        End If
        Return text
    End Function

    Private Shared Function CommonViolation(text As String) As String
        If text.Length > MaximumSqlLength Then Return "REMEDY_SQL_TOO_LONG"
        If text.Contains(";") Then Return "REMEDY_MULTIPLE_STATEMENTS"
        If (text.Contains("--") OrElse text.Contains("/*")) OrElse text.Contains("*/") Then
            Return "REMEDY_COMMENTS_REFUSED"
        End If
        ' Removes well-formed N'…' or '…' literals, where '' is an escaped quote. For example,
        ' 'it''s' is one literal, and any quote left over means the quotes did not pair up.
        Dim withoutLiterals = Regex.Replace(text, "N?'(?:[^']|'')*'", "0",
                                 RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200))
        If withoutLiterals.Contains("'") Then Return "REMEDY_QUOTES_UNBALANCED"
        ' Double quotes are refused outside literals, so identifiers can only be bare or
        ' bracketed.
        If withoutLiterals.Contains("""") Then Return "REMEDY_QUOTED_IDENTIFIER_REFUSED"
        If ForbiddenWords.IsMatch(withoutLiterals) Then Return "REMEDY_FORBIDDEN_WORD"
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns on the first offending name. Three or more dotted parts, or a two-part name whose
    ''' schema is not dbo, are refused. Any name starting with sys, such as SysNotes, is also
    ''' refused.
    ''' </summary>
    Private Shared Function TablesViolation(text As String) As String
        Dim withoutLiterals = Regex.Replace(text, "N?'(?:[^']|'')*'", "0",
                                 RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200))
        For Each match As Match In OtherTables.Matches(withoutLiterals)
            Dim raw = match.Groups("t").Value
            Dim parts = raw.Replace("[", "").Replace("]", "").Split("."c)
            If parts.Length > 2 OrElse
               (parts.Length = 2 AndAlso Not String.Equals(parts(0), "dbo", StringComparison.OrdinalIgnoreCase)) Then
                Return "REMEDY_SCHEMA_REFUSED"
            End If
            Dim name = parts(parts.Length - 1)
            If name.StartsWith("sys", StringComparison.OrdinalIgnoreCase) OrElse
               name.StartsWith("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) Then
                Return "REMEDY_SYSTEM_TABLE_REFUSED"
            End If
            If ForbiddenTable.IsMatch(name) Then Return "REMEDY_PROTECTED_TABLE:" & name
            ' Names starting with View, vw or syn are refused here by prefix. The server-side
            ' OBJECT_ID check in ExecuteSql refuses any other non-table.
            If Regex.IsMatch(name, "\A(View|vw|syn)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant,
                             TimeSpan.FromMilliseconds(100)) Then
                Return "REMEDY_TARGET_NOT_TABLE"
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists each bare table name once, ignoring case, in order of first appearance. ExecuteSql
    ''' uses this list to check every referenced table on the server.
    ''' </summary>
    Private Shared Function TableNames(text As String) As List(Of String)
        Dim withoutLiterals = Regex.Replace(text, "N?'(?:[^']|'')*'", "0",
                                 RegexOptions.CultureInvariant, TimeSpan.FromMilliseconds(200))
        Dim found As New List(Of String)()
        For Each match As Match In OtherTables.Matches(withoutLiterals)
            Dim name = TableName(match.Groups("t").Value)
            If Not found.Contains(name, StringComparer.OrdinalIgnoreCase) Then found.Add(name)
        Next
        Return found
    End Function

    ''' <summary>
    ''' Keeps only the last dotted part with brackets removed, so [dbo].[Cust] gives Cust.
    ''' </summary>
    Private Shared Function TableName(raw As String) As String
        Dim parts = raw.Replace("[", "").Replace("]", "").Split("."c)
        Return parts(parts.Length - 1)
    End Function

    ' ----------------------------------------------------------------
    '  sql-guarded
    ' ----------------------------------------------------------------
    Public Shared Function ExecuteSql(context As ZaldaTorCommandHostContext,
                                      payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        ' Reads five payload keys: sql, preimage, expectedRows, dryRun and database. The database
        ' is not contacted until both gates and the row-count check pass.
        Dim sqlText = payload.StringValue("sql")
        Dim preimageSql = payload.StringValue("preimage")
        Dim gate = ValidateChange(sqlText)
        ' The preimage is checked only after the change passes, so the code returned is the first
        ' failure in that order.
        If gate Is Nothing Then gate = ValidatePreimage(preimageSql, sqlText)
        If gate IsNot Nothing Then
            Return ZaldaTorCommandResult.Failure(gate, "رُفض الإصلاح قبل أي تنفيذ؛ لم يتغير شيء.")
        End If
        Dim expected As Integer
        ' NumberStyles.None accepts digits only. So " 5", "+5" or "5.0" fail, as does any value
        ' outside 1 to MaximumRows.
        If Not Integer.TryParse(payload.StringValue("expectedRows"),
                                NumberStyles.None, CultureInfo.InvariantCulture, expected) OrElse
           expected < 1 OrElse expected > MaximumRows Then
            Return ZaldaTorCommandResult.Failure("REMEDY_EXPECTED_ROWS_REQUIRED",
                "يلزم عدد صفوف متوقع من 1 إلى " & MaximumRows.ToString(CultureInfo.InvariantCulture) & ".")
        End If
        ' Anything other than "false", in any case, counts as a dry run, including a missing
        ' value.
        Dim dryRun = Not String.Equals(payload.StringValue("dryRun"), "false", StringComparison.OrdinalIgnoreCase)
        ' The resolved value is used as the SqlConnection connection string; Nothing ends the call
        ' before any connection is made.
        Dim connection = context.ResolveCompanyConnection(payload.StringValue("database"))
        If connection Is Nothing Then Return ZaldaTorCommandResult.Failure("NO_COMPANY_CONNECTION", Nothing)
        Dim preimage = New StringBuilder()
        ' preimagePrepared counts rows read, affected stays -1 until the change runs, and
        ' committed turns true only after Commit.
        Dim preimagePrepared = 0
        Dim affected = -1
        Dim committed = False
        Try
            Using session = New SqlConnection(connection)
                session.Open()
                ' The table check, the preimage read and the change all share this one
                ' transaction, so every rollback path also undoes the change.
                Using transaction = session.BeginTransaction(IsolationLevel.ReadCommitted)
                    Try
                        ' Normalize cannot return Nothing here, because both statements already
                        ' passed the gates.
                        For Each table In Enumerable.Distinct(TableNames(Normalize(sqlText)).Concat(TableNames(Normalize(preimageSql))),
                                                              StringComparer.OrdinalIgnoreCase)
                            ' Returns 0 when dbo.<name> is not a user table (missing, view or
                            ' synonym), 2 when it has at least one enabled trigger, and 1
                            ' otherwise. The name arrives only as a parameter inside QUOTENAME.
                            Using targetCheck = New SqlCommand(
                                "SELECT CASE WHEN OBJECT_ID(N'dbo.' + QUOTENAME(@n), N'U') IS NULL THEN 0 " &
                                "WHEN EXISTS(SELECT 1 FROM sys.triggers WHERE parent_id = OBJECT_ID(N'dbo.' + QUOTENAME(@n), N'U') AND is_disabled = 0) THEN 2 " &
                                "ELSE 1 END",
                                session, transaction)
                                targetCheck.CommandTimeout = 15
                                targetCheck.Parameters.AddWithValue("@n", table)
                                Dim kind = Convert.ToInt32(targetCheck.ExecuteScalar(), CultureInfo.InvariantCulture)
                                ' Returning from inside the Using blocks still disposes the
                                ' transaction and the connection after the explicit rollback.
                                If kind = 0 Then
                                    transaction.Rollback()
                                    Return ZaldaTorCommandResult.Failure("REMEDY_TARGET_NOT_TABLE",
                                        "رُفض الإصلاح: «" & table & "» ليس جدولًا عاديًا؛ لم يتغير شيء.")
                                End If
                                If kind = 2 Then
                                    transaction.Rollback()
                                    Return ZaldaTorCommandResult.Failure("REMEDY_TARGET_HAS_TRIGGER",
                                        "رُفض الإصلاح: على الجدول «" & table & "» إجراء تلقائي (trigger) قد يغيّر جداول أخرى؛ لم يتغير شيء.")
                                End If
                            End Using
                        Next
                        ' The preimage runs before the change, so the CSV shows values as they
                        ' stood before it. Its first line holds the column names.
                        Using read = New SqlCommand(Normalize(preimageSql), session, transaction)
                            read.CommandTimeout = 15
                            Using reader = read.ExecuteReader()
                                Dim headers As New List(Of String)()
                                For index = 0 To reader.FieldCount - 1
                                    headers.Add(reader.GetName(index))
                                Next
                                preimage.AppendLine(String.Join(",", headers))
                                While reader.Read()
                                    preimagePrepared += 1
                                    ' The row past MaximumRows is counted but not written. For
                                    ' example, with 60 matching rows the count stops at 51, and
                                    ' then no UPDATE can pass the count check, because expected is
                                    ' at most 50.
                                    If preimagePrepared > MaximumRows Then Exit While
                                    Dim cells As New List(Of String)()
                                    For index = 0 To reader.FieldCount - 1
                                        ' Values are written unquoted. Commas become the
                                        ' Arabic comma and line breaks become spaces, so each
                                        ' record stays on one line with a fixed column count.
                                        ' NULL is written as the word NULL.
                                        cells.Add(If(reader.IsDBNull(index), "NULL",
                                                     Convert.ToString(reader.GetValue(index), CultureInfo.InvariantCulture).Replace(",", "،").Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")))
                                    Next
                                    preimage.AppendLine(String.Join(",", cells))
                                    ' A size stop can leave preimagePrepared below the true match
                                    ' count, and for an UPDATE the comparison with affected then
                                    ' decides the outcome.
                                    If preimage.Length > MaximumPreimageBytes Then Exit While
                                End While
                            End Using
                        End Using
                        Using change = New SqlCommand(Normalize(sqlText), session, transaction)
                            change.CommandTimeout = 15
                            ' ExecuteNonQuery returns the number of rows the INSERT or UPDATE
                            ' changed.
                            affected = change.ExecuteNonQuery()
                        End Using
                        ' The count must equal expected and stay within MaximumRows. An UPDATE
                        ' with a non-empty preimage must also affect exactly as many rows as the
                        ' preimage held. For example, with expected 3 and 3 preimage rows, an
                        ' UPDATE that hits 4 rows is rolled back.
                        If affected <> expected OrElse affected > MaximumRows OrElse
                           (preimagePrepared > 0 AndAlso UpdateShape.IsMatch(Normalize(sqlText)) AndAlso affected <> preimagePrepared) Then
                            transaction.Rollback()
                            Dim outcome = ZaldaTorCommandResult.Failure("REMEDY_ROWS_MISMATCH",
                                "تراجعت عن الإصلاح: الصفوف المتأثرة " & affected.ToString(CultureInfo.InvariantCulture) &
                                " والمتوقع " & expected.ToString(CultureInfo.InvariantCulture) &
                                " والصورة " & preimagePrepared.ToString(CultureInfo.InvariantCulture) & ".")
                            ' The CSV is attached to the mismatch failure as well, so the rows
                            ' read are returned even when nothing changed.
                            outcome.Files.Add(New ZaldaTorResultFile() With {.FileName = "صورة-قبل-الإصلاح.csv", .Content = New UTF8Encoding(True).GetBytes(preimage.ToString())})
                            Return outcome
                        End If
                        If dryRun Then
                            transaction.Rollback()
                        Else
                            ' Commit is reached only after the count check, so committed = true
                            ' always means the counts matched.
                            transaction.Commit()
                            committed = True
                        End If
                    Catch
                        Try
                            transaction.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch sqlError As SqlException
            ' Only the SQL error number is returned; for other exceptions only the type name is
            ' returned.
            Return ZaldaTorCommandResult.Failure("SQL_FAILED",
                "SQL " & sqlError.Number.ToString(CultureInfo.InvariantCulture) & "؛ لم يتغير شيء.")
        Catch ex As Exception
            Return ZaldaTorCommandResult.Failure("SQL_FAILED", ex.GetType().Name)
        End Try
        ' The success JSON reports dryRun, committed and both counts; committed stays false on a
        ' dry run.
        Dim result = New ZaldaTorCommandResult() With {.Succeeded = True}
        result.ResultJson = New ZaldaTorCommandJson.Builder() _
            .Add("kind", SqlKind).Add("ok", True).Add("dryRun", dryRun).Add("committed", committed) _
            .Add("rowsAffected", affected).Add("preimageRows", preimagePrepared) _
            .ToJson()
        result.Files.Add(New ZaldaTorResultFile() With {.FileName = "صورة-قبل-الإصلاح.csv", .Content = New UTF8Encoding(True).GetBytes(preimage.ToString())})
        Return result
    End Function

    ' ----------------------------------------------------------------
    '  scan-logs
    ' ----------------------------------------------------------------
    Private NotInheritable Class LogSignature
        ''' <summary>
        ''' One instance exists per masked key. Count is the number of occurrences, Sample is the
        ''' first matching line plus up to three following lines, and Files holds file names without
        ''' paths.
        ''' </summary>
        Public Count As Integer
        Public FirstSeen As Date
        Public LastSeen As Date
        Public Sample As String = ""
        Public Files As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    End Class

    Public Shared Function ExecuteScanLogs(context As ZaldaTorCommandHostContext,
                                           payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        ' Clamped to 1 through 30, with 14 passed as the fallback. The cut-off is compared against
        ' the local LastWriteTime of each file.
        Dim days = Math.Max(1, Math.Min(30, payload.IntValue("days", 14)))
        Dim threshold = Date.Now.AddDays(-days)
        ' Folders come from three sources: the user log roots, the service log root and
        ' ApplicationRoot\Logs. Duplicate paths are removed ignoring case.
        Dim roots = New List(Of String)(context.UserLogRoots)
        If Not String.IsNullOrWhiteSpace(context.ServiceLogRoot) Then roots.Add(context.ServiceLogRoot)
        If Not String.IsNullOrWhiteSpace(context.ApplicationRoot) Then roots.Add(Path.Combine(context.ApplicationRoot, "Logs"))
        Dim files = New List(Of FileInfo)()
        For Each root In Enumerable.Distinct(roots, StringComparer.OrdinalIgnoreCase)
            ' Errors are swallowed per root and per pattern, so an unreadable folder skips only
            ' itself. Files found before an error stay in the list.
            Try
                If String.IsNullOrWhiteSpace(root) OrElse Not Directory.Exists(root) Then Continue For
                For Each pattern In {"*.txt", "*.log"}
                    Try
                        For Each entry In New DirectoryInfo(root).EnumerateFiles(pattern, SearchOption.AllDirectories)
                            If entry.LastWriteTime >= threshold Then files.Add(entry)
                        Next
                    Catch
                    End Try
                Next
            Catch
            End Try
        Next
        ' Extra files skip the age filter and are added whenever they exist.
        For Each extraFile In context.ExtraLogFiles
            Try
                If File.Exists(extraFile) Then files.Add(New FileInfo(extraFile))
            Catch
            End Try
        Next
        ' De-duplicates by full path, since a file can come from two roots or also from the extra
        ' list. The rest are ordered newest first and capped at 300.
        Dim recent = Enumerable.ToList(Enumerable.Take(
            Enumerable.OrderByDescending(Enumerable.GroupBy(files, Function(f) f.FullName, StringComparer.OrdinalIgnoreCase) _
                         .Select(Function(g) g.First()), Function(f) f.LastWriteTime), 300))
        Dim signatures As New Dictionary(Of String, LogSignature)(StringComparer.Ordinal)
        Dim bytes As Long = 0
        Dim filesRead As Integer = 0
        For Each logFile In recent
            ' The 60 MB budget is checked before each file, so the last file read can take the
            ' total up to about 65 MB.
            If bytes > 60L * 1024 * 1024 Then Exit For
            Try
                Using stream As New FileStream(logFile.FullName, FileMode.Open, FileAccess.Read,
                                               FileShare.ReadWrite Or FileShare.Delete)
                    ' Only the last 5 MB is read, so reading may start mid-line and the first line
                    ' can be partial.
                    Dim take = Math.Min(stream.Length, 5L * 1024 * 1024)
                    stream.Position = stream.Length - take
                    bytes += take
                    filesRead += 1
                    Using reader = New StreamReader(stream, Encoding.UTF8, True)
                        Dim current As LogSignature = Nothing
                        Dim sampleLines = 0
                        Dim line = reader.ReadLine()
                        While line IsNot Nothing
                            ' Continuation lines go only to a signature first created in this
                            ' file, and only while current is set. At most three lines are added
                            ' while the sample is under 900 characters, each cut to 250. The check
                            ' runs before the error test, so a following error line is appended
                            ' here too.
                            If current IsNot Nothing AndAlso sampleLines < 3 AndAlso current.Sample.Length < 900 Then
                                current.Sample &= Environment.NewLine & "  " & line.Trim().Substring(0, Math.Min(250, line.Trim().Length))
                                sampleLines += 1
                            End If
                            If line.Length > 0 AndAlso ErrorLine.IsMatch(line) Then
                                Dim text = line.Trim()
                                If text.Length > 300 Then text = text.Substring(0, 300)
                                ' Keys are compared ordinally, so lines that differ only in letter
                                ' case form separate signatures.
                                Dim key = Volatile.Replace(text, "#")
                                Dim signature As LogSignature = Nothing
                                If Not signatures.TryGetValue(key, signature) Then
                                    signature = Nothing
                                    ' New keys stop being recorded after 2000 signatures, while
                                    ' the existing ones keep counting.
                                    If signatures.Count < 2000 Then
                                        signature = New LogSignature() With {.FirstSeen = logFile.LastWriteTime, .Sample = text}
                                        signatures(key) = signature
                                        current = signature
                                        sampleLines = 0
                                    End If
                                Else
                                    ' A repeat of a known key clears current, so the lines after
                                    ' it do not extend any sample.
                                    current = Nothing
                                End If
                                If signature IsNot Nothing Then
                                    signature.Count += 1
                                    signature.Files.Add(logFile.Name)
                                    Dim valueDate = logFile.LastWriteTime
                                    ' A leading timestamp in the line takes precedence over the
                                    ' file's write time. If the stamp does not parse, the write
                                    ' time is kept.
                                    Dim stamp = LineStamp.Match(line)
                                    Dim parsedDate As Date
                                    If stamp.Success AndAlso
                                       Date.TryParse(stamp.Value.Trim().TrimStart("["c).Replace("T", " "),
                                                     CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
                                        valueDate = parsedDate
                                    End If
                                    ' The first occurrence sets both ends, replacing the file time
                                    ' stored when the signature was created.
                                    If signature.Count = 1 Then
                                        signature.FirstSeen = valueDate
                                        signature.LastSeen = valueDate
                                    End If
                                    If valueDate > signature.LastSeen Then signature.LastSeen = valueDate
                                    If valueDate < signature.FirstSeen Then signature.FirstSeen = valueDate
                                End If
                            End If
                            line = reader.ReadLine()
                        End While
                    End Using
                End Using
            Catch
            End Try
        Next
        ' Ordered by most recent LastSeen, ties broken by Count, and capped at 150 signatures.
        Dim top = Enumerable.ToList(Enumerable.Take(
            Enumerable.ThenByDescending(Enumerable.OrderByDescending(signatures.Values, Function(s) s.LastSeen),
                             Function(s) s.Count), 150))
        Dim builder = New StringBuilder()
        builder.AppendLine("خلاصة أخطاء سجلات سيلا — آخر " & days.ToString(CultureInfo.InvariantCulture) &
                           " يومًا؛ ملفات: " & filesRead.ToString(CultureInfo.InvariantCulture) &
                           "؛ بصمات: " & signatures.Count.ToString(CultureInfo.InvariantCulture))
        For Each group In top
            builder.AppendLine()
            ' Each entry shows the count, the first date, the last date and time, and up to three
            ' file names, with the sample below.
            builder.AppendLine("[" & group.Count.ToString(CultureInfo.InvariantCulture) & " مرة] " &
                group.FirstSeen.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " .. " &
                group.LastSeen.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) & " | " & String.Join(", ", Enumerable.Take(group.Files, 3)))
            builder.AppendLine(group.Sample)
        Next
        Dim fullText = builder.ToString()
        ' Only the JSON summary is cut to 60000 characters; the attached file gets the full text.
        Dim summary = If(fullText.Length > 60000, fullText.Substring(0, 60000), fullText)
        Dim result = New ZaldaTorCommandResult() With {.Succeeded = True}
        result.ResultJson = New ZaldaTorCommandJson.Builder() _
            .Add("kind", ScanLogsKind).Add("ok", True).Add("days", days).Add("files", filesRead) _
            .Add("signatures", signatures.Count).Add("summary", summary) _
            .ToJson()
        result.Files.Add(New ZaldaTorResultFile() With {.FileName = "خلاصة-أخطاء-السجلات.txt", .Content = New UTF8Encoding(True).GetBytes(fullText)})
        Return result
    End Function

    ' ----------------------------------------------------------------
    '  Safe Recipe Engine
    ' ----------------------------------------------------------------

    Public Shared ReadOnly Property RecipeIds As String()
        Get
            ' Lists exactly the ids that ExecuteRecipe accepts.
            Return New String() {"restart-sila-service", "restart-sila-web"}
        End Get
    End Property

    Public Shared Function ExecuteRecipe(context As ZaldaTorCommandHostContext,
                                         payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        ' A missing id becomes empty, and the value is trimmed and lowercased, so "
        ' Restart-Sila-Service " still matches.
        Dim id = (If(payload.StringValue("id"), "")).Trim().ToLowerInvariant()
        Select Case id
            Case "restart-sila-service"
                ' The service name is fixed in literal JSON, so the payload cannot choose which
                ' service is restarted.
                Return ZaldaTorCommandExecutorCore.ExecuteRestartService(context,
                    ZaldaTorCommandPayload.Parse("{""service"":""VelratoService""}"))
            Case "restart-sila-web"
                Return ZaldaTorCommandExecutorCore.ExecuteRestartService(context,
                    ZaldaTorCommandPayload.Parse("{""service"":""VelratoWebApi""}"))
            Case Else
                ' Any id not in RecipeIds, including an empty one, ends here.
                Return ZaldaTorCommandResult.Failure("RECIPE_UNKNOWN", "هذه الوصفة غير موجودة في هذا الإصدار.")
        End Select
    End Function

End Class
