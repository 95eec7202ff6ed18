' Stores the outcome of a failed request run. Fail turns the exception into an error code and an
' optional field. It then either reschedules the pending sila_web.Request row or marks it failed
' with a cleaned message and a shortened stack, and AuditWorker writes an audit entry for it.
' Every update matches State='pending', or State='failed' for the message, so a row already moved
' out of that state is left alone. COL_LENGTH checks let the same statements run whether or not
' the ErrorMessage and Detail columns exist.
Imports System.Data.SqlClient
Imports System.Text
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' attempts is the count before this run. Each retry path adds one to Attempts and sets
    ''' NextAttemptUtc, and the final path sets State='failed'. Each call opens its own connection
    ''' from connectionString.
    ''' </summary>
    Private Shared Sub Fail(connectionString As String, request As Guid, attempts As Integer,
                             ex As Exception)
        Dim rejected = TryCast(ex, SilaWebRejection)
        Dim sql = TryCast(ex, SqlException)
        ' Only SQL errors with a listed Number, or rejections carrying FinancialTxnBusyCode, count
        ' as transient and get the short backoff below.
        Dim transient =
            (sql IsNot Nothing AndAlso
             {1205, -2, 1222, 51000, 51420, 51421}.Contains(sql.Number)) OrElse
            (rejected IsNot Nothing AndAlso
             rejected.Code = FinancialTxnBusyCode)
        ' A rejection keeps its own code and field. An InvalidOperationException whose message
        ' starts with "WEB_" uses that message as the code. An unrecognized exception becomes
        ' "WEB_IMPORT_" plus its type name, for example "WEB_IMPORT_IOException".
        Dim code As String
        Dim field = ""
        If rejected IsNot Nothing Then
            code = rejected.Code
            field = rejected.Field
        ElseIf TypeOf ex Is SilaBookOnLoanException Then
            code = BookOnLoanCode
            field = ex.Message
        ElseIf TypeOf ex Is InvalidOperationException AndAlso
               ex.Message.StartsWith("WEB_", StringComparison.Ordinal) Then
            code = ex.Message
        ElseIf TypeOf ex Is InvalidOperationException AndAlso
               ex.Message.StartsWith("STORE_FISCAL_DATABASE_LOCKED", StringComparison.Ordinal) Then
            code = "WEB_FISCAL_DATABASE_LOCKED"
        ElseIf TypeOf ex Is UnauthorizedAccessException Then
            code = "WEB_PERMISSION_DENIED"
        ElseIf TypeOf ex Is DBConcurrencyException Then
            code = "WEB_DOCUMENT_CHANGED"
        Else
            code = "WEB_IMPORT_" & ex.GetType().Name
        End If
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' Offline-dependency and WEB_COUNT_CONTEXT rejections are retried every 30 seconds
            ' while attempts+1 stays below 2880. They are audited only on the first deferral, so
            ' repeated retries add no further audit rows.
            If rejected IsNot Nothing AndAlso
               (rejected.Code = OfflineDependencyCode OrElse
                rejected.Code = "WEB_COUNT_CONTEXT") AndAlso
               attempts + 1 < 2880 Then
                VelratoStoreRepository.Exec(
                    c, Nothing,
                    "UPDATE sila_web.Request SET Attempts=Attempts+1,NextAttemptUtc=DATEADD(second,30,SYSUTCDATETIME()) WHERE RequestID=@id AND State='pending'",
                    "@id", request)
                If attempts = 0 Then _
                    AuditWorker(c, request, "request_deferred", code, field, 30)
                Return
            End If
            If transient AndAlso attempts + 1 < 3 Then
                ' With attempts 0 the wait is 5 seconds, and with attempts 1 it is 30 seconds.
                ' With attempts 2, attempts+1 is 3, the check fails, and the request falls through
                ' to be marked failed.
                Dim d = {5, 30, 120}(Math.Min(2, attempts))
                VelratoStoreRepository.Exec(
                    c, Nothing,
                    "UPDATE sila_web.Request SET Attempts=Attempts+1,NextAttemptUtc=DATEADD(second,@d,SYSUTCDATETIME()) WHERE RequestID=@id AND State='pending'",
                    "@d", d, "@id", request)
                If attempts = 0 Then _
                    AuditWorker(c, request, "request_deferred", code, field, d)
                Return
            End If
            ' The code is cut to 150 characters and the field to ImportMaxDocumentRows characters
            ' before they are stored.
            VelratoStoreRepository.Exec(
                c, Nothing,
                "UPDATE sila_web.Request SET State='failed',ErrorCode=@c,ErrorField=@f,Attempts=Attempts+1,ProcessedUtc=SYSUTCDATETIME() WHERE RequestID=@id AND State='pending'",
                "@c", code.Substring(0, Math.Min(150, code.Length)),
                "@f", field.Substring(0, Math.Min(ImportMaxDocumentRows, field.Length)),
                "@id", request)
            Dim m = SanitizeError(ex)
            ' For batch-count rejections, a non-empty refusal sentence, capped at 1000 characters,
            ' replaces the cleaned exception message.
            If rejected IsNot Nothing AndAlso rejected.Code = BatchCountRejectedCode Then
                Dim detail = CountRefusalSentence(rejected)
                If detail.Length > 0 Then _
                    m = detail.Substring(0, Math.Min(1000, detail.Length))
            End If
            ' This runs only when the ErrorMessage column exists, and it touches only a row
            ' already in the failed state.
            VelratoStoreRepository.Exec(
                c, Nothing,
                "IF COL_LENGTH(N'sila_web.Request',N'ErrorMessage') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.Request SET ErrorMessage=@m,ErrorStack=@s WHERE RequestID=@id AND State=''failed''',N'@m nvarchar(1000),@s nvarchar(max),@id uniqueidentifier',@m=@m,@s=@s,@id=@id",
                "@m", m,
                "@s", TopFrames(ex),
                "@id", request)
            AuditWorker(c, request, "request_failed", code, field, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Detail is compact JSON such as
    ''' {"by":"worker","code":"WEB_X","field":"","retry_in_seconds":30}, and retry_in_seconds is
    ''' left out when delaySeconds is 0. The actor is the request's UserNo, and INSERT…SELECT adds
    ''' nothing if the request row is absent.
    ''' </summary>
    Private Shared Sub AuditWorker(c As SqlConnection, request As Guid, action As String,
                                     code As String, field As String, delaySeconds As Integer)
        Dim j As New JObject(
            New JProperty("by", "worker"),
            New JProperty("code", If(code, "")),
            New JProperty("field", If(field, "")))
        If delaySeconds > 0 Then j.Add("retry_in_seconds", CType(delaySeconds, JToken))
        VelratoStoreRepository.Exec(
            c, Nothing,
            "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL INSERT sila_web.Audit(Actor,Action,EntityID) SELECT UserNo,@a,CONVERT(nvarchar(100),RequestID) FROM sila_web.Request WHERE RequestID=@id ELSE EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) SELECT UserNo,@a,CONVERT(nvarchar(100),RequestID),@d FROM sila_web.Request WHERE RequestID=@id',N'@a nvarchar(60),@d nvarchar(max),@id uniqueidentifier',@a=@a,@d=@d,@id=@id",
            "@a", action, "@d", j.ToString(Newtonsoft.Json.Formatting.None), "@id", request)
    End Sub

    ''' <summary>
    ''' The message is cut at the earliest marker found, and key=value pairs shaped like a
    ''' connection string are masked. For example, "Server=db1;Password='x y'" becomes
    ''' "Server=***;Password=***". Runs of whitespace are then collapsed. A SqlException gets a "SQL
    ''' &lt;number&gt;: " prefix, an empty result falls back to the type name, and the output is
    ''' capped at 1000 characters.
    ''' </summary>
    Friend Shared Function SanitizeError(ex As Exception) As String
        If ex Is Nothing Then Return ""
        Dim sql = TryCast(ex, SqlException)
        Dim m = If(ex.Message, "")
        For Each marker In {"Statement:", "CommandText", "Statement(s):"}
            Dim at = m.IndexOf(marker, StringComparison.OrdinalIgnoreCase)
            If at >= 0 Then m = m.Substring(0, at)
        Next
        m = System.Text.RegularExpressions.Regex.Replace(m,
            "(?i)\b(password|pwd|user\s*id|uid|data\s*source|server|initial\s*catalog|" &
            "database|address|addr|network\s*address)\s*=\s*(""[^""]*""|'[^']*'|[^;,\s]*)",
            "$1=***")
        m = System.Text.RegularExpressions.Regex.Replace(m, "\s+", " ").Trim()
        If sql IsNot Nothing Then _
            m = "SQL " & sql.Number.ToString(Globalization.CultureInfo.InvariantCulture) & ": " & m
        If m = "" Then m = ex.GetType().Name
        Return If(m.Length > 1000, m.Substring(0, 1000), m)
    End Function

    ''' <summary>
    ''' The walk covers the exception and at most three inner exceptions. Each one adds its full
    ''' type name and up to 12 non-blank stack lines. The walk stops once MAX characters are
    ''' reached, and the result is cut to MAX.
    ''' </summary>
    Friend Shared Function TopFrames(ex As Exception) As String
        Const MAX = ImportMaxCellChars
        Dim s As New StringBuilder()
        Dim current = ex
        Dim depth = 0
        Do While current IsNot Nothing AndAlso depth < 4 AndAlso s.Length < MAX
            If depth > 0 Then s.Append("--- inner: ")
            s.AppendLine(current.GetType().FullName)
            ' CRLF is normalized to LF so that a single split character handles both line-ending
            ' styles.
            Dim frames = (If(current.StackTrace, "").Replace(vbCrLf, vbLf).Split(CChar(vbLf))) _
                .Where(Function(l) l.Trim() <> "").Take(12)
            For Each a In frames
                s.AppendLine(a.TrimEnd())
            Next
            current = current.InnerException
            depth += 1
        Loop
        Dim r = s.ToString().TrimEnd()
        Return If(r.Length <= MAX, r, r.Substring(0, MAX))
    End Function

End Class
