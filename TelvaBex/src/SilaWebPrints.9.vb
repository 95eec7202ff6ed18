' Shared helpers for the print path: per-currency statement totals, the scoped balance label
' printed on receipts, and non-pooled SQL connections bound to the web session. They also build an
' authority fingerprint that is read before rendering and compared again inside the print
' transaction. Most failures end in a SilaWebRejection, usually WEB_PERMISSION_DENIED, instead of
' partial data. The row readers HasValue, Txt, TxtOr, Num and DateText turn a missing column or
' DBNull into an empty string, a fallback or zero, so callers do not test for nulls.
' CaptureFinancialAuthority and DemandUnchangedFinancialAuthority must get the same user for their
' strings to match when nothing has changed.
Imports System.Text.Json
Imports DevExpress.XtraReports.UI

Partial Public NotInheritable Class SilaWebPrints

    ''' <summary>
    ''' Calls the statement function once per target currency, with only the currency argument
    ''' changed, and returns one Opening/Period/Closing row per currency kept. fn is checked against
    ''' two fixed names because it is joined straight into the SQL text.
    ''' </summary>
    Private Shared Function ReadStatementPrintTotals(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As PrintUser, fn As String, parameters As Newtonsoft.Json.Linq.JArray, values As List(Of Object)) As DataTable
        If fn <> "v1_fn_account_statement_report" AndAlso fn <> "v1_fn_cashbox_statement" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Dim currencyOrdinal As Integer = -1
        ' When several parameters have kind "currency", the last one wins.
        For i = 0 To parameters.Count - 1
            If JsonText(parameters(i)("kind")) = "currency" Then currencyOrdinal = i
        Next
        If currencyOrdinal < 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        ' A null or DBNull currency value becomes 0, which asks for every currency.
        Dim requestedCurrency As Long = 0
        If values(currencyOrdinal) IsNot Nothing AndAlso Not IsDBNull(values(currencyOrdinal)) Then
            requestedCurrency = Convert.ToInt64(values(currencyOrdinal), Globalization.CultureInfo.InvariantCulture)
        End If
        ' With @c=0 this lists every currency not marked deleted, base currency first. With a
        ' nonzero id it returns that row only, whatever its Del flag.
        Dim currencies = VelratoStoreRepository.Table(c, tx, "SELECT CurrID,CurrName FROM dbo.TblCurrency WHERE CurrID=@c OR (@c=0 AND ISNULL(Del,0)=0) ORDER BY CASE WHEN CurrID=@base THEN 0 ELSE 1 END,CurrID", "@c", requestedCurrency, "@base", user.SysCurrID)
        Dim targets As New List(Of KeyValuePair(Of Long, String))()
        ' In all-currency mode the first target is key 0 with the system currency name, and the
        ' base currency row is skipped below so it is not listed twice. Example: base 1 and
        ' currencies 1, 2, 3 give targets (0, base name), (2, …), (3, …).
        If requestedCurrency = 0 Then targets.Add(New KeyValuePair(Of Long, String)(0, user.SysCurrName))
        For Each row As DataRow In currencies.Rows
            Dim currencyId = Convert.ToInt64(Num(row, "CurrID"))
            If requestedCurrency = 0 AndAlso currencyId = user.SysCurrID Then Continue For
            targets.Add(New KeyValuePair(Of Long, String)(currencyId, Txt(row, "CurrName")))
        Next
        ' Only reached when a specific id matched no currency row.
        If targets.Count = 0 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Dim result As New DataTable()
        result.Columns.Add("CurrID", GetType(Long))
        result.Columns.Add("CurrName", GetType(String))
        result.Columns.Add("Opening", GetType(Decimal))
        result.Columns.Add("Period", GetType(Decimal))
        result.Columns.Add("Closing", GetType(Decimal))
        For Each target In targets
            Dim args As New List(Of String)()
            Dim values2 As New List(Of Object)()
            ' Parameters are rebuilt as @p0..@pN in the same order as values, as name/value pairs.
            ' The currency slot gets the target key and Nothing becomes DBNull.
            For i = 0 To values.Count - 1
                Dim token = "@p" & i.ToString(Globalization.CultureInfo.InvariantCulture)
                args.Add(token)
                values2.Add(token)
                values2.Add(If(i = currencyOrdinal, CType(target.Key, Object), If(values(i), DBNull.Value)))
            Next
            ' Rows with RowNo=0 count as opening balance and all others as period movement.
            ' Closing is the sum over all rows, so it equals Opening + Period.
            Dim totals = VelratoStoreRepository.Table(c, tx, "SELECT COUNT_BIG(*) AS RowsCount,SUM(CASE WHEN RowNo=0 THEN Debit-Credit ELSE 0 END) AS Opening,SUM(CASE WHEN RowNo<>0 THEN Debit-Credit ELSE 0 END) AS Period,SUM(Debit-Credit) AS Closing FROM sila_web.[" & fn & "](" & String.Join(",", args) & ")", values2.ToArray())
            If totals.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
            ' An empty result rejects only for the first target. Later currencies with no rows are
            ' skipped.
            If Num(totals.Rows(0), "RowsCount") = 0 Then
                If result.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
            Else
                Dim r = totals.Rows(0)
                ' The first target always adds a row. A later one is kept only if its opening or
                ' period is nonzero; for example a currency with opening 0 and period 0 is
                ' dropped, since its closing is then also 0.
                If result.Rows.Count = 0 OrElse Num(r, "Opening") <> 0 OrElse Num(r, "Period") <> 0 Then result.Rows.Add(target.Key, target.Value, Num(r, "Opening"), Num(r, "Period"), Num(r, "Closing"))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the account tree balance in currId, or in the system currency when currId &lt;= 0.
    ''' As a side effect it fills user.BalanceScopeLabel and BalanceScopeBranchID. Both are reset
    ''' first, so any Nothing result leaves them empty and BalanceBranchPrefix then adds nothing.
    ''' Only SilaWebRejection is caught; other exceptions propagate.
    ''' </summary>
    Friend Shared Function PrintableTreeMelsavel(cs As String, user As PrintUser, treeId As Long, currId As Long) As Decimal?
        user.BalanceScopeLabel = ""
        user.BalanceScopeBranchID = 0
        If treeId <= 0 OrElse user.SessionID = Guid.Empty Then Return Nothing
        Try
            Using c As SqlClient.SqlConnection = OpenFinancialPrintConnection(cs, user)
                ' Only the success path commits. Every early Return disposes the transaction
                ' without a commit.
                Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                    Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT * FROM sila_web.v1_fn_account_currency_scope_balance(@t,@c)", "@t", treeId, "@c", If(currId > 0, currId, user.SysCurrID))
                    ' Any result other than one row marked "complete" with an Amount is treated as
                    ' no balance.
                    If rows.Rows.Count <> 1 OrElse Txt(rows.Rows(0), "BalanceState") <> "complete" OrElse Not HasValue(rows.Rows(0), "Amount") Then Return Nothing
                    user.BalanceScopeLabel = Txt(rows.Rows(0), "ScopeLabel")
                    user.BalanceScopeBranchID = Convert.ToInt64(Num(rows.Rows(0), "ScopeBranchID"))
                    Dim amount = Num(rows.Rows(0), "Amount")
                    tx.Commit()
                    Return amount
                End Using
            End Using
        Catch ex As SilaWebRejection
            Return Nothing
        End Try
    End Function

    Private Shared Function BalanceBranchPrefix(user As PrintUser) As String
        ' A prefix needs both a positive branch id and a nonblank label.
        If user Is Nothing OrElse user.BalanceScopeBranchID <= 0 OrElse String.IsNullOrWhiteSpace(user.BalanceScopeLabel) Then Return ""
        Return "فرع " & user.BalanceScopeLabel.Trim() & " — "
    End Function

    Private Shared Sub ApplyScopedBalanceLabel(report As XtraReport, cs As String, user As PrintUser, treeId As Long, currId As Long, currencyName As String)
        Dim amount = PrintableTreeMelsavel(cs, user, treeId, currId)
        ' Cleared first, so a missing balance prints blank instead of an earlier value.
        SetParam(report, "LblTreeMelsavel", "")
        If amount.HasValue Then
            ' Zero or positive amounts use the "owed by you" wording and negatives the "owed to
            ' you" wording. The number keeps its sign and uses N3 in the current culture; for
            ' example 1250.5 gives "1,250.500" under en-US.
            Dim labelText = If(amount.Value >= 0, "الرصيد عليكـم عند طباعة الإيصال : [ ", "الرصيد لـكـم عند طباعة الإيصال : [ ") & amount.Value.ToString("N3", System.Globalization.CultureInfo.CurrentCulture) & " ] " & currencyName
            SetParam(report, "LblTreeMelsavel", BalanceBranchPrefix(user) & labelText)
            Dim control = DirectCast(report, XRControl).FindControl("XrLblTreeMelsavel", True)
            ' Red for zero or positive, green for negative. The colour is set only if the report
            ' has that control.
            If control IsNot Nothing Then control.ForeColor = If(amount.Value >= 0, Color.Red, Color.Green)
        End If
    End Sub

    Private Shared Function PrintConnectionString(cs As String) As String
        ' Pooling is off so each print connection opens its own server session for the
        ' session-context key.
        Dim builder As New SqlClient.SqlConnectionStringBuilder(cs) With {.Pooling = False}
        Return builder.ConnectionString
    End Function

    Private Shared Sub BindPrintSession(c As SqlClient.SqlConnection, session As Guid)
        ' With an empty session nothing is bound, and ReadFinancialAuthority then returns only the
        ' privacy stamp.
        If session = Guid.Empty Then Return
        VelratoStoreRepository.Exec(c, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s,@read_only=1", "@s", session.ToString())
    End Sub

    ''' <summary>
    ''' Returns "" when classification is off for the program, the setting column is absent, or the
    ''' mode is 0. Mode 1 needs the snapshot state table and exactly one Generation row and yields
    ''' "privacy:&lt;generation&gt;". Any other mode rejects.
    ''' </summary>
    Private Shared Function ReadPrintPrivacyStamp(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As PrintUser) As String
        If user IsNot Nothing AndAlso Not SilaDocumentClassification.IsEnabled(user.Prog) Then Return ""
        ' COL_LENGTH returns NULL when the column does not exist.
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled')")) Then Return ""
        Dim mode = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(DocumentClassificationEnabled,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)"), Globalization.CultureInfo.InvariantCulture)
        If mode = 0 Then Return ""
        If mode <> 1 OrElse IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID(N'dbo.TblDocumentClassificationSnapshotState',N'U')")) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Dim generation = VelratoStoreRepository.Table(c, tx, "SELECT Generation FROM dbo.TblDocumentClassificationSnapshotState WHERE Id=1")
        If generation.Rows.Count <> 1 OrElse Not HasValue(generation.Rows(0), "Generation") Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Return "privacy:" & Txt(generation.Rows(0), "Generation")
    End Function

    ''' <summary>
    ''' Builds a fingerprint: the privacy stamp followed by epoch, native generation, scope branch
    ''' id and scope label, joined with "|". It falls back to the privacy stamp alone when there is
    ''' no session, either scope object is missing, or the join does not give exactly one row.
    ''' </summary>
    Private Shared Function ReadFinancialAuthority(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As PrintUser) As String
        Dim privacy As String = ReadPrintPrivacyStamp(c, tx, user)
        If user.SessionID = Guid.Empty Then Return privacy
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID(N'sila_web.v1_financial_scope')")) OrElse
           IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID(N'sila_web.v1_native_scope_identity')")) Then Return privacy
        Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT CONVERT(nvarchar(36),n.Epoch) Epoch,n.NativeGeneration,s.ScopeBranchID,s.ScopeLabel FROM sila_web.v1_native_scope_identity i JOIN sila_web.NativeReadSync n ON n.UserNo=i.UserNo CROSS JOIN sila_web.v1_financial_scope s WHERE i.UserNo=@u AND i.SessionID=@session", "@u", user.Web.UserNo, "@session", user.SessionID)
        If rows.Rows.Count <> 1 Then Return privacy
        Dim r = rows.Rows(0)
        Return privacy & "|" & Txt(r, "Epoch") & "|" & Txt(r, "NativeGeneration") & "|" & Txt(r, "ScopeBranchID") & "|" & Txt(r, "ScopeLabel")
    End Function

    ''' <summary>
    ''' Reads outside any transaction, on a session-bound unpooled connection. The string is meant
    ''' to be passed back later to DemandUnchangedFinancialAuthority.
    ''' </summary>
    Private Shared Function CaptureFinancialAuthority(cs As String, user As PrintUser) As String
        Using c As New SqlClient.SqlConnection(PrintConnectionString(cs))
            c.Open()
            BindPrintSession(c, user.SessionID)
            Return ReadFinancialAuthority(c, Nothing, user)
        End Using
    End Function

    ''' <summary>
    ''' Any difference rejects, including the scope row appearing or disappearing, because that
    ''' changes the string's shape.
    ''' </summary>
    Private Shared Sub DemandUnchangedFinancialAuthority(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As PrintUser, expected As String)
        If ReadFinancialAuthority(c, tx, user) <> expected Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
    End Sub

    ''' <summary>
    ''' The caller owns the returned open connection. It requires a nonempty session, exactly one
    ''' v1_ctx row for the user and an existing v1_financial_scope. On any failure the connection is
    ''' disposed before the exception is rethrown.
    ''' </summary>
    Private Shared Function OpenFinancialPrintConnection(cs As String, user As PrintUser) As SqlClient.SqlConnection
        If user.SessionID = Guid.Empty Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Dim builder As New SqlClient.SqlConnectionStringBuilder(cs) With {.Pooling = False}
        Dim c As New SqlClient.SqlConnection(builder.ConnectionString)
        Try
            c.Open()
            VelratoStoreRepository.Exec(c, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s,@read_only=1", "@s", user.SessionID.ToString())
            If Convert.ToInt32(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COUNT(*) FROM sila_web.v1_ctx() WHERE UserNo=@u", "@u", user.Web.UserNo), Globalization.CultureInfo.InvariantCulture) <> 1 OrElse
               IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.v1_financial_scope')")) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
            Return c
        Catch
            c.Dispose()
            Throw
        End Try
    End Function

    Private Shared Sub DemandCompanyStatementScope(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction)
        ' When the selection function does not exist, the defaults (branches off, see all) let the
        ' check pass.
        Dim selected = VelratoStoreRepository.Table(c, tx, "IF OBJECT_ID(N'sila_web.v1_fn_financial_branch_selection',N'IF') IS NULL SELECT CONVERT(int,0) BranchesOn,CONVERT(int,1) SeeAllBranches ELSE SELECT CONVERT(int,ISNULL(BranchesOn,0)) BranchesOn,CONVERT(int,ISNULL(SeeAllBranches,0)) SeeAllBranches FROM sila_web.v1_fn_financial_branch_selection(NULL)")
        If selected.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        ' Rejects only when branches are on and the user cannot see every branch.
        If Num(selected.Rows(0), "BranchesOn") <> 0 AndAlso Num(selected.Rows(0), "SeeAllBranches") = 0 Then
            Throw New SilaWebRejection("WEB_REPORT_NOT_AVAILABLE", "القوائم المالية الكبرى تُعرض للشركة كلها، وصلاحيتك على فروع محددة. يطلبها من يملك صلاحية كل الفروع.")
        End If
    End Sub

    ''' <summary>
    ''' Requires exactly one context row for the user and exactly one ready scope row for the report
    ''' key. It stores the scope branch in user.StatementBranchID and returns "" when company-wide
    ''' (branch &lt;= 0), or "فرع " plus the scope label otherwise.
    ''' </summary>
    Private Shared Function DemandFinancialPrintScope(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As PrintUser, key As String) As String
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM sila_web.v1_ctx() WHERE UserNo=@u", "@u", user.Web.UserNo), Globalization.CultureInfo.InvariantCulture) <> 1 OrElse
           Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM sila_web.v1_financial_report_scope WHERE ReportKey=@k AND Ready=1", "@k", key), Globalization.CultureInfo.InvariantCulture) <> 1 Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        Dim scope = VelratoStoreRepository.Table(c, tx, "SELECT * FROM sila_web.v1_financial_scope")
        If scope.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        user.StatementBranchID = Convert.ToInt64(Num(scope.Rows(0), "ScopeBranchID"))
        Return If(Convert.ToInt64(Num(scope.Rows(0), "ScopeBranchID")) <= 0, "", "فرع " & Txt(scope.Rows(0), "ScopeLabel"))
    End Function

    Private Shared Function AmountInWords(amount As Decimal, currName As String) As String
        Try
            ' Any exception from the conversion gives "", so printing goes on without the amount
            ' in words.
            Return Convert.ToString(OBJ.NumericStrings(amount, currName, "جزء"), Globalization.CultureInfo.InvariantCulture)
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function DateFormat() As String
        ' A blank SysDateFormat falls back to yyyy/MM/dd.
        Dim value As String = Convert.ToString(SysDateFormat, Globalization.CultureInfo.InvariantCulture)
        If Not String.IsNullOrWhiteSpace(value) Then Return value
        Return "yyyy/MM/dd"
    End Function

    ''' <summary>
    ''' Table and Scalar use cs as given, so pooling stays as configured. The connection is not
    ''' session-bound, has no transaction, and closes on return.
    ''' </summary>
    Private Shared Function Table(cs As String, sql As String, ParamArray pairs() As Object) As DataTable
        Using c As New SqlClient.SqlConnection(cs)
            c.Open()
            Return VelratoStoreRepository.Table(c, Nothing, sql, pairs)
        End Using
    End Function

    Private Shared Function FirstRow(cs As String, sql As String, ParamArray pairs() As Object) As DataRow
        Dim rows = Table(cs, sql, pairs)
        ' Nothing when the query returns no rows.
        Return If(rows.Rows.Count > 0, rows.Rows(0), Nothing)
    End Function

    Private Shared Function Scalar(cs As String, sql As String, ParamArray pairs() As Object) As Object
        Using c As New SqlClient.SqlConnection(cs)
            c.Open()
            Return VelratoStoreRepository.Scalar(c, Nothing, sql, pairs)
        End Using
    End Function

    Private Shared Function HasValue(row As DataRow, column As String) As Boolean
        ' A missing column counts as no value, the same as DBNull.
        Return row IsNot Nothing AndAlso row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column))
    End Function

    Friend Shared Function Txt(row As DataRow, column As String) As String
        If Not HasValue(row, column) Then Return ""
        Return Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function TxtOr(row As DataRow, column As String, fallback As String) As String
        If Not HasValue(row, column) Then Return fallback
        Return Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function Num(row As DataRow, column As String) As Decimal
        If Not HasValue(row, column) Then Return 0
        Dim result As Decimal
        ' Parses the invariant text form, so a non-numeric value gives 0 instead of throwing.
        ' NumberStyles.Any also accepts signs, thousands separators and currency symbols.
        Return If(Decimal.TryParse(Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, result), result, 0D)
    End Function

    Private Shared Function DateText(row As DataRow, column As String, format As String) As String
        If Not HasValue(row, column) Then Return ""
        ' CDate throws when the stored value is not convertible to a date.
        Return CDate(row(column)).ToString(format, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Statement report jobs that carry Params go through RenderStatementReport. All other jobs
    ''' read a native statement from the job's AccountID, FromDate and ToDate.
    ''' </summary>
    Private Shared Function RenderStatementJob(cs As String, user As PrintUser, job As DataRow) As Byte()
        If IsStatementReport(Txt(job, "ReportKey")) AndAlso Txt(job, "Params") <> "" Then
            Return RenderStatementReport(cs, user, job, Nothing)
        End If
        Dim native As SilaWebNativeStatement = SilaScopedAccountBalance.ReadWebStatement(cs, user.SessionID, user.Web.UserNo, Convert.ToInt64(job("AccountID")), CDate(job("FromDate")), CDate(job("ToDate")), Nothing, 0L, Nothing, Nothing, "accounting.accountmovement", False, True)
        ' ExtendedProperties belongs to the job's DataTable, not the row, so every row of that
        ' table shares it and a later job overwrites it.
        job.Table.ExtendedProperties("NativeStatement") = native
        Return RenderNativeStatement(cs, user, native, "تقرير كشف حساب")
    End Function

End Class
