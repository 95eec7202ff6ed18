' Rewrites an invoice's journal in one database transaction, using lines staged in the parallel
' batch fields, and then checks, balances and refreshes what depends on it. The commit method may
' take keyed locks under snapshot isolation, or otherwise use a serializable transaction. It then
' checks that the invoice and its journal header have not changed, and replaces the invoice's
' TblQaid lines. Each new line's role is recorded in a session temp table, which later drives
' cost-leg rows, pair validation and a rounding repair. Stock, item costs and account balances are
' then refreshed before commit. The field-value helpers turn a legacy comma-separated line string
' into row values, keeping a free-text note intact.
Imports System.Data.SqlClient
Imports PrivaFen.MainLibalary

Partial Public Class SilaDataAccess
    Inherits EvnolorLibalary

    ''' <summary>
    ''' Journal lines staged for the next commit. Each entry gives either structured Values or a
    ''' Legacy string. Position N here matches position N in the role, pair-key and cost-store
    ''' lists.
    ''' </summary>
    Private _invoiceJournalBatch As List(Of InvoiceJournalFields)
    ''' <summary>
    ''' Role of each staged leg, by batch position. Roles 2 and 3 are cost legs that are copied to
    ''' TblInvoiceJournalCostLeg. Roles 4 and 5 form neutral debit/credit pairs. Role 1 lines are
    ''' the only ones the rounding repair may adjust.
    ''' </summary>
    Private _invoiceJournalRoles As List(Of InvoiceJournalLegRole)
    ''' <summary>
    ''' Groups legs into pairs for validation. For roles 2 to 5, a key of zero or below fails
    ''' validation when validation runs.
    ''' </summary>
    Private _invoiceJournalPairKeys As List(Of Long)
    ''' <summary>
    ''' Store of each leg, by batch position. A zero is written as NULL in the cost-leg table
    ''' through NULLIF.
    ''' </summary>
    Private _invoiceJournalCostStores As List(Of Long)

    ''' <summary>
    ''' Makes a single commit attempt. Any exception rolls back and is rethrown. keyedAttempt
    ''' receives the result of the keyed lock attempt, and upfrontAccounts may grow across calls
    ''' because preview accounts are merged into it.
    ''' </summary>
    Private Sub CommitInvoiceJournalBatchOnce(invoice As Long, sheet As Long, qaid As Long, waitState As Decimal,
                    refreshBalances As Boolean, refreshStock As Boolean, costAsLastPurchase As Boolean,
                    expectedSnapshot As String, formType As Integer, relatedPosting As Action(Of SqlConnection, SqlTransaction),
                    sales As VelratoSalesInvoicePosting, upfrontAccounts As HashSet(Of Long), ByRef keyedAttempt As Boolean,
                    legacyOnly As Boolean)
        ' Keyed locks are used only when there is no relatedPosting callback, legacyOnly is off
        ' and the lock helper reports keyed locking is available for this connection string.
        Dim useKeys = relatedPosting Is Nothing AndAlso Not legacyOnly AndAlso
            SilaPostingLocks.KeyedAvailable(SQLconn.ConnectionString)
        Dim upKeys As New List(Of Long)
        If useKeys Then
            ' Reads the keys on a separate connection before the transaction opens, so the lock
            ' set is known up front. Its accounts are merged into the caller's set.
            Dim preview = ReadInvoiceJournalKeysWithRetry(
                Function() ReadInvoiceJournalKeys(SQLconn.ConnectionString, invoice, sheet))
            upKeys = preview.Items
            upfrontAccounts.UnionWith(preview.Accounts)
        End If
        Using connection As New SqlConnection(SQLconn.ConnectionString)
            connection.Open()
            Try
                ' Snapshot isolation is paired with the keyed locks. Without them, Serializable
                ' gives range protection on its own.
                Using transaction = connection.BeginTransaction(
                        If(useKeys, IsolationLevel.Snapshot, IsolationLevel.Serializable))
                    Try
                        If useKeys Then
                            ' Keyed locks are taken first. The global invoice posting lock below
                            ' is then taken on both paths, so the order of locks is the same for
                            ' every caller.
                            keyedAttempt = SilaPostingLocks.TryEnter(connection, transaction,
                                                  {New KeyValuePair(Of Long, Long)(sheet, invoice)},
                                                  upKeys, upfrontAccounts, True)
                        End If
                        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(connection, transaction)
                        If sales IsNot Nothing Then
                            ' Prepare may return a different journal number. That qaid is the one
                            ' every later check, insert and validation uses.
                            qaid = sales.Prepare(connection, transaction, invoice, sheet, formType)
                        End If
                        ' A Nothing snapshot skips this check. Otherwise the invoice state
                        ' captured inside the transaction must match the caller's text exactly,
                        ' with an ordinal comparison. A mismatch throws DBConcurrencyException,
                        ' which the Catch below rolls back.
                        If expectedSnapshot IsNot Nothing AndAlso
                           Not String.Equals(expectedSnapshot,
                                             SilaInvoiceDocumentPostingService.CaptureSnapshot(
                                                 connection, transaction, invoice, sheet, formType, True),
                                             StringComparison.Ordinal) Then
                            Throw New DBConcurrencyException("تغيرت بيانات الفاتورة أثناء انتظار القيد؛ أعد تحميلها قبل الاعتماد.")
                        End If
                        ' Collects the accounts of the lines about to be deleted. The balance
                        ' refresh therefore also covers accounts that the new journal no longer
                        ' uses.
                        Dim accounts As New HashSet(Of Long)
                        Using accountCommand As New SqlCommand(
                            "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE DocumentID=@invoice AND DocumentType=@sheet",
                            connection, transaction)
                            accountCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                            accountCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                            Using reader = accountCommand.ExecuteReader()
                                Do While reader.Read()
                                    If Not reader.IsDBNull(0) Then accounts.Add(Convert.ToInt64(reader(0)))
                                Loop
                            End Using
                        End Using
                        ' With a sales poster that suppresses the journal, the Else branch clears
                        ' the existing journal instead of writing a new one.
                        If sales Is Nothing OrElse Not sales.SuppressJournal Then
                            ' Exactly one header row must match. It must be for this qaid and
                            ' document, not finalized (QaidDon) or deleted, and linked from a
                            ' non-deleted invoice row with the same QaidID. UPDLOCK,HOLDLOCK keep
                            ' both rows locked until commit, so a count of 0 means the journal is
                            ' closed or relinked.
                            Using unlockedCommand As New SqlCommand(
                                "SELECT COUNT(*) FROM dbo.TblQaidNo q WITH(UPDLOCK,HOLDLOCK) " &
                                "JOIN dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) " &
                                "ON f.FatoraID=q.DocumentID AND f.DocumentType=q.DocumentType AND f.QaidID=q.QaidID " &
                                "WHERE q.QaidID=@qaid AND q.DocumentID=@invoice AND q.DocumentType=@sheet " &
                                "AND ISNULL(q.QaidDon,0)=0 AND ISNULL(q.Del,0)=0 AND ISNULL(f.Del,0)=0",
                                connection, transaction)
                                unlockedCommand.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
                                unlockedCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                unlockedCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                If Convert.ToInt32(unlockedCommand.ExecuteScalar()) <> 1 Then _
                                    Throw New InvalidOperationException("القيد مقفل أو تغير ارتباطه بالمستند؛ أعد تحميل الفاتورة.")
                            End Using
                            ' The cache key joins the connection string and the upper-cased table
                            ' path with a NUL separator, so each database keeps its own schema.
                            Dim insertSchemaKey = SQLconn.ConnectionString & ControlChars.NullChar & NormalizeSqlIdentifierPath("dbo.TblQaid").ToUpperInvariant()
                            Dim insertSchema = GetCachedLegacyInsertSchema(insertSchemaKey)
                            If insertSchema Is Nothing Then
                                ' TOP(0) with SchemaOnly and KeyInfo returns column metadata
                                ' without reading rows. An empty result is not cached.
                                Using schemaCommand As New SqlCommand("SELECT TOP(0) * FROM dbo.TblQaid", connection, transaction)
                                    Using reader = schemaCommand.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                                        insertSchema = reader.GetSchemaTable()
                                    End Using
                                End Using
                                If insertSchema IsNot Nothing AndAlso insertSchema.Rows.Count > 0 Then
                                    CacheLegacyInsertSchema(insertSchemaKey, insertSchema)
                                End If
                            End If
                            ' Scale 4 is the fallback for a missing ma or da column, for money
                            ' types (whose scale is fixed at 4) and for scales outside 0 to 28.
                            Dim debitDecimals = 4, creditDecimals = 4
                            For Each columnRow As DataRow In insertSchema.Rows
                                Dim providerType = CType(Convert.ToInt32(columnRow("ProviderType")), SqlDbType)
                                Dim numericScale = 4
                                Select Case providerType
                                    Case SqlDbType.Money, SqlDbType.SmallMoney
                                    Case Else
                                        If Not columnRow.IsNull("NumericScale") Then
                                            Dim schemaScale = Convert.ToInt32(columnRow("NumericScale"))
                                            If schemaScale >= 0 AndAlso schemaScale <= 28 Then numericScale = schemaScale
                                        End If
                                End Select
                                If String.Equals(CStr(columnRow("ColumnName")), "ma", StringComparison.OrdinalIgnoreCase) Then debitDecimals = numericScale
                                If String.Equals(CStr(columnRow("ColumnName")), "da", StringComparison.OrdinalIgnoreCase) Then creditDecimals = numericScale
                            Next
                            ' Half a unit in the last decimal place of the coarser of the two
                            ' columns. For example, with ma at scale 2 and da at scale 4, 0.5 is
                            ' divided twice to give 0.005.
                            Dim halfStep As Decimal = 0.5D
                            For index = 1 To Math.Min(debitDecimals, creditDecimals)
                                halfStep /= 10D
                            Next
                            Using insertSchema
                                Using insertTable As DataTable = CreateLegacyInsertTable(insertSchema)
                                    For Each entry In _invoiceJournalBatch
                                        Dim row = insertTable.NewRow()
                                        ' Entries without structured Values carry the legacy
                                        ' field=value string, which is parsed with note-aware
                                        ' splitting.
                                        If entry.Values Is Nothing Then
                                            ApplyInvoiceJournalFieldValues(row, entry.Legacy)
                                        Else
                                            ApplyFieldValues(row, entry.Values)
                                        End If
                                        ' With a sales poster, every line is forced onto the
                                        ' prepared journal number.
                                        If sales IsNot Nothing Then row("QaidID") = qaid
                                        ' Every row must belong to this journal, invoice and
                                        ' sheet. This check runs before the DELETE, so a stray
                                        ' line aborts the attempt with nothing changed.
                                        If row.IsNull("QaidID") OrElse CLng(ToDec(row("QaidID"), Nothing)) <> qaid OrElse
                                           row.IsNull("DocumentID") OrElse CLng(ToDec(row("DocumentID"), Nothing)) <> invoice OrElse
                                           row.IsNull("DocumentType") OrElse CLng(ToDec(row("DocumentType"), Nothing)) <> sheet Then
                                            Throw New InvalidOperationException("أحد أطراف القيد لا يخص الفاتورة الحالية.")
                                        End If
                                        insertTable.Rows.Add(row)
                                        If Not row.IsNull("TreeID") Then accounts.Add(CLng(ToDec(row("TreeID"), Nothing)))
                                    Next
                                    ' Removes every existing line of the invoice, whatever its
                                    ' journal number, so the batch fully replaces the journal.
                                    Using deleteCommand As New SqlCommand("DELETE dbo.TblQaid WHERE DocumentID=@invoice AND DocumentType=@sheet", connection, transaction)
                                        deleteCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                        deleteCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                        deleteCommand.ExecuteNonQuery()
                                    End Using
                                    ' Creates an empty session temp table whose column types are
                                    ' fixed by CONVERT. It lives for this connection, so the
                                    ' validation and repair statements below can join to it.
                                    Using roleTableCommand As New SqlCommand("SELECT CONVERT(bigint,0) IDNumber,CONVERT(tinyint,0) Role,CONVERT(bigint,0) PairKey,CONVERT(bigint,0) StoreID INTO #SilaInvoiceJournalLegRoles WHERE 1=0", connection, transaction)
                                        roleTableCommand.ExecuteNonQuery()
                                    End Using
                                    Dim roleIndex As Integer = 0, roleInsertItems As Integer = 0, roleInsertCommand As SqlCommand = Nothing
                                    Dim roleInsert As New Text.StringBuilder()
                                    For Each row As DataRow In insertTable.Rows
                                        If roleInsertCommand Is Nothing Then
                                            roleInsertCommand = New SqlCommand() : roleInsertCommand.Connection = connection : roleInsertCommand.Transaction = transaction
                                        End If
                                        ' Gives each leg a unique prefix, such as @silaLeg0_ and
                                        ' @silaLeg1_, so many legs can share one command without
                                        ' clashing parameter names.
                                        Dim legParameter = "@silaLeg" & roleIndex.ToString(Globalization.CultureInfo.InvariantCulture) & "_"
                                        roleInsert.Append(AppendLegacyInsert(roleInsertCommand, "dbo.TblQaid", insertSchema, row, legParameter, Nothing))
                                        ' SCOPE_IDENTITY runs right after the appended insert, so
                                        ' it captures the new TblQaid identity and links it to
                                        ' this leg's role, pair key and store.
                                        roleInsert.Append("; INSERT #SilaInvoiceJournalLegRoles(IDNumber,Role,PairKey,StoreID) VALUES(CONVERT(bigint,SCOPE_IDENTITY()),").Append(legParameter).Append("Role,").Append(legParameter).Append("PairKey,").Append(legParameter).Append("StoreID);")
                                        ' Table rows were added in batch order, so roleIndex
                                        ' matches the parallel role, pair-key and store lists.
                                        roleInsertCommand.Parameters.Add(legParameter & "Role", SqlDbType.TinyInt).Value = CByte(_invoiceJournalRoles(roleIndex))
                                        roleInsertCommand.Parameters.Add(legParameter & "PairKey", SqlDbType.BigInt).Value = _invoiceJournalPairKeys(roleIndex)
                                        roleInsertCommand.Parameters.Add(legParameter & "StoreID", SqlDbType.BigInt).Value = _invoiceJournalCostStores(roleIndex)
                                        roleIndex += 1
                                        ' The parameter count after the first leg in a command is
                                        ' used as the size estimate for every later leg.
                                        If roleInsertItems = 0 Then roleInsertItems = roleInsertCommand.Parameters.Count
                                        ' Sends the statements before the next leg could pass 1900
                                        ' parameters, which stays under SQL Server's limit of 2100
                                        ' per request. At 25 parameters per leg, the flush comes
                                        ' after leg 76, at 1900 parameters.
                                        If roleInsertCommand.Parameters.Count + roleInsertItems > 1900 Then
                                            roleInsertCommand.CommandText = roleInsert.ToString() : roleInsertCommand.ExecuteNonQuery()
                                            roleInsertCommand.Dispose() : roleInsertCommand = Nothing : roleInsert.Clear() : roleInsertItems = 0
                                        End If
                                    Next
                                    ' Sends the remaining legs. With an empty batch no command was
                                    ' created, so nothing runs.
                                    If roleInsertCommand IsNot Nothing Then
                                        roleInsertCommand.CommandText = roleInsert.ToString() : roleInsertCommand.ExecuteNonQuery() : roleInsertCommand.Dispose()
                                    End If
                                    ' Runs only where the cost-leg table exists. It replaces the
                                    ' invoice's cost-leg rows with its role 2 and 3 lines. On
                                    ' sheets whose DocumentType is 3, 5-Role swaps 2 and 3, and a
                                    ' zero store becomes NULL.
                                    Using roleCommand As New SqlCommand("IF OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg',N'U') IS NOT NULL BEGIN " &
                                            "DELETE dbo.TblInvoiceJournalCostLeg WHERE FatoraID=@invoice AND DocumentType=@sheet; " &
                                            "INSERT dbo.TblInvoiceJournalCostLeg(JournalLineID,QaidID,FatoraID,DocumentType,Role,StoreID) " &
                                            "SELECT q.IDNumber,q.QaidID,q.DocumentID,q.DocumentType," &
                                            "CASE WHEN s.DocumentType=3 THEN 5-r.Role ELSE r.Role END,NULLIF(r.StoreID,0) " &
                                            "FROM #SilaInvoiceJournalLegRoles r " &
                                            "JOIN dbo.TblQaid q ON q.IDNumber=r.IDNumber " &
                                            "JOIN dbo.TblSheet s ON s.SheetID=q.DocumentType " &
                                            "WHERE r.Role IN(2,3); END;",
                                            connection, transaction)
                                        roleCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                        roleCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                        roleCommand.ExecuteNonQuery()
                                    End Using
                                End Using
                            End Using
                            ' A waitState of exactly 1 skips the validation, the rounding repair
                            ' and the shape check below.
                            If waitState <> 1D Then
                                ' Neutral pairs (roles 4/5) need a positive key, exactly two legs,
                                ' and a one-sided debit matching a one-sided credit, with the same
                                ' rate, currency and cost centre. Cost groups (roles 2/3) need a
                                ' positive key, both roles present, and one side with a single
                                ' leg. They also need role-2 debit totals equal to role-3 credit
                                ' totals in base and currency, no opposite-side amounts,
                                ' non-negative debits, a positive rate, and a single rate,
                                ' currency and cost centre. Each line also needs a positive
                                ' currency and rate, and no negative or two-sided amounts.
                                Using validationCommand As New SqlCommand(
                                    "IF EXISTS(SELECT PairKey FROM #SilaInvoiceJournalLegRoles WHERE Role IN(4,5) GROUP BY PairKey HAVING PairKey<=0 OR COUNT(*)<>2) " &
                                    "OR EXISTS(SELECT 1 FROM #SilaInvoiceJournalLegRoles p WHERE p.Role IN(4,5) AND NOT EXISTS(" &
                                    "SELECT 1 FROM dbo.TblQaid d JOIN #SilaInvoiceJournalLegRoles rd ON rd.IDNumber=d.IDNumber AND rd.Role=4 " &
                                    "CROSS JOIN dbo.TblQaid c JOIN #SilaInvoiceJournalLegRoles rc ON rc.IDNumber=c.IDNumber AND rc.Role=rd.Role+1 AND rc.PairKey=rd.PairKey " &
                                    "WHERE rd.PairKey=p.PairKey AND d.ma=c.da AND ISNULL(d.da,0)=0 AND ISNULL(c.ma,0)=0 " &
                                    "AND d.Currma=c.Currda AND ISNULL(d.Currda,0)=0 AND ISNULL(c.Currma,0)=0 " &
                                    "AND d.ma>=0 AND d.Currma>=0 AND d.CurrSarf>0 AND d.CurrSarf=c.CurrSarf " &
                                    "AND d.CurrID=c.CurrID AND ISNULL(d.TreeCostID,0)=ISNULL(c.TreeCostID,0))) " &
                                    "OR EXISTS(SELECT r.PairKey FROM #SilaInvoiceJournalLegRoles r " &
                                    "JOIN dbo.TblQaid q ON q.IDNumber=r.IDNumber WHERE r.Role IN(2,3) GROUP BY r.PairKey " &
                                    "HAVING r.PairKey<=0 OR SUM(CASE WHEN r.Role=2 THEN 1 ELSE 0 END)=0 " &
                                    "OR SUM(CASE WHEN r.Role=3 THEN 1 ELSE 0 END)=0 " &
                                    "OR (SUM(CASE WHEN r.Role=2 THEN 1 ELSE 0 END)<>1 AND SUM(CASE WHEN r.Role=3 THEN 1 ELSE 0 END)<>1) " &
                                    "OR SUM(CASE WHEN r.Role=2 THEN ISNULL(q.ma,0) ELSE 0 END)<>" &
                                    "SUM(CASE WHEN r.Role=3 THEN ISNULL(q.da,0) END) OR SUM(CASE WHEN r.Role=2 THEN ISNULL(q.Currma,0) ELSE 0 END)<>" &
                                    "SUM(CASE WHEN r.Role=3 THEN ISNULL(q.Currda,0) END) OR MAX(CASE WHEN r.Role=2 THEN ISNULL(q.da,0)+ISNULL(q.Currda,0) " &
                                    "ELSE ISNULL(q.ma,0)+ISNULL(q.Currma,0) END)<>0 OR MIN(ISNULL(q.ma,0))<0 OR MIN(ISNULL(q.Currma,0))<0 OR MIN(ISNULL(q.CurrSarf,0))<=0 " &
                                    "OR COUNT(DISTINCT q.CurrSarf)<>1 OR COUNT(DISTINCT q.CurrID)<>1 OR COUNT(DISTINCT ISNULL(q.TreeCostID,0))<>1) " &
                                    "THROW 51000,N'طرفا التكلفة أو العمولة المحايدان غير متطابقين.',1; " &
                                    "IF EXISTS(SELECT 1 FROM dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet " &
                                    "AND (ISNULL(CurrID,0)<=0 OR ISNULL(CurrSarf,0)<=0 OR ISNULL(Currma,0)<0 OR ISNULL(Currda,0)<0 " &
                                    "OR (Currma>0 AND Currda>0) OR (ma>0 AND da>0))) " &
                                    "THROW 51000,N'عملة أو مبلغ أحد أطراف القيد غير صحيح.',1; " &
                                    "IF EXISTS(SELECT CurrID FROM dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet " &
                                    "AND ISNULL(DocumentWait,1)<>1 AND ISNULL(Del,0)<>1 GROUP BY CurrID " &
                                    "HAVING SUM(ISNULL(Currma,0)-ISNULL(Currda,0))<>0) " &
                                    "OR ISNULL((SELECT SUM(CAST((ISNULL(Currma,0)-ISNULL(Currda,0))*ISNULL(CurrSarf,0) AS decimal(28,8)))" &
                                    " FROM dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet " &
                                    "AND ISNULL(DocumentWait,1)<>1 AND ISNULL(Del,0)<>1),0)<>0 " &
                                    "THROW 51000,N'قيد الفاتورة غير متوازن بعملته؛ تراجعت كتابة القيد بالكامل.',1;", connection, transaction)
                                    validationCommand.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
                                    validationCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                    validationCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                    ' The last check needs posted, non-deleted lines to net to
                                    ' zero in each currency and in total after conversion at each
                                    ' line's rate. Any THROW 51000 raises a SqlException, which
                                    ' the Catch rolls back.
                                    validationCommand.ExecuteNonQuery()
                                End Using
                                ' Repairs base-amount rounding only. It acts when the base debit
                                ' minus credit is non-zero, the converted currency total is
                                ' exactly zero, the gap is at most line count times halfStep, and
                                ' every role 0/1 line equals its currency amount times rate,
                                ' rounded to the column scale. The gap is then added to the
                                ' largest role-1 credit that stays non-negative. For example, with
                                ' three lines at scale 2 the limit is 0.015, and a gap of 0.01
                                ' turns a credit of 100.00 into 100.01.
                                Using repairCommand As New SqlCommand("DECLARE @difference decimal(28,8),@unrounded decimal(28,8),@count int; " &
                                    "SELECT @difference=SUM(ISNULL(ma,0)-ISNULL(da,0)),@unrounded=SUM(CAST((ISNULL(Currma,0)-ISNULL(Currda,0))*ISNULL(CurrSarf,0) AS decimal(28,8))),@count=COUNT(*) " &
                                    "FROM dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet " &
                                    "AND ISNULL(DocumentWait,1)<>1 AND ISNULL(Del,0)<>1; " &
                                    "IF @difference<>0 AND @unrounded=0 AND ABS(@difference)<=@count*@roundingHalf " &
                                    "AND NOT EXISTS(SELECT 1 FROM dbo.TblQaid q JOIN #SilaInvoiceJournalLegRoles r ON r.IDNumber=q.IDNumber " &
                                    "WHERE q.QaidID=@qaid AND r.Role<2 AND (ISNULL(q.CurrSarf,0)<=0 OR ISNULL(q.ma,0)<0 OR ISNULL(q.da,0)<0 OR (q.ma>0 AND q.da>0) " &
                                    "OR ISNULL(q.ma,0)<>ROUND(ISNULL(q.Currma,0)*q.CurrSarf,@debitScale) OR ISNULL(q.da,0)<>ROUND(ISNULL(q.Currda,0)*q.CurrSarf,@creditScale))) BEGIN " &
                                    "UPDATE dbo.TblQaid SET da=da+@difference WHERE IDNumber=(SELECT TOP(1) q.IDNumber FROM dbo.TblQaid q " &
                                    "JOIN #SilaInvoiceJournalLegRoles r ON r.IDNumber=q.IDNumber AND r.Role=1 " &
                                    "WHERE q.QaidID=@qaid AND q.DocumentID=@invoice AND q.DocumentType=@sheet " &
                                    "AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(q.Del,0)<>1 AND q.da>0 AND q.da+@difference>=0 " &
                                    "ORDER BY q.da DESC,q.IDNumber); END;", connection, transaction)
                                    repairCommand.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
                                    repairCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                    repairCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                    repairCommand.Parameters.Add("@debitScale", SqlDbType.Int).Value = debitDecimals
                                    repairCommand.Parameters.Add("@creditScale", SqlDbType.Int).Value = creditDecimals
                                    Dim halfParameter = repairCommand.Parameters.Add("@roundingHalf", SqlDbType.Decimal)
                                    ' Explicit precision and scale keep the small half-step value
                                    ' exact when it is compared in SQL.
                                    halfParameter.Precision = 28 : halfParameter.Scale = 12 : halfParameter.Value = halfStep
                                    repairCommand.ExecuteNonQuery()
                                End Using
                                ' Runs after the repair, so a fixed rounding gap passes. Posted
                                ' lines must number at least two and net to zero in base currency.
                                ' Each line must use an existing, non-deleted account, and no line
                                ' may have a negative amount.
                                Using shapeCommand As New SqlCommand(
                                    "SELECT CASE WHEN COUNT(*)<2 OR ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0)<>0 " &
                                    "OR SUM(CASE WHEN t.TreeID IS NULL OR ISNULL(q.ma,0)<0 OR ISNULL(q.da,0)<0 THEN 1 ELSE 0 END)>0 THEN 1 ELSE 0 END " &
                                    "FROM dbo.TblQaid q LEFT JOIN dbo.TblTree t ON t.TreeID=q.TreeID AND ISNULL(t.Del,0)<>1 " &
                                    "WHERE q.QaidID=@qaid AND q.DocumentID=@invoice AND q.DocumentType=@sheet " &
                                    "AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(q.Del,0)<>1",
                                    connection, transaction)
                                    shapeCommand.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
                                    shapeCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                    shapeCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                    If Convert.ToInt32(shapeCommand.ExecuteScalar()) <> 0 Then _
                                        Throw New InvalidOperationException("قيد الفاتورة غير مكتمل أو غير متوازن؛ تراجعت كتابة القيد بالكامل.")
                                End Using
                            End If
                        Else
                            ' When the journal is suppressed, the invoice's cost legs, lines and
                            ' header are removed, and the invoice's QaidID is reset to 0.
                            Using clearCommand As New SqlCommand(
                                "IF OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg',N'U') IS NOT NULL DELETE dbo.TblInvoiceJournalCostLeg WHERE FatoraID=@invoice AND DocumentType=@sheet; " &
                                "DELETE dbo.TblQaid WHERE DocumentID=@invoice AND DocumentType=@sheet; " &
                                "DELETE dbo.TblQaidNo WHERE DocumentID=@invoice AND DocumentType=@sheet; " &
                                "UPDATE dbo.TblFatora SET QaidID=0 WHERE FatoraID=@invoice AND DocumentType=@sheet",
                                connection, transaction)
                                clearCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                clearCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                clearCommand.ExecuteNonQuery()
                            End Using
                        End If
                        ' The callback runs inside the same transaction. Keyed locking is never
                        ' used when a callback is supplied.
                        If relatedPosting IsNot Nothing Then relatedPosting(connection, transaction)
                        If refreshStock Then
                            Dim stockScope As New DataTable()
                            ' The scope holds the item/store pairs on the invoice, plus every
                            ' store row for those same items, so stock is refreshed in all their
                            ' stores.
                            Using stockScopeCommand As New SqlCommand(
                                "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet " &
                                "UNION SELECT ItemID,StoreID FROM dbo.TblStoreItem WHERE ItemID IN(SELECT ItemID FROM dbo.TblFatoraHaraka " &
                                "WHERE FatoraID=@invoice AND DocumentType=@sheet)", connection, transaction)
                                stockScopeCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                stockScopeCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                Using adapter As New SqlDataAdapter(stockScopeCommand) : adapter.Fill(stockScope) : End Using
                            End Using
                            Using stockScope
                                ' Refreshes quantities for the scope, then costs for the returned
                                ' items. Items are checked in ascending order, so the first
                                ' failure in ID order is the one thrown, and the whole transaction
                                ' rolls back.
                                Dim stockItems = SilaInventoryAtomicOperations.RefreshStockScope(stockScope, connection, transaction, False, invoice, sheet, False, False)
                                Dim costResults = SilaItemCostService.RefreshItems(connection, transaction, stockItems, costAsLastPurchase)
                                For Each itemId In stockItems.OrderBy(Function(value) value)
                                    Dim costResult = costResults(itemId)
                                    If Not costResult.Success Then Throw New InvalidOperationException(costResult.ErrorMessage)
                                Next
                            End Using
                        End If
                        If refreshBalances Then
                            ' Accounts include those of both the deleted and the inserted lines.
                            ' The per-account path goes in ascending order and rejects a
                            ' non-positive ID before refreshing anything further.
                            If VelratoPostingPerformanceSwitches.BatchedAccounts Then
                                SilaInventoryAtomicOperations.RefreshAccountsBatched(accounts, connection, transaction)
                            Else
                                For Each account In accounts.OrderBy(Function(value) value)
                                    If account <= 0 Then Throw New InvalidOperationException("أحد حسابات القيد غير صحيح.")
                                    SilaInventoryAtomicOperations.RefreshAccount(account, connection, transaction)
                                Next
                            End If
                        End If
                        ' The sales poster gets a last check inside the transaction, just before
                        ' commit.
                        If sales IsNot Nothing Then sales.ValidateBeforeCommit(connection, transaction,
                                 invoice, sheet, formType)
                        transaction.Commit()
                        ' The batch, role and pair-key lists are cleared only after a successful
                        ' commit. On any exception they stay as they are.
                        _invoiceJournalBatch = Nothing : _invoiceJournalRoles = Nothing
                        _invoiceJournalPairKeys = Nothing
                        Return
                    Catch
                        ' A failed rollback is swallowed, so the original exception is the one
                        ' rethrown.
                        Try : transaction.Rollback() : Catch : End Try
                        Throw
                    End Try
                End Using
            Finally
                ' Runs on success and failure alike. Snapshot isolation stays on a pooled session,
                ' so it is reset to READ COMMITTED. If the reset fails, the pool is cleared rather
                ' than letting a session with the wrong level be reused.
                If useKeys AndAlso connection.State = ConnectionState.Open Then
                    Try
                        Using isolationCommand As New SqlCommand("SET TRANSACTION ISOLATION LEVEL READ COMMITTED", connection)
                            isolationCommand.ExecuteNonQuery()
                        End Using
                    Catch
                        SqlConnection.ClearPool(connection)
                    End Try
                End If
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A note may contain commas, so a plain split would break it apart. The note runs from "Note="
    ''' to an optional trailing CurrID, CurrSarf, Del tail, and the tail is parsed with the fields
    ''' before the note. For example, "TreeID=5,Note=paid, cash,CurrID=1,CurrSarf=1,Del=0" parses
    ''' "TreeID=5,CurrID=1,CurrSarf=1,Del=0" and sets Note to "paid, cash".
    ''' </summary>
    Private Shared Sub ApplyInvoiceJournalFieldValues(row As DataRow, values As String)
        Dim noteMarker = Text.RegularExpressions.Regex.Match(values, "(?:^|,)\s*Note\s*=", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not noteMarker.Success Then
            ApplyLegacyFieldAndValuePairs(row, values)
            Return
        End If
        Dim noteAndTail = values.Substring(noteMarker.Index + noteMarker.Length)
        ' The tail must end the string. Without it, everything after "Note=" is taken as the note.
        Dim tailMarker = Text.RegularExpressions.Regex.Match(noteAndTail, ",\s*CurrID\s*=\s*[0-9]+\s*,\s*CurrSarf\s*=\s*[0-9eE.+-]+\s*,\s*Del\s*=\s*[0-9]+\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim beforeNote = values.Substring(0, noteMarker.Index)
        If tailMarker.Success Then beforeNote &= noteAndTail.Substring(tailMarker.Index)
        ApplyLegacyFieldAndValuePairs(row, beforeNote)
        ' The note is trimmed, so spaces after "Note=" or before the tail are dropped.
        row("Note") = If(tailMarker.Success, noteAndTail.Substring(0, tailMarker.Index), noteAndTail).Trim()
    End Sub

    ''' <summary>
    ''' Both branches above parse through this one path, so the legacy pairs are always applied the
    ''' same way.
    ''' </summary>
    Private Shared Sub ApplyLegacyFieldAndValuePairs(row As DataRow, fieldAndValue As String)
        ApplyFieldValues(row, ParseLegacyFieldValues(fieldAndValue))
    End Sub
End Class
