' Loads one queued print job into a ReportResult. It checks the job envelope first. It then tags a
' dedicated SQL connection with the job's session and does all access checks, catalog reads,
' parameter resolution, branch scoping and raw-row retrieval inside one serializable transaction.
' After commit it re-checks captured statement and catalog state and converts the raw rows into a
' typed DataTable. ReportJson later serializes the same ReportResult after repeating that
' re-check. WorkerReportRows handles catalog entries whose rows come from code rather than a SQL
' function, and FinancialStatementRows resolves the period or issue and numbers the rows.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    ''' <summary>
    ''' Envelope problems are rejected before any database work; forJson False also drops columns
    ''' flagged hidden, so the printed grid carries fewer columns than the JSON form.
    ''' </summary>
    Friend Shared Function LoadReport(cs As String, user As PrintUser, job As DataRow, Optional forJson As Boolean = True) As ReportResult
        Dim key As String = Txt(job, "ReportKey")
        ' A missing SessionID becomes Guid.Empty, which the check below rejects just like a
        ' malformed ReportKey.
        Dim sid As Guid = If(HasValue(job, "SessionID"), CType(job("SessionID"), Guid), Guid.Empty)
        If Not ReportNamePattern.IsMatch(key) OrElse sid = Guid.Empty Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        End If

        Dim p As JObject
        Try
            ' An empty Params value is read as an empty object; malformed JSON surfaces as an
            ' envelope rejection instead of a JsonException.
            p = JObject.Parse(If(Txt(job, "Params") = "", "{}", Txt(job, "Params")))
        Catch ex As JsonException
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        End Try

        ' The caller's PrintUser is changed here, before any access check, so it keeps this
        ' SessionID even when a later step rejects the job.
        user.SessionID = sid
        Dim result As New ReportResult
        ' Pooling is turned off so the connection is a fresh physical session; the read_only
        ' session key set below cannot be overwritten for the rest of that session.
        Dim builder As New SqlConnectionStringBuilder(cs) With {.Pooling = False}
        Using cn = New SqlConnection(builder.ConnectionString)
            cn.Open()
            ' The session key is set before the transaction opens, so every query below, the
            ' scalar check included, runs with it already in place.
            VelratoStoreRepository.Exec(
                cn,
                Nothing,
                "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s,@read_only=1",
                "@s",
                sid.ToString())
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                ' Exactly one context row must match the user; zero rows and duplicate rows are
                ' both treated as denied.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(cn, tx, "SELECT COUNT(*) FROM sila_web.v1_ctx() WHERE UserNo=@u",
                    "@u", user.Web.UserNo), CultureInfo.InvariantCulture) <> 1 Then
                    Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
                End If
                Dim entry = VelratoStoreRepository.Table(cn, tx, "SELECT * FROM sila_web.v1_report_catalog WHERE ReportKey=@k", "@k", key)
                ' An unknown or duplicated ReportKey gives the same permission rejection as a
                ' failed context check.
                If entry.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
                result.Entry = entry.Rows(0)
                Dim src = Txt(result.Entry, "Source"), fn = Txt(result.Entry, "FunctionName")
                ' FunctionName is pattern-checked because it is spliced into the SELECT text
                ' further down; Source must be exactly "sql" or "worker".
                If src = "sql" AndAlso Not ReportFunctionPattern.IsMatch(fn) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
                If src <> "sql" AndAlso src <> "worker" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
                ' An absent or NULL CanSeeCost counts as False, so costOnly columns are then left
                ' out.
                Dim seeCost As Boolean = HasValue(result.Entry, "CanSeeCost") AndAlso
                                         Convert.ToBoolean(result.Entry("CanSeeCost"), CultureInfo.InvariantCulture)
                ' Columns are kept in catalog order. Non-object entries and keys failing the
                ' pattern are skipped, since keys are also spliced into SQL. For example,
                ' {"key":"Cost","costOnly":true} is dropped when CanSeeCost is 0.
                For Each col In JArray.Parse(Txt(result.Entry, "Columns"))
                    Dim c = TryCast(col, JObject)
                    If c Is Nothing Then Continue For
                    Dim key2 = JsonText(c("key"))
                    If key2 Is Nothing OrElse Not ReportColumnPattern.IsMatch(key2) Then Continue For
                    If Not seeCost AndAlso JsonText(c("costOnly")) = "true" Then Continue For
                    If Not forJson AndAlso JsonText(c("hidden")) = "true" Then Continue For
                    result.Columns.Add(c)
                Next
                ' A report whose every column was filtered out is refused rather than returned
                ' empty.
                If result.Columns.Count = 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
                Dim params = JArray.Parse(Txt(result.Entry, "Params"))
                ' For financial keys, branch-kind parameters get the scope branch as their default
                ' and are hidden when branches are off or at most one is available; Rows(0)
                ' expects the scope view to return a row.
                If FinancialReportKeys.Contains(key) Then
                    result.FinancialScope = DemandFinancialPrintScope(cn, tx, user, key)
                    Dim dr = VelratoStoreRepository.Table(cn, tx,
                        "SELECT CONVERT(bigint,ScopeBranchID) ScopeBranchID,CONVERT(int,BranchesOn) BranchesOn,CONVERT(int,AvailableBranches) AvailableBranches FROM sila_web.v1_financial_scope").Rows(0)
                    For Each par In params
                        Dim po = TryCast(par, JObject)
                        If po IsNot Nothing AndAlso JsonText(po("kind")) = "branch" Then
                            po("default") = New JValue(Convert.ToInt64(Num(dr, "ScopeBranchID")))
                            po("hidden") = New JValue(Num(dr, "BranchesOn") = 0D OrElse Num(dr, "AvailableBranches") <= 1D)
                        End If
                    Next
                    ' For these two keys the scope label from DemandFinancialPrintScope is
                    ' cleared, and the branch loop below may set it again.
                    If key = "branch_compare" OrElse key = "branch_reconcile" Then
                        result.FinancialScope = ""
                    End If
                End If
                If CompanyStatementKeys.Contains(key) Then DemandCompanyStatementScope(cn, tx)
                ' The returned list lines up by index with params, which the branch loop
                ' (params(i)/shown(i)) and the @p0..@pN numbering both rely on; result.Shown is
                ' filled by name for the other readers.
                Dim shown = ResolveReportParams(params, p, Date.Today, result.Shown)
                If FinancialReportKeys.Contains(key) Then
                    For i = 0 To params.Count - 1
                        If JsonText(params(i)("kind")) = "branch" Then
                            ' A Nothing value is sent as NULL. The selection must yield exactly
                            ' one row with EffectiveBranchID >= 0. A positive ID produces a branch
                            ' label and a zero ID produces none, and the ID is stored on user for
                            ' the readers called below.
                            Dim dr = VelratoStoreRepository.Table(cn, tx, "SELECT * FROM sila_web.v1_fn_financial_branch_selection(@b) WHERE EffectiveBranchID>=0", "@b", If(shown(i), DBNull.Value)).Rows
                            If dr.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
                            result.FinancialScope = If(Convert.ToInt64(Num(dr(0), "EffectiveBranchID")) > 0,
                                                   "فرع " & Txt(dr(0), "ScopeLabel"), "")
                            user.StatementBranchID = Convert.ToInt64(Num(dr(0), "EffectiveBranchID"))
                        End If
                    Next
                End If
                Dim colKeys = result.Columns.Select(Function(col) JsonText(col("key"))).ToList()
                Dim raw As DataTable
                ' Row sources are tried in this order: statement reports, captured catalog, SQL
                ' function, studio native statement, then other worker reports. Only the
                ' captured-catalog and SQL paths apply the requested sort.
                If IsStatementReport(key) Then
                    result.NativeStatement = ReadNativeStatementReport(cn, tx, cs, user, key, result.Shown)
                    raw = result.NativeStatement.CatalogRows()
                ElseIf UsesCapturedCatalog(key) Then
                    raw = ReadCapturedCatalog(cn, tx, cs, user, key, result)
                    Dim order = ReportOrder(colKeys, Txt(result.Entry, "DefaultSort"),
                                            JsonText(p("sort")), JsonText(p("dir")))
                    raw.DefaultView.Sort = order
                    ' The sort is applied through DefaultView and materialised with ToTable, since
                    ' the captured rows arrive unsorted.
                    raw = raw.DefaultView.ToTable()
                ElseIf src = "sql" Then
                    Dim order = ReportOrder(colKeys, Txt(result.Entry, "DefaultSort"),
                                            JsonText(p("sort")), JsonText(p("dir")))
                    Dim stmtParams As New List(Of Object)
                    Dim paramNames As New List(Of String)
                    ' The names and values go into one flat list: with two shown values the call
                    ' text ends "(@p0,@p1)", and the arguments are
                    ' "@p0",v0,"@p1",v1,"@max",ReportPrintMaxRows+1.
                    For i = 0 To shown.Count - 1
                        paramNames.Add("@p" & i.ToString(CultureInfo.InvariantCulture))
                        stmtParams.Add("@p" & i.ToString(CultureInfo.InvariantCulture))
                        stmtParams.Add(If(shown(i), DBNull.Value))
                    Next
                    stmtParams.Add("@max")
                    stmtParams.Add(ReportPrintMaxRows + 1) ' زيادة واحدة لكشف التقطيع
                    ' Only pattern-checked identifiers and the ReportOrder result are
                    ' concatenated; every value goes in as a parameter.
                    raw = VelratoStoreRepository.Table(cn, tx,
                        "SELECT TOP(@max) " & String.Join(",", colKeys.Select(Function(k) "[" & k & "]")) &
                        " FROM sila_web.[" & fn & "](" & String.Join(",", paramNames) & ") ORDER BY " & order,
                        stmtParams.ToArray())
                ElseIf IsStudioNativeStatementKey(key) Then
                    Dim statement = NativeStatementWorkerReport(cs, key, result.Shown, user)
                    raw = statement.Raw
                    result.FinancialScope = statement.FinancialScope
                Else
                    raw = WorkerReportRows(cs, key, result.Shown, user)
                End If
                If IsStatementReport(key) Then
                    ' The currency name is read from the first totals row, so CatalogTotals is
                    ' expected to return at least one row.
                    result.StatementTotals = result.NativeStatement.CatalogTotals()
                    result.StatementCurrencyName = Txt(result.StatementTotals.Rows(0), "CurrName")
                End If
                result.Raw = raw
                ' Only the SQL path caps its read at max+1 rows, so one extra row marks truncation
                ' there; other sources may return any count.
                result.Truncated = raw.Rows.Count > ReportPrintMaxRows
                tx.Commit()
            End Using
        End Using
        ' These checks run after commit; a rejection here discards an already read result.
        If result.NativeStatement IsNot Nothing AndAlso
           Not SilaScopedAccountBalance.IsWebStatementCurrent(result.NativeStatement) Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        DemandCapturedCatalogCurrent(result)
        ' Numeric catalog types map to Decimal, "int" to Long and everything else to String; a
        ' column with no type counts as "text".
        Dim fmt = DateFormat()
        For Each col In result.Columns
            Dim ct = If(JsonText(col("type")), "text")
            result.Data.Columns.Add(JsonText(col("key")),
               If(ReportNumericTypes.Contains(ct), GetType(Decimal), If(ct = "int", GetType(Long), GetType(String))))
        Next
        ' At most ReportPrintMaxRows rows are copied. Missing or NULL source values stay DBNull;
        ' dates use DateFormat(), and True becomes a check mark while False becomes empty text.
        For i = 0 To Math.Min(result.Raw.Rows.Count, ReportPrintMaxRows) - 1
            Dim src = result.Raw.Rows(i)
            Dim dst = result.Data.NewRow()
            For Each col In result.Columns
                Dim k = JsonText(col("key")), ct = If(JsonText(col("type")), "text")
                If Not HasValue(src, k) Then Continue For
                Dim v As Object = src(k)
                If ReportNumericTypes.Contains(ct) Then
                    dst(k) = Convert.ToDecimal(v, CultureInfo.InvariantCulture)
                ElseIf ct = "int" Then
                    dst(k) = Convert.ToInt64(v, CultureInfo.InvariantCulture)
                ElseIf TypeOf v Is Date Then
                    dst(k) = CDate(v).ToString(fmt, CultureInfo.InvariantCulture)
                ElseIf TypeOf v Is Boolean Then
                    dst(k) = If(CBool(v), "✓", "")
                Else
                    dst(k) = Convert.ToString(v, CultureInfo.InvariantCulture)
                End If
            Next
            result.Data.Rows.Add(dst)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Shared by LoadReport and ReportJson, so captured account and catalog authority is checked
    ''' again each time the result is used, not only when it is loaded.
    ''' </summary>
    Private Shared Sub DemandCapturedCatalogCurrent(result As ReportResult)
        If result.NativeAccount IsNot Nothing AndAlso
           Not SilaScopedAccountBalance.IsAccountReportCurrent(result.NativeAccount) Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        If result.NativeCatalogContext IsNot Nothing Then
            SilaReportStudioService.DemandCurrentAuthority(result.NativeCatalogContext)
        End If
    End Sub

    ''' <summary>
    ''' Numbers become strings with three decimals (12.5 gives "12.500"), dates become yyyy-MM-dd,
    ''' booleans stay JSON booleans and missing values become null; the output is compact
    ''' {"rows":[...],"truncated":bool}.
    ''' </summary>
    Friend Shared Function ReportJson(result As ReportResult) As String
        DemandCapturedCatalogCurrent(result)
        Dim rows As New JArray
        For i = 0 To Math.Min(result.Raw.Rows.Count, ReportPrintMaxRows) - 1
            Dim src = result.Raw.Rows(i), dst As New JObject
            For Each col In result.Columns
                Dim k = JsonText(col("key")), ct = If(JsonText(col("type")), "text")
                If Not HasValue(src, k) Then dst(k) = JValue.CreateNull() : Continue For
                Dim v As Object = src(k)
                If ReportNumericTypes.Contains(ct) Then
                    dst(k) = Convert.ToDecimal(v, CultureInfo.InvariantCulture).ToString("0.000", CultureInfo.InvariantCulture)
                ElseIf ct = "int" Then
                    dst(k) = Convert.ToInt64(v, CultureInfo.InvariantCulture)
                ElseIf TypeOf v Is Date Then
                    dst(k) = CDate(v).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                ElseIf TypeOf v Is Boolean Then
                    dst(k) = CBool(v)
                Else
                    dst(k) = Convert.ToString(v, CultureInfo.InvariantCulture)
                End If
            Next
            rows.Add(dst)
        Next
        Return (New JObject From {{"rows", rows}, {"truncated", result.Truncated}}).ToString(Formatting.None)
    End Function

    ''' <summary>
    ''' Studio native statement keys are handled first; the three financial statement keys each pick
    ''' one table from the same package, and any other key is reported as not available.
    ''' </summary>
    Friend Shared Function WorkerReportRows(cs As String, key As String,
                                            shown As Dictionary(Of String, Object),
                                            user As PrintUser) As DataTable
        If IsStudioNativeStatementKey(key) Then
            Return NativeStatementWorkerReport(cs, key, shown, user).Raw
        End If

        Select Case key
            Case "financial_position"
                Return FinancialStatementRows(cs, shown, Function(p) p.FinancialPosition)
            Case "income_statement"
                Return FinancialStatementRows(cs, shown, Function(p) p.ProfitLossAndOci)
            Case "cash_flow"
                Return FinancialStatementRows(cs, shown, Function(p) p.CashFlows)
            Case Else
                Throw New SilaWebRejection("WEB_REPORT_NOT_AVAILABLE", "")
        End Select
    End Function

    Private Shared Function FinancialStatementRows(cs As String,
                                                   shown As Dictionary(Of String, Object),
                                                   pick As Func(Of SilaFinancialStatementPackageResult, DataTable)) As DataTable
        ' All four financial statement tables must exist in the company database; otherwise the
        ' report is not ready and the caller gets a setup message.
        If Convert.ToInt32(Scalar(cs,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFinancialStatementPeriod',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFinancialStatementAccountMap',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFinancialStatementLine',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblCashFlowAccountMap',N'U') IS NOT NULL THEN 1 ELSE 0 END"),
            CultureInfo.InvariantCulture) <> 1 Then
            Throw New SilaWebRejection("WEB_REPORT_NOT_READY",
                "القوائم المالية غير مهيأة في هذه الشركة بعد. تُعد من شاشة القوائم المالية في سيلا.")
        End If

        Dim periodID As Long = 0
        ' A missing, Nothing, zero or negative period_id falls back to the latest non-deleted
        ' period by ToDate, with ties broken by the highest PeriodID.
        If shown.ContainsKey("period_id") AndAlso shown("period_id") IsNot Nothing Then
            periodID = CLng(Convert.ToInt64(shown("period_id"), CultureInfo.InvariantCulture))
        End If
        If periodID <= 0 Then
            Dim defaultPeriod = Scalar(cs, "SELECT TOP(1) PeriodID FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)<>1 ORDER BY ToDate DESC,PeriodID DESC")
            If defaultPeriod Is Nothing OrElse defaultPeriod Is DBNull.Value Then
                Throw New SilaWebRejection("WEB_REPORT_NOT_READY",
                    "القوائم المالية غير مهيأة في هذه الشركة بعد. تُعد من شاشة القوائم المالية في سيلا.")
            End If
            periodID = Convert.ToInt64(defaultPeriod, CultureInfo.InvariantCulture)
        End If

        Dim issueID As Long = 0
        If shown.ContainsKey("issue_id") AndAlso shown("issue_id") IsNot Nothing Then
            issueID = CLng(Convert.ToInt64(shown("issue_id"), CultureInfo.InvariantCulture))
        End If

        Dim package As SilaFinancialStatementPackageResult
        ' A positive issue must belong to the chosen period and loads the approved package;
        ' otherwise a read-only draft is built from the period's request.
        If issueID > 0 Then
            If Convert.ToInt32(Scalar(cs, "SELECT COUNT(1) FROM dbo.TblFinancialStatementIssue WHERE IssueID=@i AND PeriodID=@p", "@i", issueID, "@p", periodID), CultureInfo.InvariantCulture) <> 1 Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "IssueID")
            End If
            package = SilaFinancialStatementsService.LoadApproved(issueID)
        Else
            Dim req = SilaFinancialStatementsService.GetRequestForPeriod(periodID)
            If req Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "PeriodID")
            If shown.ContainsKey("display_scale") AndAlso shown("display_scale") IsNot Nothing Then
                Dim scale As Long = CLng(Convert.ToInt64(shown("display_scale"), CultureInfo.InvariantCulture))
                ' Only scales 1 and 1000 are applied; any other value leaves the request's own
                ' DisplayScale in place.
                If scale = 1L OrElse scale = 1000L Then req.DisplayScale = scale
            End If
            package = SilaFinancialStatementsService.BuildDraftReadOnly(req)
        End If

        ' A missing package or a missing selected table is reported as not ready, using the
        ' package's ValidationMessage when a package exists.
        Dim source As DataTable = If(package Is Nothing, Nothing, pick(package))
        If source Is Nothing Then Throw New SilaWebRejection("WEB_REPORT_NOT_READY", If(package Is Nothing, "القوائم المالية غير مهيأة في هذه الشركة بعد. تُعد من شاشة القوائم المالية في سيلا.", package.ValidationMessage))
        ' يضاف إلى الجدول المنسوخ ترقيم تتابعي للصفوف.
        Dim res As DataTable = source.Copy()
        res.Columns.Add("RowNo", GetType(Long))
        For r = 0 To res.Rows.Count - 1
            ' RowNo is 1-based and follows the package table's own row order, so the first row
            ' gets 1.
            res.Rows(r)("RowNo") = r + 1
        Next
        Return res
    End Function
End Class
