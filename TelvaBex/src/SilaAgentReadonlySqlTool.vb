Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' Read-only ad-hoc SQL tool for the AI assistant. This is the
''' "last resort" path: the model writes a single SELECT when none of the
''' typed tools fit, e.g. "whose phone number starts with 07". It is
''' registered as the assistant's "run_readonly_sql" tool.
''' Safety rules:
'''  - SELECT/WITH only, read-uncommitted inside a rolled-back
'''    transaction, lock timeout, hard row limit.
'''  - Every table must exist in the catalog and may not be a protected /
'''    credential / secret / web-contract table.
'''  - Sensitive columns (passwords, tokens, salaries...) are always blocked;
'''    cost/profit only for users who hold the cost permission.
'''  - Branch/document-scoped (restricted) users are confined to the document
'''    tables, and every document table they join is rewritten into a scoped
'''    derived table that re-applies their document / branch filters.
'''    A table whose safety can not be proven is refused (fail closed).
''' </summary>
Public NotInheritable Class SilaAgentReadonlySqlTool
    ''' <summary>
    ''' This also serves as Validate's default maxRows.
    ''' </summary>
    Private Const DefaultMaxRows As Integer = 200
    ''' <summary>
    ''' This is used separately for the describe call and for the execution, so one query can
    ''' take up to twice this long.
    ''' </summary>
    Private Const QueryTimeoutSeconds As Integer = 15

    ' Tables/views the assistant must never read.
    Private Shared ReadOnly DeniedObjectPrefixes() As String = {
        "TblUser", "TblSecurity", "TblProgSetting", "TblUserSecurityRole", "TblUserPermissionOverride",
        "TblSecurityPermission", "TblSecurityMigrationState", "SilaAi", "TblTelegram", "TblWhatsApp",
        "TblLab", "TblMedical", "TblPayroll",
        "TblActivation", "TblSms", "TblBackup", "TblCloud",
        "TblSick", "TblPatient", "TblClinical", "TblDoctorEncounter", "TblPres", "TblDental", "TblEye",
        "TblPregnancy", "TblPediatric", "TblAudiogram", "TblSpirometry", "TblWound", "TblHospital",
        "TblNursing", "TblFingerPrint", "TblVisit", "TblOperationSchedule",
        "TblEwa", "TblAlamalyat", "TblKhedma", "TblScanner", "TblArchive", "TblGeneralArchive", "TblGroupAndSheet", "TblCrmAccess"
    }
    Private Shared ReadOnly DeniedSchemas() As String = {
        "sila_web", "sila_store", "gateway", "sys", "information_schema", "lic", "agr", "cloud",
        "master", "msdb", "tempdb", "model"
    }

    ' Top-level web contract tables stay blocked.
    Private Shared ReadOnly WebContractObjects() As String = {
        "Session", "Request", "PrintJob", "UserAccess", "LoginAttempt", "AssistantTurn", "AssistantLease",
        "Audit", "Settings", "Branding", "WorkerLease", "ReportCatalog"
    }
    ''' <summary>
    ''' The first part of any dotted pair is captured, and that includes aliases. "s.SheetID"
    ''' yields "s", and an alias named sys or model is refused just like a schema.
    ''' </summary>
    Private Shared ReadOnly SchemaQualifiedPattern As New Regex("\[?([A-Za-z_]\w*)\]?\s*\.\s*\[?[A-Za-z_]\w*\]?", RegexOptions.CultureInvariant)
    Private Shared ReadOnly IdentifierPattern As New Regex("[A-Za-z_]\w*", RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Tables that carry real branch / document data and may be
    ''' queried by restricted users only through the scoped rewrite.
    ''' </summary>
    Private Shared ReadOnly DocumentObjects() As String = {
        "TblFatora", "TblFatoraHaraka", "TblEsal", "TblQaid", "TblQaidNo",
        "ViewFatora", "ViewEsal", "ViewQaidHaraka"
    }

    Private Shared ReadOnly CostColumnPattern As New Regex("cost|profit|rebh|rbh|nisba", RegexOptions.IgnoreCase)
    Private Shared ReadOnly AlwaysSensitiveColumnPattern As New Regex("password|token|apikey|api_key|secret|moratab|salary", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' These are words that can follow a table name where an alias would sit, so the rewrite
    ''' must not take them as aliases.
    ''' </summary>
    Private Shared ReadOnly ScopeKeywords() As String = {
        "WHERE", "ON", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER",
        "GROUP", "ORDER", "HAVING", "UNION", "WITH", "OPTION", "EXCEPT", "INTERSECT"
    }

    Private Sub New()
    End Sub

    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim tools As New List(Of SilaAgentTool)
        ' The description states the 200-row cap. Keep it in step with DefaultMaxRows.
        tools.Add(New SilaAgentTool() With {
            .Name = "run_readonly_sql",
            .Description = "آخر خيار: استعلام قراءة SELECT تكتبه بنفسك على قاعدة سيلا حين لا تكفي الأدوات الأخرى. استعمل describe_schema أولًا لمعرفة الأعمدة. لأرقام المبيعات والمشتريات والإيصالات وعددها الشهري استعمل sila_report أو sila_metric أولًا: تعطي مجاميع وتوزيعًا شهريًا مطابقًا للشاشات. نوع الفاتورة من TblSheet.DocumentType عبر f.DocumentType=s.SheetID، لا من FatoraType. قواعد: SELECT أو WITH فقط، أسماء جداول من دون قاعدة أو سيرفر، استبعد المحذوف (ISNULL(Del,0)<>1) والمعلق (ISNULL(DocumentWait,0)<>1) حيث يوجد العمودان، أقصى 200 صف و4 ربطات. اشرح للمستخدم النتيجة لا الاستعلام.",
            .Schema = SilaAgentText.ObjectSchema(New Newtonsoft.Json.Linq.JProperty() {
                SilaAgentText.Prop("sql", "string", "استعلام SELECT واحد.", Nothing),
                SilaAgentText.Prop("purpose", "string", "ماذا يحسب الاستعلام بالعربية (يُسجل).", Nothing)},
                New String() {"sql", "purpose"}),
            .IsAvailable = AddressOf IsAvailableFor,
            .Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))
        })
        Return tools
    End Function

    ''' <summary>
    ''' Mode 1 allows only GroupNo 1 sessions. Mode 2 also allows sessions whose
    ''' AllowTelegramFreeSql is non-zero, and a missing setting defaults to 0, which denies. Any
    ''' other mode, including 0, hides the tool.
    ''' </summary>
    Private Shared Function IsAvailableFor(ctx As SilaAgentToolContext) As Boolean
        Select Case VelratoAiProviderSettings.ReadonlySqlMode
            Case 1
                Return ctx.Session.GroupNo = 1
            Case 2
                Return ctx.Session.GroupNo = 1 OrElse SilaTelegramAuthService.GetSecurityValue(ctx.Session, "AllowTelegramFreeSql", 0) <> 0
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The safety gates every read SQL passes before the user-scoping
    ''' step. Returns the validated, limited SQL and fills <paramref name="referenced"/>
    ''' with every physical table the query touches so a restricted user can be fenced.
    ''' </summary>
    Public Shared Function Validate(rawSql As String, canViewCost As Boolean, restrictedDocuments As Boolean, knownObjects As HashSet(Of String), ByRef referenced As List(Of String), Optional maxRows As Integer = DefaultMaxRows) As String
        referenced = New List(Of String)()
        ' Null input becomes an empty string.
        Dim sql As String = (If(rawSql, "")).Trim()
        If sql.Contains("--") OrElse sql.Contains("/*") Then
            Throw New Exception("لا يسمح بالتعليقات داخل الاستعلام.")
        End If
        If Regex.IsMatch(sql, "\b\w+\.\w+\.\w+", RegexOptions.IgnoreCase) AndAlso Regex.IsMatch(sql, "\b(dbo|sys|master|tempdb|msdb)\.\w+\.\w+", RegexOptions.IgnoreCase) Then
            Throw New Exception("لا يسمح بأسماء من ثلاثة أجزاء أو بقواعد أخرى.")
        End If

        Dim lowered As String = sql.ToLowerInvariant()
        For Each keyword As String In {"into", "openrowset", "opendatasource", "openquery", "waitfor", "for xml",
                                       "@@", "xp_", "sp_", "shutdown", "dbcc", "backup", "restore",
                                       "declare", "exec"}
            ' The keyword must not follow a letter, digit or underscore. The trailing boundary
            ' is skipped for keywords ending in "_", so "sp_code" is refused while "resp_code"
            ' passes. "into" inside "intonation" also passes.
            If Regex.IsMatch(lowered, "(^|[^a-z0-9_])" + Regex.Escape(keyword) + If(keyword.EndsWith("_"), "", "([^a-z0-9_]|$)")) Then
                Throw New Exception("الاستعلام يحتوي على كلمة غير مسموحة: " & keyword)
            End If
        Next
        ' An empty catalogue is treated like a missing one.
        If knownObjects Is Nothing OrElse knownObjects.Count = 0 Then
            ' Fail closed: with no catalogue the blocked-name list is a weak net
            ' (a custom or renamed table would slip through), so require the catalogue.
            Throw New Exception("كتالوج مخطط سيلا غير متاح؛ الاستعلام الحر متوقف.")
        End If
        For Each schemaMatch As Match In SchemaQualifiedPattern.Matches(sql)
            Dim schemaName As String = schemaMatch.Groups(1).Value
            If DeniedSchemas.Any(Function(s) String.Equals(s, schemaName, StringComparison.OrdinalIgnoreCase)) Then
                Throw New Exception("المخطط " & schemaName & " محمي ولا يُقرأ عبر المساعد.")
            End If
        Next
        ' Also walk the bare identifiers (the simple tblX form carries no schema qualifier).
        For Each identifierMatch As Match In IdentifierPattern.Matches(sql)
            ' Every identifier is tested, including columns, aliases and words inside
            ' literals. Any word beginning with a denied prefix, such as TblVisit, refuses the
            ' query.
            If DeniedObjectPrefixes.Any(Function(p) identifierMatch.Value.StartsWith(p, StringComparison.OrdinalIgnoreCase)) Then
                Throw New Exception("الجدول " & identifierMatch.Value & " محمي ولا يُقرأ عبر المساعد.")
            End If
        Next

        ' Object names are extracted from the prepared text, which is also the text that is
        ' returned and executed.
        Dim safe As String = VelratoSqlPipeline.PrepareSafeSelectQuery(sql, Nothing, maxRows, 4, Nothing)
        Dim objects As List(Of String) = VelratoSqlPipeline.ExtractSqlObjects(safe)
        For Each objectName As String In objects
            ' This pass adds the exact-name web-contract check, which the identifier walk
            ' above does not apply.
            If DeniedObjectPrefixes.Any(Function(p) objectName.StartsWith(p, StringComparison.OrdinalIgnoreCase)) OrElse WebContractObjects.Any(Function(w) String.Equals(w, objectName, StringComparison.OrdinalIgnoreCase)) Then
                Throw New Exception("الجدول " & objectName & " محمي ولا يُقرأ عبر المساعد.")
            End If
            ' Deny checks run first, so a protected table that is also catalogued still gets
            ' the protected message.
            If Not knownObjects.Contains(objectName) Then
                Throw New Exception("الجدول " & objectName & " غير موجود في كتالوج سيلا. استعمل describe_schema.")
            End If
            ' restrictedDocuments is true only when the user is restricted but no usable scope
            ' exists. Such users may not touch document tables at all.
            If restrictedDocuments AndAlso DocumentObjects.Any(Function(d) String.Equals(d, objectName, StringComparison.OrdinalIgnoreCase)) Then
                Throw New Exception("صلاحيات هذا المستخدم مقيدة بدفاتر أو فروع أو بمستنداته فقط؛ استعمل أدوات التقارير المخصصة بدل الاستعلام الحر.")
            End If
            referenced.Add(objectName)
        Next

        ' The pattern matches anywhere in the text. Without the cost permission, a query
        ' mentioning CostCenter or a literal containing "profit" is refused.
        If Not canViewCost AndAlso CostColumnPattern.IsMatch(sql) Then
            Throw New Exception("الاستعلام يمس التكلفة أو الربح والمستخدم لا يملك صلاحيتها.")
        End If
        ' This applies to every user regardless of permissions, and again matches substrings
        ' anywhere in the text.
        If AlwaysSensitiveColumnPattern.IsMatch(sql) Then
            Throw New Exception("الاستعلام يمس أعمدة حساسة غير مسموحة.")
        End If
        Return safe
    End Function

    ''' <summary>True when a table or view name is a protected / credential
    ''' table the assistant (and catalogue) must never read.</summary>
    Public Shared Function IsProtectedObject(name As String) As Boolean
        Dim clean As String = (If(name, "")).Replace("[", "").Replace("]", "").Trim()
        ' Empty or null input is never treated as protected.
        If clean = "" Then
            Return False
        End If
        Dim parts As String() = clean.Split("."c)
        ' The schema is the part before the last one. "[sys].[objects]" is protected through
        ' its schema, and "dbo.TblUserX" through its name prefix.
        If parts.Length > 1 AndAlso DeniedSchemas.Any(Function(s) String.Equals(s, parts(parts.Length - 2).Trim(), StringComparison.OrdinalIgnoreCase)) Then
            Return True
        End If
        Dim objectName As String = parts(parts.Length - 1).Trim()
        Return DeniedObjectPrefixes.Any(Function(p) objectName.StartsWith(p, StringComparison.OrdinalIgnoreCase)) OrElse WebContractObjects.Any(Function(w) String.Equals(w, objectName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Edge filter: drops result lines that reference a protected
    ''' table or carry sensitive columns, so the catalogue the model reads
    ''' never exposes them even if the model tried to probe.</summary>
    Public Shared Function HideProtectedLines(text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return text
        End If
        Dim kept As New List(Of String)()
        ' Lines are split on LF only, so a CR stays on the end of each kept line. Lines are
        ' joined back with LF.
        For Each line As String In text.Split(ControlChars.Lf)
            If AlwaysSensitiveColumnPattern.IsMatch(line) OrElse Regex.IsMatch(line, "\b\w*(?:Password|Token|Secret|ApiKey)\w*\b", RegexOptions.IgnoreCase) Then
                Continue For
            End If
            ' Each word is tested as a one-part name. A catalogue line containing a word like
            ' Session or Audit, or a word starting with a denied prefix, is dropped whole.
            If Not IdentifierPattern.Matches(line).Cast(Of Match)().Any(Function(m) IsProtectedObject(m.Value)) Then
                kept.Add(line)
            End If
        Next
        Return String.Join(vbLf, kept)
    End Function

    Private Shared Function Run(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        ' A refused session returns before anything is read or logged.
        Dim financialRefusal As SilaAgentToolResult = SilaAgentFinancialReadBridge.RestrictedDocumentRefusal(ctx)
        If financialRefusal IsNot Nothing Then
            Return financialRefusal
        End If

        Dim rawSql As String = SilaAgentText.Str(args, "sql")
        Dim purpose As String = SilaAgentText.Str(args, "purpose")

        Dim canViewCost As Boolean = SilaPermissionService.CanViewCostAndProfit(ctx.LogContext)

        Dim referenced As List(Of String) = Nothing
        Dim userSql As String
        Try
            ' Branch/document-scoped users may only touch the documented
            ' tables, and those are re-bound to a scoped derived table that
            ' re-applies the user's document / branch filters.
            userSql = PrepareForUser(ctx, rawSql, canViewCost, DefaultMaxRows, referenced)
        Catch ex As Exception
            ' No prepared SQL exists at this point, so the raw text is logged.
            LogQuery(ctx, rawSql, purpose, False, 0, ex.Message)
            Return SilaAgentToolResult.Fail("رُفض الاستعلام: " & ex.Message)
        End Try

        ' Licence guard on the referenced tables.
        Dim licenceDenial As String = VelratoAiSqlLicence.Denial(referenced)
        If licenceDenial <> "" Then
            LogQuery(ctx, userSql, purpose, False, 0, licenceDenial)
            Return SilaAgentToolResult.Fail("رُفض الاستعلام: " & licenceDenial)
        End If

        Dim table As DataTable
        Try
            table = ExecuteSafe(ctx.ConnectionString, userSql, canViewCost, QueryTimeoutSeconds)
        Catch ex As Exception
            ' The full message goes to the log, but only 300 characters go to the model.
            LogQuery(ctx, userSql, purpose, False, 0, ex.Message)
            Return SilaAgentToolResult.Fail("فشل الاستعلام: " & SilaAgentText.Truncate(ex.Message, 300))
        End Try

        LogQuery(ctx, userSql, purpose, True, table.Rows.Count, "")
        Return New SilaAgentToolResult() With {
            .TextForModel = SilaAgentText.TableForModel(table, 60, 4000),
            .RowCount = table.Rows.Count,
            .SqlText = userSql
        }
    End Function

    Friend Shared Function ExecuteSafe(connectionString As String, safe As String, canViewCost As Boolean, timeoutSeconds As Integer) As DataTable
        Dim result As New DataTable()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Discover the output columns before executing. A SELECT that hides a
            ' protected column behind LEFT(TypeCode, 3) AS TypeCode or any other
            ' alias would sail past the source-text column scan in Validate (which
            ' only checks the query's visible column names), so the result set's
            ' own output names are checked here too.
            Using describeCommand As New SqlCommand("sp_describe_first_result_set", connection)
                describeCommand.CommandType = CommandType.StoredProcedure
                describeCommand.CommandTimeout = timeoutSeconds
                describeCommand.Parameters.Add("@tsql", SqlDbType.NVarChar, -1).Value = safe
                describeCommand.Parameters.Add("@params", SqlDbType.NVarChar, -1).Value = DBNull.Value
                ' Browse mode 1 makes the server report the base source column behind each
                ' output column. This is what exposes an alias over a protected column.
                describeCommand.Parameters.Add("@browse_information_mode", SqlDbType.TinyInt).Value = 1
                Using describeReader As SqlDataReader = describeCommand.ExecuteReader()
                    While describeReader.Read()
                        Dim outputName As String = Convert.ToString(describeReader("name"), Globalization.CultureInfo.InvariantCulture)
                        ' source_column is NULL for expressions and computed values. For
                        ' those, only the output name can be checked.
                        Dim sourceColumn As String = If(describeReader("source_column") Is DBNull.Value, "", Convert.ToString(describeReader("source_column"), Globalization.CultureInfo.InvariantCulture))
                        If AlwaysSensitiveColumnPattern.IsMatch(outputName) OrElse AlwaysSensitiveColumnPattern.IsMatch(sourceColumn) _
                            OrElse (Not canViewCost AndAlso (CostColumnPattern.IsMatch(outputName) OrElse CostColumnPattern.IsMatch(sourceColumn))) Then
                            Throw New Exception("الناتج يحتوي عمودًا محميًا: " & (If(sourceColumn <> "", sourceColumn, outputName)) & ". حدد الأعمدة صراحة دون الأعمدة المحمية.")
                        End If
                    End While
                End Using
            End Using
            ' Read-uncommitted takes no shared locks, so the read does not block writers. The
            ' cost is that it may see uncommitted rows.
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadUncommitted)
                ' LOCK_TIMEOUT is in milliseconds and caps each lock wait at 3 seconds. The
                ' 15-second CommandTimeout caps the whole statement. The SET runs in the same
                ' batch, so it applies to this execution.
                Using command As New SqlCommand("SET LOCK_TIMEOUT 3000; " & safe, connection, transaction)
                    command.CommandTimeout = timeoutSeconds
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(result)
                    End Using
                End Using
                ' Roll back so the read leaves no transaction behind even on success.
                transaction.Rollback()
            End Using
        End Using
        Return result
    End Function

    ' True when the session is limited to its own documents, to a set of
    ' document books, or to branches (a real, bounded scope).
    Friend Shared Function IsDocumentScopeRestricted(ctx As SilaAgentToolContext) As Boolean
        ' The default of 1 means a missing setting does not by itself make the user
        ' restricted.
        If SilaTelegramAuthService.GetSecurityValue(ctx.Session, "ShowAllDocument", 1) = 0 Then
            Return True
        End If
        Dim sheetScope As String = SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
        If sheetScope <> "" Then
            ' A negative probe counts the documents OUTSIDE the user's scope:
            ' any hidden document is enough to treat the user as restricted.
            Try
                ' The Del filter is added only when the column exists, so the probe also runs
                ' on databases without it.
                Dim delClause As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSheet", "Del"), " AND ISNULL(s.Del,0)=0", "")
                Dim hidden As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT COUNT(*) AS N FROM TblSheet s WHERE NOT (" & sheetScope & ")" & delClause, New List(Of SqlParameter)(), ctx.LogContext)
                ' The probe counts non-deleted books outside the user's condition. One hidden
                ' book, an empty result or any error marks the user as restricted.
                If hidden Is Nothing OrElse hidden.Rows.Count = 0 OrElse Convert.ToInt32(hidden.Rows(0)(0)) > 0 Then
                    Return True
                End If
            Catch
                Return True
            End Try
        End If
        If SilaAgentCoreTools.SafeBool(Function() VelratoBranchSettings.IsEnabled()) AndAlso SilaTelegramAuthService.GetSecurityValue(ctx.Session, "ShowAllBranches", 1) = 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Makes <paramref name="rawSql"/> runnable for a branch / document-scoped
    ''' user. Every document table the query touches is rewritten into a
    ''' derived table that re-applies the user's document visibility, exactly
    ''' once per joined table, wherever it sits in the FROM/JOIN tree. A table
    ''' the query reaches that was not recognised as a simple FROM/JOIN table
    ''' fails closed, so the model must join the documented tables plainly.
    ''' </summary>
    Friend Shared Function PrepareForUser(ctx As SilaAgentToolContext, rawSql As String, canViewCost As Boolean, maxRows As Integer, ByRef referenced As List(Of String)) As String
        If ctx IsNot Nothing Then
            ' Generic ad-hoc SQL is not a source for Sila figures; approved
            ' reports or documented semantic sources are used instead.
            Throw New InvalidOperationException("FINANCIAL_UNVERIFIED: الاستعلام الحر غير متاح لحساب أرقام سيلا. استخدم تقريرًا معتمدًا أو مصدرًا دلاليًا موثقًا في محرك التقارير.")
        End If
        Dim scope As DocumentScope = Nothing
        Dim restricted As Boolean = IsDocumentScopeRestricted(ctx)
        If restricted Then
            scope = DocumentScopeFor(ctx)
        End If
        ' A restricted user with a scope passes Validate normally and is fenced by the rewrite
        ' below. A restricted user without a scope is blocked from document tables inside
        ' Validate.
        Dim safe As String = Validate(rawSql, canViewCost, restricted AndAlso scope Is Nothing, SilaAgentKnowledge.KnownObjectNames(), referenced, maxRows)
        If scope IsNot Nothing AndAlso referenced.Any(Function(r) DocumentObjects.Any(Function(d) String.Equals(d, r, StringComparison.OrdinalIgnoreCase))) Then
            safe = ScopeDocumentTables(safe, scope.Sheets, scope.OwnUserNo)
        End If
        Return safe
    End Function

    Friend NotInheritable Class DocumentScope
        Public Property Sheets As List(Of Long)
        Public Property OwnUserNo As Long
    End Class

    ' The book set and own-user filter of a restricted user; nothing when the
    ' user is branch-scoped or when the scope can not be determined.
    Private Shared Function DocumentScopeFor(ctx As SilaAgentToolContext) As DocumentScope
        ' Branch-scoped users get no scope, so Validate refuses any document table they
        ' reference.
        If SilaAgentCoreTools.SafeBool(Function() VelratoBranchSettings.IsEnabled()) AndAlso SilaTelegramAuthService.GetSecurityValue(ctx.Session, "ShowAllBranches", 1) = 0 Then
            Return Nothing
        End If
        Dim scope As New DocumentScope()
        If SilaTelegramAuthService.GetSecurityValue(ctx.Session, "ShowAllDocument", 1) = 0 Then
            ' An own-documents user with no positive UserNo has no value to filter by. They
            ' get no scope and are fenced the same way.
            If ctx.Session.UserNo <= 0 Then
                Return Nothing
            End If
            scope.OwnUserNo = ctx.Session.UserNo
        End If
        Dim sheetScope As String = SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
        If sheetScope <> "" Then
            Try
                ' When the permission condition is empty, Sheets stays Nothing, which means no
                ' book filter.
                Dim table As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT s.SheetID FROM TblSheet s WHERE (" & sheetScope & ")", New List(Of SqlParameter)(), ctx.LogContext)
                scope.Sheets = table.Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToInt64(r(0), Globalization.CultureInfo.InvariantCulture)).ToList()
            Catch
                Return Nothing
            End Try
        End If
        Return scope
    End Function

    Friend Shared Function ScopeDocumentTables(safe As String, sheets As IList(Of Long), Optional ownUserNo As Long = 0) As String
        Dim ownUserVal As String = ownUserNo.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim sheetList As String
        ' Nothing means no book filter, and documentTypeCondition then yields 1=1. An empty
        ' list becomes IN (-1), which matches no rows, instead of the invalid "IN ()". The
        ' values are Longs formatted invariantly, so only digits and signs reach the SQL text.
        If sheets IsNot Nothing Then
            If sheets.Count <> 0 Then
                sheetList = String.Join(",", sheets.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))
            Else
                sheetList = "-1"
            End If
        Else
            sheetList = ""
        End If
        Dim documentTypeCondition As Func(Of String, String) =
            Function(prefix As String) As String
                If sheets Is Nothing Then Return "1=1"
                Return prefix & "DocumentType IN (" & sheetList & ")"
            End Function
        Dim scoped As Func(Of String, String) =
            Function(table As String) As String
                If ownUserNo <= 0 Then Return "SELECT * FROM dbo." & table & " WHERE " & documentTypeCondition("")
                Select Case table.ToLowerInvariant()
                    Case "tblfatora", "tblesal", "tblqaidno", "viewfatora", "viewesal"
                        Return "SELECT * FROM dbo." & table & " WHERE " & documentTypeCondition("") & " AND SaveUser=" & ownUserVal
                    Case "tblfatoraharaka"
                        ' Line rows carry no SaveUser, so ownership comes from the header row
                        ' with the same FatoraID and DocumentType.
                        Return "SELECT x.* FROM dbo.TblFatoraHaraka x WHERE " & documentTypeCondition("x.") & " AND EXISTS(SELECT 1 FROM dbo.TblFatora p WHERE p.FatoraID=x.FatoraID AND p.DocumentType=x.DocumentType AND p.SaveUser=" & ownUserVal & ")"
                    Case "tblqaid"
                        ' Journal lines are owned through their TblQaidNo header, joined on
                        ' QaidID.
                        Return "SELECT x.* FROM dbo.TblQaid x WHERE " & documentTypeCondition("x.") & " AND EXISTS(SELECT 1 FROM dbo.TblQaidNo p WHERE p.QaidID=x.QaidID AND p.SaveUser=" & ownUserVal & ")"
                    Case Else
                        Throw New Exception("صلاحيتك على مستنداتك فقط؛ استعمل TblQaid وTblQaidNo بدل " & table & ".")
                End Select
            End Function
        ' Longer names are listed first, so the alternation tries TblFatoraHaraka before its
        ' prefix TblFatora.
        Dim alternation As String = String.Join("|", DocumentObjects.OrderByDescending(Function(name) name.Length))
        ' Example with sheets {3,5} and no own-user filter: "FROM dbo.TblFatora f" becomes
        ' "FROM (SELECT * FROM dbo.TblFatora WHERE DocumentType IN (3,5)) AS f".
        Dim pattern As New Regex("\b(FROM|JOIN)\s+(?:\[?dbo\]?\s*\.\s*)?\[?(" & alternation & ")\b\]?(?:\s+(?:AS\s+)?([A-Za-z_]\w*))?", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Regex.Replace does not rescan its own output, so the "FROM dbo.TblFatora" inserted
        ' by scoped() is not rewritten a second time. Each matched table is wrapped exactly
        ' once.
        Dim result As String = pattern.Replace(safe,
            Function(m As Match) As String
                Dim tableName As String = m.Groups(2).Value
                Dim tableAlias As String = m.Groups(3).Value
                Dim suffix As String = ""
                ' The optional alias group can capture a keyword, as in "FROM TblFatora WHERE
                ' ...". The keyword is put back after the alias, and the table name becomes
                ' the alias so references like TblFatora.Col still resolve.
                If tableAlias <> "" AndAlso ScopeKeywords.Any(Function(k) String.Equals(k, tableAlias, StringComparison.OrdinalIgnoreCase)) Then
                    suffix = " " & tableAlias
                    tableAlias = ""
                End If
                If tableAlias = "" Then
                    tableAlias = tableName
                End If
                Return m.Groups(1).Value & " (" & scoped(tableName) & ") AS " & tableAlias & suffix
            End Function)
        ' The rewrite has already run, so any document-table name still left must be either
        ' the inner "FROM dbo." of a scoped subquery or the alias after ") AS". Anything else
        ' is refused, such as a comma join or the name used in another position. The lookahead
        ' lets qualified columns like TblFatora.FatoraID pass.
        Dim bare As New Regex("\b(" & alternation & ")\b(?!\s*\.)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        For Each match As Match In bare.Matches(result)
            Dim prefix As String = result.Substring(0, match.Index)
            If Not prefix.EndsWith("FROM dbo.", StringComparison.OrdinalIgnoreCase) AndAlso Not Regex.IsMatch(prefix, "\)\s*AS\s*$", RegexOptions.IgnoreCase) Then
                Throw New Exception("صلاحياتك مقيدة بدفاتر أو بمستنداتك: اربط جداول المستندات بـ FROM/JOIN فقط (لا بالفاصلة) حتى تُفلتر بصلاحياتك.")
            End If
        Next
        Return result
    End Function

    Friend Shared Sub LogQuery(ctx As SilaAgentToolContext, sql As String, purpose As String, succeeded As Boolean, rows As Integer, errorText As String)
        ' The SQL is capped at 4000 characters in the runtime event.
        SilaAiRuntimeLogger.WriteRuntimeEvent("AGENT_READONLY_SQL", "", New Dictionary(Of String, Object)() From {
            {"request_id", If(ctx.LogContext Is Nothing, "", ctx.LogContext.RequestId)},
            {"user_no", ctx.Session.UserNo},
            {"purpose", purpose},
            {"sql", SilaAgentText.Truncate(sql, 4000)},
            {"succeeded", succeeded},
            {"rows", rows},
            {"error", errorText}
        })
        ' A history write failure is swallowed, so logging never turns a result into an error.
        ' History stores at most 900 characters of purpose and SQL combined.
        Try
            SilaUserHistoryService.WriteTelegramHistory(0, 0, "استعلام قراءة حر من مساعد سيلا", SilaAgentText.Truncate(purpose & " | " & sql, 900), ctx.LogContext)
        Catch
        End Try
    End Sub

End Class
