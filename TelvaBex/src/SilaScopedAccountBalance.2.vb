' Builds a complete account or cashbox statement for a web session inside a transaction the caller
' supplies, and throws rather than return partial figures. ReadWebStatementCaptured checks its
' arguments and then confirms that the connection matches the source string. It resolves the
' session's branch, company currency and permissions, then settles the cost and project filters.
' Next it loads the account subtree and proves that no account has an opening balance outside the
' entries. Finally it reads the movement rows and three aggregates, and the in-range count and
' sums must agree with the rows. The permission generation is read near the start and checked
' again before returning; ReadCurrent is a separate entry point that reads over a new connection.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaScopedAccountBalance
    ''' <summary>
    ''' The caller owns the connection and the transaction, and the transaction must be Serializable
    ''' and bound to this same connection object. A currencyID of 0 means the company currency, and
    ''' a costID or projectID of 0 ends up as no filter.
    ''' </summary>
    Friend Shared Function ReadWebStatementCaptured(ByVal connection As SqlConnection, ByVal tx As SqlTransaction,
        ByVal source As String, ByVal sessionID As Guid, ByVal actor As Long, ByVal treeID As Long,
        ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal selectedBranch? As Long = Nothing,
        Optional ByVal currencyID As Long = 0, Optional ByVal costID? As Long = Nothing,
        Optional ByVal projectID? As Long = Nothing, Optional ByVal capability As String = "accounting.accountmovement",
        Optional ByVal waitingOnly As Boolean = False, Optional ByVal orderByDate As Boolean = True) As SilaWebNativeStatement
        ' A toDate on the last day of Date.MaxValue is rejected because the upper bound later adds
        ' one day to it. fromDate equal to toDate is accepted and gives a one-day range. Only the
        ' two listed capability keys pass this check.
        If connection Is Nothing OrElse tx Is Nothing OrElse Not ReferenceEquals(tx.Connection, connection) OrElse
                tx.IsolationLevel <> IsolationLevel.Serializable OrElse
                sessionID = Guid.Empty OrElse actor <= 0 OrElse treeID <= 0 OrElse
                (capability <> "accounting.accountmovement" AndAlso capability <> "accounting.cashboxstatement") OrElse
                currencyID < 0 OrElse fromDate.Date > toDate.Date OrElse
                toDate.Date = Date.MaxValue.Date OrElse (costID.HasValue AndAlso costID.Value < 0) OrElse
                (projectID.HasValue AndAlso projectID.Value < 0) Then
            Throw New ArgumentException("Invalid captured statement request.")
        End If
        ' The source string is parsed only so its server and database can be compared, ignoring
        ' case, with the live connection. The permission lookups below take source, so this keeps
        ' them and the SQL reads on the same database.
        Dim s As New SqlConnectionStringBuilder(source)
        If Not String.Equals(connection.DataSource, s.DataSource, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(connection.Database, s.InitialCatalog, StringComparison.OrdinalIgnoreCase) Then Throw New UnauthorizedAccessException("مصدر كشف الحساب غير مطابق.")
        ' Called before any context row is read, so every query that follows runs after it within
        ' the same transaction.
        SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, tx)
        ' Returns one row only when the session belongs to actor, the effective branch is zero or
        ' more, and the capability is allowed, so a missing row means refusal. @b is sent as
        ' DBNull when no branch was chosen, and the currency comes from the first company setting
        ' row by IDNumber.
        Dim c = VelratoStoreRepository.Table(connection, tx, "SELECT c.UserNo,d.CurrentBranchID,s.EffectiveBranchID,p.CurrID FROM sila_web.v1_ctx() c " &
            "CROSS APPLY sila_web.v1_core_dimension_context(c.SessionID) d CROSS APPLY sila_web.v1_fn_financial_branch_selection(@b) s " &
            "CROSS APPLY(SELECT TOP(1) CurrID FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber) p " &
            "WHERE c.SessionID=@session AND c.UserNo=@actor AND s.EffectiveBranchID>=0 AND EXISTS(SELECT 1 FROM sila_web.v1_user_capabilities k WHERE k.CapabilityKey=@capability AND k.Allowed=1)",
            "@b", If(selectedBranch.HasValue, CType(selectedBranch.Value, Object), DBNull.Value), "@session", sessionID, "@actor", actor, "@capability", capability)
        ' Zero rows and several rows are both refused.
        If c.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("صلاحية كشف الحساب غير متاحة.")
        ' A positive requested branch must come back unchanged as the effective branch. When no
        ' branch was given, or it is zero or negative, whatever branch the function resolved is
        ' accepted.
        If selectedBranch.HasValue AndAlso selectedBranch.Value > 0 AndAlso Convert.ToInt64(c.Rows(0).Item("EffectiveBranchID"), Globalization.CultureInfo.InvariantCulture) <> selectedBranch.Value Then Throw New UnauthorizedAccessException("الفرع المطلوب لا يطابق نطاق الحساب المطبق.")
        Dim companyCurrencyID = Convert.ToInt64(c.Rows(0).Item("CurrID"), Globalization.CultureInfo.InvariantCulture)
        If companyCurrencyID <= 0 Then Throw New InvalidOperationException("عملة الشركة غير متاحة.")
        ' This generation is compared again just before the result is returned, so a permission
        ' change during the read discards the statement.
        Dim gen = SilaPermissionEvaluator.GenerationForReader(source, actor)
        Dim snap = SilaPermissionEvaluator.SnapshotForSource(actor, source, gen)
        Dim legacy = SilaPermissionDiagnostics.LoadLegacyRow(actor, source)
        ' The snapshot must have loaded from an available store and belong to actor, and the
        ' legacy row must exist.
        If snap Is Nothing OrElse snap.LoadFailed OrElse snap.StoreUnavailable OrElse snap.UserNo <> actor OrElse
                legacy Is Nothing Then Throw New UnauthorizedAccessException("تعذر التحقق من صلاحية الحساب.")
        Dim subject = SilaPermissionSubject.ForUser(actor, legacy, snap)
        ' An account movement statement needs the right to choose a general account. A cashbox
        ' statement instead needs its own permission plus proof that the tree lies under the
        ' cashbox root.
        If capability = "accounting.accountmovement" Then
            If Not CanChooseStatementAccount(connection, tx, subject, actor) Then Throw New UnauthorizedAccessException("اختيار الحساب العام غير متاح لهذا المستخدم.")
        Else
            If Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "BarTreeHarakaKhazena", False).ExecuteAllowed Then Throw New UnauthorizedAccessException("كشف الخزينة غير مصرح.")
            ' A recursive query walks from the cashbox root, taken from the first TblTreeStatic
            ' row, through its non-deleted descendants, and treeID must appear exactly once. Trees
            ' deeper than 100 levels make SQL Server stop with an error instead of returning a
            ' count.
            If Convert.ToInt32(VelratoStoreRepository.Scalar(connection, tx, "WITH cash AS(SELECT t.TreeID FROM dbo.TblTree t WHERE t.TreeID=(SELECT TOP(1) TreeID_Khazena FROM dbo.TblTreeStatic ORDER BY IDNumber) AND ISNULL(t.Del,0)=0 UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN cash p ON t.TreeParentID=p.TreeID WHERE ISNULL(t.Del,0)=0) SELECT COUNT(*) FROM cash WHERE TreeID=@tree OPTION(MAXRECURSION 100)", "@tree", treeID), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New UnauthorizedAccessException("الحساب خارج نطاق الخزائن.")
        End If
        ' Refuses unless the legacy row's table contains all three named columns.
        DemandStatementLegacyColumns(legacy)
        ' Example: card cost 7 without ChangeTreeCost. No costID becomes 7, a costID of 7 is kept,
        ' and a costID of 5 throws at the next line. With ChangeTreeCost the requested cost passes
        ' through unchanged, including none.
        Dim cardCostID = SilaFinancialCostScope.EffectiveCardCost(connection, tx, subject, Convert.ToInt64(c.Rows(0).Item("CurrentBranchID"), Globalization.CultureInfo.InvariantCulture))
        Dim canChooseCost = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ChangeTreeCost", False).ExecuteAllowed
        If costID.HasValue AndAlso Not canChooseCost AndAlso costID.Value <> cardCostID Then Throw New UnauthorizedAccessException("اختيار مركز التكلفة غير مصرح.")
        ' When the card cost is 0 and cost choice is denied, costID stays as given. A non-zero
        ' request has already been refused above because it differs from 0.
        If cardCostID > 0 AndAlso Not canChooseCost Then
            If costID.HasValue AndAlso costID.Value <> cardCostID Then Throw New UnauthorizedAccessException("مركز التكلفة غير مصرح.")
            costID = cardCostID
        End If
        ' Zero means no filter from here on, so the cost check and the SQL predicates below are
        ' skipped for it.
        If costID.HasValue AndAlso costID.Value = 0 Then costID = Nothing
        If projectID.HasValue AndAlso projectID.Value = 0 Then projectID = Nothing
        If costID.HasValue Then
            Dim canSeeCosts = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTreeCost", False).ExecuteAllowed
            ' The cost centre must exist and not be deleted. A hidden cost centre counts only when
            ' the subject holds ShowHideTreeCost.
            If Convert.ToInt32(VelratoStoreRepository.Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@cost AND ISNULL(Del,0)=0 AND (@hidden=1 OR ISNULL(HideTreeCost,0)=0)", "@cost", costID.Value, "@hidden", canSeeCosts), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New UnauthorizedAccessException("مركز التكلفة غير متاح.")
        End If
        ' Any explicit currency needs exactly one available license row for the currency feature.
        ' A currencyID of 0 skips this check.
        If currencyID > 0 AndAlso Convert.ToInt32(VelratoStoreRepository.Scalar(connection, tx, "SELECT COUNT(*) FROM sila_web.FeatureLicense WHERE Feature=N'currency' AND Available=1"), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New UnauthorizedAccessException("تعدد العملات غير متاح.")
        Dim currency = VelratoStoreRepository.Table(connection, tx, "SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@c", "@c", If(currencyID = 0, companyCurrencyID, currencyID))
        If currency.Rows.Count <> 1 Then Throw New ArgumentException("العملة غير موجودة.")
        ' CurrentBranchID becomes the work branch and EffectiveBranchID the selected branch. The
        ' currency is already resolved to the company currency when 0 was passed.
        Dim req As New SilaScopedAccountBalanceRequest(source, actor, Convert.ToInt64(c.Rows(0).Item("CurrentBranchID"), Globalization.CultureInfo.InvariantCulture),
            Convert.ToInt64(c.Rows(0).Item("EffectiveBranchID"), Globalization.CultureInfo.InvariantCulture), gen, sessionID.ToString(), treeID,
            If(currencyID = 0, companyCurrencyID, currencyID), companyCurrencyID, Nothing, Nothing, costID, projectID)
        req.WebSessionID = sessionID
        req.WebCapability = capability
        req.Generation = gen
        req.SourceBinding = snap.NativeSourceBinding
        req.Predicate = SilaPermissionEvaluator.ResourceScopePredicateFor(subject, capability, "Access")
        req.SeeAll = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowAllBranches", False).ExecuteAllowed
        req.LocalCaptureValid = True
        req.CaptureState = SilaScopedAccountBalanceState.Complete
        ' The binding re-read inside the transaction must equal the one the snapshot was built
        ' from, or the permissions may describe another source.
        If SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, tx) <> req.SourceBinding Then Throw New UnauthorizedAccessException("تغير مصدر الصلاحيات.")
        req.Scope = ReadBranchSnapshot(connection, tx, req)
        ' When the scope reports privacy enabled, the whole read is refused instead of returning
        ' balances that leave out classified documents.
        If req.Scope.PrivacyEnabled Then Throw New InvalidOperationException("الكشف الكامل للمستندات المصنفة يحتاج موفر القراءة المصرح؛ لم تعرض أرصدة جزئية.")
        ' The anchor row is treeID itself, and the recursion adds non-deleted descendants.
        ' HOLDLOCK keeps these rows held for the rest of the serializable transaction.
        Dim accounts = VelratoStoreRepository.Table(connection, tx, "WITH selected AS(SELECT TreeID,TreeNum,TreeName,HideTree FROM dbo.TblTree WITH(HOLDLOCK) WHERE TreeID=@tree AND ISNULL(Del,0)=0 UNION ALL SELECT t.TreeID,t.TreeNum,t.TreeName,t.HideTree FROM dbo.TblTree t WITH(HOLDLOCK) JOIN selected p ON t.TreeParentID=p.TreeID WHERE ISNULL(t.Del,0)=0) SELECT * FROM selected OPTION(MAXRECURSION 100)", "@tree", treeID)
        ' Zero rows means the tree is missing or deleted. More than 10000 accounts is refused
        ' rather than read in part.
        If accounts.Rows.Count = 0 OrElse accounts.Rows.Count > 10000 Then Throw New InvalidOperationException("نطاق الحساب فارغ أو أكبر من حد القراءة الكاملة.")
        ' A single hidden account anywhere in the subtree refuses the whole statement unless the
        ' subject holds ShowHideTree.
        If Not SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTree", False).ExecuteAllowed AndAlso accounts.AsEnumerable().Any(Function(r) Not IsDBNull(r("HideTree")) AndAlso Convert.ToInt64(r("HideTree"), Globalization.CultureInfo.InvariantCulture) <> 0) Then Throw New UnauthorizedAccessException("نطاق الحساب يحتوي حساباً مخفياً؛ لم تعرض مجموعاً جزئياً.")
        ' Each account gets its own request and query, so the opening-balance proof costs one
        ' round trip per account, up to 10000.
        For Each row In accounts.AsEnumerable()
            Dim unrepresentedReq As New SilaScopedAccountBalanceRequest(source, actor, req.WorkBranch, req.SelectedBranch, gen, sessionID.ToString(),
                Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture), req.CurrencyID, companyCurrencyID, Nothing, Nothing, costID, projectID)
            Using cmd As New SqlCommand()
                cmd.Connection = connection
                cmd.Transaction = tx
                ' The builder gets the command so it can add its own parameters; the flag tells it
                ' whether the company currency is in use.
                cmd.CommandText = LegacyOpeningRefusalSql(unrepresentedReq, cmd, currencyID = 0)
                Using legacyProof As New DataTable()
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(legacyProof)
                        ' The proof must return exactly one row whose flag is false, or an opening
                        ' balance that exists outside the entries would make the totals wrong.
                        If legacyProof.Rows.Count <> 1 OrElse Convert.ToBoolean(legacyProof.Rows(0).Item("HasUnrepresentedOpening"), Globalization.CultureInfo.InvariantCulture) Then Throw New InvalidOperationException("رصيد افتتاحي خارج القيود لا يمكن إظهاره ككشف كامل.")
                    End Using
                End Using
            End Using
        Next
        ' Single finds exactly the anchor row of the recursive query, whose name becomes the
        ' statement title.
        Dim account = accounts.AsEnumerable().Single(Function(r) Convert.ToInt64(r("TreeID"), Globalization.CultureInfo.InvariantCulture) = treeID)
        ' Company currency uses b.ma and b.da, and a chosen currency uses the Curr columns. The
        ' same choice feeds both the rows and the aggregates, so the sums at the end compare
        ' matching columns.
        Dim credit = If(currencyID = 0, "b.ma", "b.Currma")
        Dim debit = If(currencyID = 0, "b.da", "b.Currda")
        Using cmd As New SqlCommand()
            ' The IDs are numbers formatted with the invariant culture and inlined, and Distinct
            ' drops repeats before the IN list is built.
            Dim selectedAccounts = String.Join(",", accounts.AsEnumerable().Select(Function(r) Convert.ToInt64(r("TreeID"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)).Distinct())
            ' waitingOnly selects DocumentWait=1 and otherwise DocumentWait<>1. The identity and
            ' branch conditions are appended, and the branch filter adds its parameter to cmd.
            Dim predicate = " b.TreeID IN(" & selectedAccounts & ") AND b.Del<>1 AND b.DocumentWait" & If(waitingOnly, "=1", "<>1") &
                SilaAccountStatementQueryScope.IdentityCondition("a", "b", "DocumentID") & AppendBranchFilter(req, "b.BranchID", "@statementBranch", cmd)
            If currencyID > 0 Then predicate &= " AND b.CurrID=@currency" : cmd.Parameters.Add("@currency", SqlDbType.BigInt).Value = currencyID
            If costID.HasValue Then predicate &= " AND b.TreeCostID=@cost" : cmd.Parameters.Add("@cost", SqlDbType.BigInt).Value = costID.Value
            If projectID.HasValue Then predicate &= " AND b.ProjectID=@project" : cmd.Parameters.Add("@project", SqlDbType.BigInt).Value = projectID.Value
            ' The range is half-open. Example: 1 to 31 March gives DocumentDate >= 1 March 00:00
            ' and < 1 April 00:00, so entries at any time on the last day are included.
            cmd.Parameters.Add("@from", SqlDbType.DateTime2).Value = fromDate.Date
            cmd.Parameters.Add("@to", SqlDbType.DateTime2).Value = toDate.Date.AddDays(1)
            ' source0 has no date condition, so the same FROM and WHERE can serve the rows and all
            ' three aggregates.
            Dim source0 = " FROM dbo.TblQaidNo a WITH(HOLDLOCK) JOIN dbo.TblQaid b WITH(HOLDLOCK) ON a.QaidID=b.QaidID WHERE " & predicate
            Dim rangePredicate = " AND a.DocumentDate>=@from AND a.DocumentDate<@to"
            ' Date order breaks ties by save time, then QaidID and line IDNumber. This makes RowNo
            ' repeatable for lines on the same day.
            Dim order = If(orderByDate, "CAST(a.DocumentDate AS date),CAST(a.SaveTime AS time(7)),a.QaidID,b.IDNumber", "a.QaidID,b.IDNumber")
            ' TOP(10000) together with the check that follows means a range big enough to hit the
            ' cap is refused, never shown cut short.
            Dim sql = "SELECT TOP(10000) ROW_NUMBER() OVER(ORDER BY " & order & ") RowNo,a.DocumentDate,a.DocumentNo,a.QaidID,b.IDNumber,b.TreeID,b.DocumentType SheetID,b.DocumentID,(SELECT SheetName FROM dbo.TblSheet WHERE SheetID=b.DocumentType) DocumentTypeName,b.Note,(SELECT TreeNum+N'-'+TreeName FROM dbo.TblTree WHERE TreeID=b.TreeID) TreeName,(SELECT TreeCostName FROM dbo.TblTreeCost WHERE TreeCostID=b.TreeCostID) TreeCostName,(SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=b.CurrID) CurrName,b.CurrSarf,(SELECT ProjectName FROM dbo.TblProject WHERE ProjectID=b.ProjectID) ProjectName,(SELECT BranchName FROM dbo.TblBranch WHERE BranchID=b.BranchID) BranchName,(SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=b.DocumentType) DocumentKind,b.IDNumber LineID,b.TreeCostID,b.CurrID,CAST(" & credit & " AS decimal(28,6)) Debit,CAST(" & debit & " AS decimal(28,6)) Credit" & source0 & rangePredicate & " ORDER BY " & order
            Dim aggregate = "SELECT COUNT_BIG(*) HasMovement,SUM(" & credit & ") __Number_Debit,SUM(" & debit & ") __Number_Credit,SUM(" & credit & "-" & debit & ") __Number_TreeMelsavel" & source0
            ' The aggregates cover before the range (opening), within the range, and all time. The
            ' checks below read index 1 as the in-range totals.
            Dim statement = SilaAccountStatementQueryScope.ReadStatement(connection, tx, sql, New String() {aggregate & " AND a.DocumentDate<@from", aggregate & rangePredicate, aggregate}, False, cmd.Parameters.Cast(Of System.Data.SqlClient.SqlParameter)().ToArray())
            If statement.Rows.Rows.Count > 9999 Then Throw New InvalidOperationException("الكشف يتجاوز حد القراءة الكاملة؛ حدد فترة أقصر.")
            Dim total = statement.Totals.Tables(1).Rows(0)
            ' The number of in-range entries must equal the rows returned.
            If Convert.ToInt64(total.Item("HasMovement"), Globalization.CultureInfo.InvariantCulture) <> statement.Rows.Rows.Count Then Throw New InvalidOperationException("عدد حركات الكشف غير متطابق.")
            ' A null amount is refused rather than counted as zero.
            If statement.Rows.AsEnumerable().Any(Function(r) IsDBNull(r("Debit")) OrElse IsDBNull(r("Credit"))) Then Throw New InvalidOperationException("حركة بقيمة مالية غير متاحة؛ لم يستبدلها النظام بصفر.")
            If statement.Rows.Rows.Count > 0 Then
                ' The row amounts are summed in Decimal and must match the SQL sums exactly; a
                ' mismatch or a null total refuses the result. With no rows there is nothing to
                ' compare, and the sums may be null.
                Dim debitSum = statement.Rows.AsEnumerable().Sum(Function(r) Convert.ToDecimal(r("Debit"), Globalization.CultureInfo.InvariantCulture))
                Dim creditSum = statement.Rows.AsEnumerable().Sum(Function(r) Convert.ToDecimal(r("Credit"), Globalization.CultureInfo.InvariantCulture))
                If IsDBNull(total("__Number_Debit")) OrElse IsDBNull(total("__Number_Credit")) OrElse
                        debitSum <> Convert.ToDecimal(total("__Number_Debit"), Globalization.CultureInfo.InvariantCulture) OrElse
                        creditSum <> Convert.ToDecimal(total("__Number_Credit"), Globalization.CultureInfo.InvariantCulture) Then
                    Throw New InvalidOperationException("مجاميع الكشف لا تطابق الحركات؛ لم تعرض نتيجة غير متحققة.")
                End If
            End If
            ' A second generation read that differs from the first means permissions changed
            ' during the read, and the statement is thrown away.
            If gen <> SilaPermissionEvaluator.GenerationForReader(source, actor) Then Throw New UnauthorizedAccessException("تغيرت صلاحية كشف الحساب.")
            Dim result As New SilaWebNativeStatement() With {.Request = req, .Rows = statement.Rows, .Totals = statement.Totals,
                .AccountName = Convert.ToString(account("TreeNum"), Globalization.CultureInfo.InvariantCulture) & "-" & Convert.ToString(account("TreeName"), Globalization.CultureInfo.InvariantCulture),
                .CurrencyName = Convert.ToString(currency.Rows(0)("CurrName"), Globalization.CultureInfo.InvariantCulture), .FromDate = fromDate.Date,
                .ToDate = toDate.Date, .ReadUtc = Date.UtcNow}
            ' Every account in the subtree is listed in query order, including the root.
            result.AccountIDs = accounts.AsEnumerable().Select(Function(r) Convert.ToInt64(r("TreeID"), Globalization.CultureInfo.InvariantCulture)).ToArray()
            result.CanSeeHidden = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTree", False).ExecuteAllowed
            ' The raw argument is stored, so 0 still marks company-currency mode even though req
            ' holds the resolved currency ID.
            result.SelectedCurrency = currencyID
            Return result
        End Using
    End Function
    ''' <summary>
    ''' Throws UnauthorizedAccessException when the row, its table or any required column is
    ''' missing.
    ''' </summary>
    Private Shared Sub DemandStatementLegacyColumns(ByVal legacy As DataRow)
        If legacy Is Nothing OrElse legacy.Table Is Nothing Then Throw New UnauthorizedAccessException("نطاق الحساب غير مكتمل.")
        For Each columnName In {"TreeCostID", "ChangeTreeCost", "ShowHideTree"}
            If Not legacy.Table.Columns.Contains(columnName) Then Throw New UnauthorizedAccessException("نطاق الحساب غير مكتمل.")
        Next
    End Sub

    ''' <summary>
    ''' BarTreeHaraka is required in every case. With module.accounting.access the policy is called
    ''' with fixed flags and no query runs. Otherwise a personal shortcut is looked up, then a group
    ''' shortcut reached through the user's group or security roles.
    ''' </summary>
    Private Shared Function CanChooseStatementAccount(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal subject As SilaPermissionSubject,
                                                      ByVal actor As Long) As Boolean
        Dim shortcutAllowed = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "BarTreeHaraka", False).ExecuteAllowed
        Dim accessAllowed = SilaPermissionEvaluator.EvaluateFor(subject, "module.accounting.access", False).ExecuteAllowed
        If Not shortcutAllowed Then Return False
        If accessAllowed Then Return SilaAccountStatementSelectionPolicy.CanChooseGeneral(False, True, True, False)
        ' Each lookup runs through sp_executesql only when OBJECT_ID finds its table, so a
        ' database without these tables yields 0, not a compile error. The group lookup is skipped
        ' once a user shortcut is found.
        Dim userShortcut = VelratoStoreRepository.Scalar(connection, tx,
            "DECLARE @allowed bit=0; " &
            "IF OBJECT_ID(N'dbo.TblWorkspaceShortcut',N'U') IS NOT NULL " &
            "EXEC sys.sp_executesql N'SELECT @a=1 WHERE EXISTS(SELECT 1 FROM dbo.TblWorkspaceShortcut WHERE UserNo=@u AND ISNULL(Del,0)<>1 " &
            "AND TargetKind IN(2,4) AND LOWER(LTRIM(RTRIM(SourceCommandName)))=N''bartreeharaka'' AND LOWER(LTRIM(RTRIM(ModuleKey))) IN(N''accounting'',N''accountcards'') " &
            "AND ISNULL(DocumentType,0)=0 AND ISNULL(SheetID,0)=0)',N'@u bigint,@a bit OUTPUT',@actor,@allowed OUTPUT; " &
            "IF @allowed=0 AND OBJECT_ID(N'dbo.TblWorkspaceGroupShortcut',N'U') IS NOT NULL " &
            "EXEC sys.sp_executesql N'SELECT @a=1 WHERE EXISTS(SELECT 1 FROM dbo.TblWorkspaceGroupShortcut p JOIN dbo.TblSecurity g ON g.GroupNo=p.GroupNo " &
            "WHERE p.GroupNo IN(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@u UNION SELECT GroupNo FROM dbo.TblUserSecurityRole WHERE UserNo=@u) " &
            "AND LOWER(LTRIM(RTRIM(p.SourceCommandName)))=N''bartreeharaka'' AND LOWER(LTRIM(RTRIM(p.ModuleKey))) IN(N''accounting'',N''accountcards'') " &
            "AND ISNULL(p.DocumentType,0)=0)',N'@u bigint,@a bit OUTPUT',@actor,@allowed OUTPUT; " &
            "SELECT @allowed;", "@actor", actor)
        Return SilaAccountStatementSelectionPolicy.CanChooseGeneral(False, shortcutAllowed, accessAllowed, Convert.ToBoolean(userShortcut, Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' The private constructor stops code outside the class from creating instances; callers use
    ''' the shared members.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' The request is captured with no branch, cost or project filters and read over a new
    ''' connection. A complete result that is no longer current is replaced by a failed result with
    ''' the Unavailable state, and an incomplete result is returned unchanged.
    ''' </summary>
    Public Shared Function ReadCurrent(ByVal connectionString As String, ByVal treeID As Long, ByVal currencyID As Long, ByVal baseCurrencyID As Long) As SilaScopedAccountBalanceResult
        Dim request = CaptureContext(connectionString, treeID, currencyID, baseCurrencyID, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim result = ReadNewConnection(request)
        If result.IsComplete AndAlso Not IsCurrent(result) Then Return Failed(request, SilaScopedAccountBalanceState.Unavailable)
        Return result
    End Function
End Class
