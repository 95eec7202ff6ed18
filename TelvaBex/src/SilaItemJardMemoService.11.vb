' Shared data-access helpers for a stock-count memo session. They mark a session approved and
' recompute its totals from its lines, rebuild cached item/store and expiry-date balances from the
' movement ledger, find a session line, and resolve account IDs and lookup names. Every method
' here runs on the caller's connection and transaction, except LoadColumnsByConnectionString,
' which opens its own connection on a cache miss. Inserts go through a schema-aware builder that
' writes only dictionary keys that exist as columns, using per-database column sets cached under
' SchemaGateLock. Batched queries get a per-statement suffix on their parameter names, so
' statements with the same parameter names can share one round trip.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Writes the approved status, document links, proof IDs, audit fields and warning fields onto
    ''' one session row, then recomputes the session totals. A non-blank warning text sets
    ''' ApprovedWithWarning to 1 and stamps the current user and the approval moment as the warning
    ''' user, date and time. With blank text the warning user is 0 and the warning date and time are
    ''' NULL. The proof IDs default to 0, not NULL.
    ''' </summary>
    Private Shared Sub UpdateApprovedSession(con As SqlConnection, tx As SqlTransaction, header As JardSessionHeader, result As SilaItemJardMemoSaveResult, qaidId As Long, documentNo As String, approvalWarningText As String, Optional proofInventoryTreeId As Long = 0, Optional proofVarianceTreeId As Long = 0, Optional proofCurrId As Long = 0, Optional approvalMoment As DateTime? = Nothing)
        ' A caller-supplied moment fixes the timestamp; otherwise the local clock is used. The
        ' single value feeds the approval, warning and edit stamps, so all three always agree.
        Dim approved = If(approvalMoment, DateTime.Now)
        ' Read inside the same transaction and stored as ApprovalMovementID on the session row.
        Dim movementId = GetMovementWatermark(con, tx)
        ' Null becomes empty and whitespace is trimmed, so "   " counts as no warning:
        ' ApprovedWithWarning becomes 0, the warning user 0 and the warning date and time NULL.
        approvalWarningText = If(approvalWarningText, "").Trim()

        ExecuteNonQuery(con, tx, "
UPDATE dbo.TblItemJardMemo
SET SessionStatus=@status,
    FatoraID=@fatora_id,
    DocumentNo=@document_no,
    QaidID=@qaid_id,
    ShiftID=@shift_id,
    ApprovalMovementID=@approval_movement_id,
    ApprovalDate=@approval_date,
    ApprovalTime=@approval_time,
    ApprovedWithWarning=@approved_with_warning,
    ApprovalWarningText=@approval_warning_text,
    ApprovalWarningUser=@approval_warning_user,
    ApprovalWarningDate=@approval_warning_date,
    ApprovalWarningTime=@approval_warning_time,
    ProofInventoryTreeID=@proof_inventory_tree_id,
    ProofVarianceTreeID=@proof_variance_tree_id,
    ProofCurrID=@proof_curr_id,
    EditUser=@edit_user,
    EditDate=@edit_date,
    EditTime=@edit_time
WHERE JardSessionID=@session_id",
            New SqlParameter("@status", SqlDbType.NVarChar) With {.Value = StatusApproved},
            New SqlParameter("@proof_inventory_tree_id", SqlDbType.BigInt) With {.Value = proofInventoryTreeId},
            New SqlParameter("@proof_variance_tree_id", SqlDbType.BigInt) With {.Value = proofVarianceTreeId},
            New SqlParameter("@proof_curr_id", SqlDbType.BigInt) With {.Value = proofCurrId},
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = result.FatoraID},
            New SqlParameter("@document_no", SqlDbType.NVarChar) With {.Value = If(documentNo, "")},
            New SqlParameter("@qaid_id", SqlDbType.BigInt) With {.Value = qaidId},
            New SqlParameter("@shift_id", SqlDbType.BigInt) With {.Value = header.ShiftID},
            New SqlParameter("@approval_movement_id", SqlDbType.BigInt) With {.Value = movementId},
            New SqlParameter("@approval_date", SqlDbType.Date) With {.Value = approved.Date},
            New SqlParameter("@approval_time", SqlDbType.Time) With {.Value = approved.TimeOfDay},
            New SqlParameter("@approved_with_warning", SqlDbType.BigInt) With {.Value = If(approvalWarningText <> "", 1, 0)},
            New SqlParameter("@approval_warning_text", SqlDbType.NVarChar) With {.Value = approvalWarningText},
            New SqlParameter("@approval_warning_user", SqlDbType.BigInt) With {.Value = If(approvalWarningText = "", 0L, CurrentUserNo())},
            New SqlParameter("@approval_warning_date", SqlDbType.Date) With {.Value = If(approvalWarningText = "", DBNull.Value, CType(approved.Date, Object))},
            New SqlParameter("@approval_warning_time", SqlDbType.Time) With {.Value = If(approvalWarningText = "", DBNull.Value, CType(approved.TimeOfDay, Object))},
            New SqlParameter("@edit_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
            New SqlParameter("@edit_date", SqlDbType.Date) With {.Value = approved.Date},
            New SqlParameter("@edit_time", SqlDbType.Time) With {.Value = approved.TimeOfDay},
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})

        ' Runs after the status update within the same transaction, so the stored totals reflect
        ' the lines as they stand at approval.
        UpdateSessionTotals(con, tx, header.SessionID)
    End Sub
    ''' <summary>
    ''' OUTER APPLY still yields a row for a session with no qualifying lines; the SUMs are then
    ''' NULL and ISNULL turns them into 0. Only lines that are not deleted and have JardDone=1
    ''' count. Example: lines (Ajez 2, AljardQema 10), (Zyada 3, AljardQema 4) and (Ajez 0, Zyada 0)
    ''' give TotalAjez 2, TotalAjezValue 10, TotalZyada 3, TotalZyadaValue 4 and LineCount 3. A line
    ''' with both Ajez and Zyada positive adds its AljardQema to both value totals.
    ''' </summary>
    Private Shared Sub UpdateSessionTotals(con As SqlConnection, tx As SqlTransaction, sessionId As Long)
        ExecuteNonQuery(con, tx, "
UPDATE s
SET TotalAjez=ISNULL(x.TotalAjez,0),
    TotalZyada=ISNULL(x.TotalZyada,0),
    TotalAjezValue=ISNULL(x.TotalAjezValue,0),
    TotalZyadaValue=ISNULL(x.TotalZyadaValue,0),
    LineCount=ISNULL(x.LineCount,0)
FROM dbo.TblItemJardMemo s
OUTER APPLY (
    SELECT
        SUM(CASE WHEN ISNULL(Ajez,0)>0 THEN ISNULL(Ajez,0) ELSE 0 END) AS TotalAjez,
        SUM(CASE WHEN ISNULL(Zyada,0)>0 THEN ISNULL(Zyada,0) ELSE 0 END) AS TotalZyada,
        SUM(CASE WHEN ISNULL(Ajez,0)>0 THEN ISNULL(AljardQema,0) ELSE 0 END) AS TotalAjezValue,
        SUM(CASE WHEN ISNULL(Zyada,0)>0 THEN ISNULL(AljardQema,0) ELSE 0 END) AS TotalZyadaValue,
        COUNT(1) AS LineCount
    FROM dbo.TblItemJardMemoLine l
    WHERE l.SessionID=s.JardSessionID AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1
) x
WHERE s.JardSessionID=@session_id",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
    End Sub

    ''' <summary>
    ''' Non-positive IDs do nothing. Passing store 0 to CalculateItemStoreBalance sums across every
    ''' store. That total goes to TblItem.ItemMelsavel only when the column exists in the connected
    ''' database.
    ''' </summary>
    Private Shared Sub UpdateItemBalances(con As SqlConnection, tx As SqlTransaction, itemId As Integer, storeId As Integer)
        If itemId <= 0 OrElse storeId <= 0 Then Return
        Dim total = CalculateItemStoreBalance(con, tx, itemId, 0)
        If HasColumn(con, tx, "TblItem", "ItemMelsavel") Then ExecuteNonQuery(con, tx, "UPDATE dbo.TblItem SET ItemMelsavel=@melsavel WHERE ItemID=@item_id", New SqlParameter("@melsavel", SqlDbType.Decimal) With {.Value = total}, New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId})
        ' The per-store row is replaced by delete-then-insert rather than updated, so a missing
        ' TblStoreItem row is created and any duplicates for the pair collapse into one.
        Dim storeTotal = CalculateItemStoreBalance(con, tx, itemId, storeId)
        ExecuteNonQuery(con, tx, "DELETE FROM dbo.TblStoreItem WHERE ItemID=@item_id AND StoreID=@store_id", New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId}, New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
        ' An empty output column makes InsertRow execute without returning an ID.
        InsertRow(con, tx, "TblStoreItem", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"ItemID", itemId}, {"StoreID", storeId}, {"StoreMelsavel", storeTotal}}, "")
    End Sub
    ''' <summary>
    ''' The row is keyed by item, store and the date part of slahiaDate; the time of day is ignored.
    ''' The existing row is deleted before the ledger balance is computed and a single fresh row is
    ''' inserted.
    ''' </summary>
    Private Shared Sub UpdateSlahiaBalance(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahiaDate As DateTime)
        If itemId <= 0 OrElse storeId <= 0 Then Return
        ExecuteNonQuery(con, tx, "DELETE FROM dbo.TblSlahiaDate WHERE ItemID=@item_id AND StoreID=@store_id AND SlahiaDate=@slahia_date", New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId}, New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId}, New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = slahiaDate.Date})
        Dim total = CalculateSlahiaBalance(con, tx, itemId, storeId, slahiaDate)
        InsertRow(con, tx, "TblSlahiaDate", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"ItemID", itemId}, {"SlahiaDate", slahiaDate.Date}, {"StoreID", storeId}, {"SlahiaMelsavel", total}}, "")
    End Sub

    ''' <summary>
    ''' Runs four balance queries in one round trip and compares them pairwise. The store book
    ''' balance (rounded to 3 places) is compared with the cached item/store record. The cached
    ''' expiry-date total is compared with the movement-based expiry balance. Any pair differing by
    ''' more than 0.0001 is flagged, and the item is passed to RepairBalanceCachesFromLedger for
    ''' that store.
    ''' </summary>
    Private Shared Sub ValidateExpiryAllocationForItem(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, itemName As String)
        Dim batch = New System.Text.StringBuilder()
        Dim parameters = New List(Of SqlParameter)()
        ' Indices 0 to 3 give each statement its own parameter suffix, because all four statements
        ' use the same @item_id and @store_id names.
        AppendBatchedStatement(batch, parameters, 0, StoreBookBalanceSql,
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
        AppendBatchedStatement(batch, parameters, 1, ItemStoreBalanceSql,
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
        AppendBatchedStatement(batch, parameters, 2, SlahiaCachedTotalSql,
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
        AppendBatchedStatement(batch, parameters, 3, MovementExpiryBalanceSql,
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
        ' The result tables come back in append order, so BatchedScalar reads each balance by the
        ' same index used when appending.
        Dim tables = ExecuteBatchedTables(con, tx, batch.ToString(), parameters)
        Dim storeBalance = Decimal.Round(SafeDec(BatchedScalar(tables, 0)), 3)
        Dim recordBalance = SafeDec(BatchedScalar(tables, 1))
        Dim dateBalance = SafeDec(BatchedScalar(tables, 2))
        Dim movementBalance = SafeDec(BatchedScalar(tables, 3))

        Dim heal = New JardHealItem() With {.ItemId = itemId}
        ' Tolerance example: 5.0000 against 5.00005 differs by 0.00005 and triggers no repair;
        ' 5.0000 against 5.0002 does.
        If Math.Abs(storeBalance - recordBalance) > 0.0001D Then heal.Store = True
        If Math.Abs(dateBalance - movementBalance) > 0.0001D Then heal.Dates = True
        If heal.Store OrElse heal.Dates Then
            Dim repairedMap = RepairBalanceCachesFromLedger(con, tx, storeId, New List(Of JardHealItem) From {heal})
            Dim ledger As Decimal = 0D
            ' The repaired map is keyed by item ID and is consulted only when the store pair was
            ' flagged.
            If heal.Store AndAlso repairedMap.TryGetValue(itemId, ledger) Then
                storeBalance = Decimal.Round(ledger, 3)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sums KmiaShra minus KmiaPay over movement lines. Lines are skipped when their document is
    ''' waiting or deleted, when their sheet stops movement, or when the sheet's DocumentType is 5,
    ''' 17, 13 or 18. The inner joins drop lines that have no matching TblFatora or TblSheet row.
    ''' With no matching lines the outer ISNULL returns 0.
    ''' </summary>
    Private Shared Function CalculateItemStoreBalance(con As SqlConnection, tx As SqlTransaction, itemId As Integer, storeId As Integer) As Decimal
        Dim sql = "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0)
FROM dbo.TblFatoraHaraka h
INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
WHERE h.ItemID=@item_id
  AND ISNULL(f.DocumentWait,0)<>1
  AND ISNULL(f.Del,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"
        ' The store filter and its parameter are added under the same condition, so storeId 0 or
        ' less gives an all-store total and never leaves @store_id undeclared.
        If storeId > 0 Then sql &= " AND h.StoreID=@store_id"
        Using cmd = New SqlCommand(sql, con, tx)
            cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId})
            If storeId > 0 Then cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
            Return SafeDec(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Ledger balance for one item, store and expiry date; only the date part of slahiaDate is
    ''' sent.
    ''' </summary>
    Private Shared Function CalculateSlahiaBalance(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahiaDate As DateTime) As Decimal
        Using cmd = New SqlCommand(SlahiaLedgerBalanceSql, con, tx)
            cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
            cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
            cmd.Parameters.Add(New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = slahiaDate.Date})
            Return SafeDec(cmd.ExecuteScalar())
        End Using
    End Function
    ''' <summary>
    ''' Returns the newest non-deleted line for the session, item and expiry date. UPDLOCK with
    ''' HOLDLOCK keeps the matched key range locked until the transaction ends. A concurrent
    ''' transaction looking up the same key therefore waits instead of reading the same state and
    ''' acting on it at the same time.
    ''' </summary>
    Private Shared Function FindLineID(con As SqlConnection, tx As SqlTransaction, sessionId As Long, itemId As Long, slahiaValue As Object) As Long
        Using cmd = New SqlCommand("
SELECT TOP(1) JardSessionLineID
FROM dbo.TblItemJardMemoLine WITH (UPDLOCK,HOLDLOCK)
WHERE SessionID=@session_id
  AND ItemID=@item_id
  AND ISNULL(Del,0)<>1
  AND ((@slahia_date IS NULL AND SlahiaDate IS NULL) OR SlahiaDate=@slahia_date)
ORDER BY JardSessionLineID DESC", con, tx)
            cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
            cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
            ' When slahiaValue is DBNull.Value, the explicit IS NULL branch matches undated lines;
            ' plain equality against NULL would never match.
            cmd.Parameters.Add(New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = slahiaValue})
            Return Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
        End Using
    End Function
    ''' <summary>
    ''' Precedence: the session sheet's adjustment account first (a Nothing header skips it), then
    ''' the runtime static value, then the first TblTreeStatic row. Each source is used only when it
    ''' is positive.
    ''' </summary>
    Private Shared Function ResolveAdjustmentAccountId(con As SqlConnection, tx As SqlTransaction, header As JardSessionHeader) As Long
        If header IsNot Nothing AndAlso header.SheetAdjustmentAccountID > 0 Then Return header.SheetAdjustmentAccountID
        Dim runtime = GetRuntimeTreeStaticValue("TreeID_AjezFaiedStore")
        If runtime > 0 Then Return runtime
        Using cmd = New SqlCommand("SELECT TOP(1) ISNULL(TreeID_AjezFaiedStore,0) FROM dbo.TblTreeStatic WITH (NOLOCK)", con, tx)
            Return Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' A non-positive store returns 0 without a query. NOLOCK lets this read see uncommitted rows
    ''' from other transactions.
    ''' </summary>
    Private Shared Function LoadStoreTreeId(con As SqlConnection, tx As SqlTransaction, storeId As Integer) As Long
        If storeId <= 0 Then Return 0
        Using cmd = New SqlCommand("SELECT TOP(1) ISNULL(StoreTreeID,0) FROM dbo.TblStore WITH (NOLOCK) WHERE StoreID=@store_id", con, tx)
            cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
            Return Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' A non-positive store returns an empty string without touching the database.
    ''' </summary>
    Private Shared Function LoadStoreName(con As SqlConnection, tx As SqlTransaction, storeId As Long) As String
        If storeId <= 0 Then Return ""
        Using cmd = New SqlCommand("SELECT TOP(1) ISNULL(StoreName,N'') FROM dbo.TblStore WITH (NOLOCK) WHERE StoreID=@store_id", con, tx)
            cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
            Return SafeString(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' A non-positive cost ID returns an empty string without touching the database.
    ''' </summary>
    Private Shared Function LoadTreeCostName(con As SqlConnection, tx As SqlTransaction, treeCostId As Long) As String
        If treeCostId <= 0 Then Return ""
        Using cmd = New SqlCommand("SELECT TOP(1) ISNULL(TreeCostName,N'') FROM dbo.TblTreeCost WITH (NOLOCK) WHERE TreeCostID=@tree_cost_id", con, tx)
            cmd.Parameters.Add(New SqlParameter("@tree_cost_id", SqlDbType.BigInt) With {.Value = treeCostId})
            Return SafeString(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Keys that are not columns of the table are dropped silently. The first inserted ID comes
    ''' back only when outputColumn is named and exists; otherwise the insert runs and Nothing is
    ''' returned.
    ''' </summary>
    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As IDictionary(Of String, Object), outputColumn As String) As Object
        Dim columns = LoadColumns(con, tx, tableName)
        Dim sql = ""
        ' An empty placeholder array; BuildInsertParts replaces both sql and params through ByRef.
        Dim params As SqlParameter() = New SqlParameter(-1) {}
        BuildInsertParts(tableName, values, outputColumn, columns, sql, params)
        Dim computesId = (Not String.IsNullOrWhiteSpace(outputColumn)) AndAlso columns.Contains(outputColumn)
        Using cmd = New SqlCommand(sql, con, tx)
            cmd.Parameters.AddRange(params)
            If computesId Then Return cmd.ExecuteScalar()
            cmd.ExecuteNonQuery()
        End Using
        Return Nothing
    End Function

    Private Shared Sub BuildInsertParts(tableName As String, values As IDictionary(Of String, Object), outputColumn As String, columns As HashSet(Of String), ByRef sql As String, ByRef parameters As SqlParameter())
        Dim cols = New List(Of String)()
        Dim names = New List(Of String)()
        Dim list = New List(Of SqlParameter)()
        Dim index As Integer = 0
        For Each pair In values
            Dim k = pair.Key
            If columns.Contains(k) Then
                Dim placeholder = "@p" & index.ToString(CultureInfo.InvariantCulture)
                cols.Add("[" & k.Replace("]", "]]") & "]")
                names.Add(placeholder)
                list.Add(New SqlParameter(placeholder, If(pair.Value Is Nothing, DBNull.Value, pair.Value)))
                index += 1
            End If
        Next
        If cols.Count = 0 Then Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName & ".")
        Dim returnId = (Not String.IsNullOrWhiteSpace(outputColumn)) AndAlso columns.Contains(outputColumn)
        Dim stmt = If(returnId, "DECLARE @silaInsertedIds TABLE([ID] bigint); ", "") & "INSERT INTO [" & SafeSqlTableName(tableName) & "] (" & String.Join(",", cols.ToArray()) & ") "
        ' The ID goes through OUTPUT INTO a table variable and a final SELECT. SQL Server accepts
        ' this form on tables with enabled triggers, unlike a bare OUTPUT clause.
        If returnId Then stmt &= "OUTPUT INSERTED.[" & outputColumn.Replace("]", "]]") & "] INTO @silaInsertedIds([ID]) "
        stmt &= "VALUES (" & String.Join(",", names.ToArray()) & ");"
        If returnId Then stmt &= " SELECT [ID] FROM @silaInsertedIds;"
        sql = stmt
        parameters = list.ToArray()
    End Sub

    ''' <summary>
    ''' The cache is checked and filled under SchemaGateLock, but the schema query runs outside the
    ''' lock. Two threads missing together may both query, and the later write replaces the earlier
    ''' one with an equal set. Callers share the cached set instance. Names compare
    ''' case-insensitively. INFORMATION_SCHEMA is filtered by table name only, so same-named tables
    ''' in different schemas merge.
    ''' </summary>
    Private Shared Function LoadColumns(con As SqlConnection, tx As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim safeName = SafeSqlTableName(tableName)
        Dim cacheKey = TableColumnsCacheKey(con.ConnectionString, safeName)
        SyncLock SchemaGateLock
            Dim cached As HashSet(Of String) = Nothing
            If TableColumnsCache.TryGetValue(cacheKey, cached) Then Return cached
        End SyncLock

        Dim result = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd = New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = safeName})
            Using r = cmd.ExecuteReader()
                While r.Read()
                    result.Add(Convert.ToString(r("COLUMN_NAME"), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        ' An empty result is treated as a missing or unreadable table and is never cached, so the
        ' next call queries again.
        If result.Count = 0 Then Throw New Exception("الجدول غير موجود أو لا يمكن قراءة حقوله: " & safeName)
        SyncLock SchemaGateLock
            TableColumnsCache(cacheKey) = result
        End SyncLock
        Return result
    End Function

    ''' <summary>
    ''' The shared cache is checked first, so a connection is opened only on a miss; LoadColumns
    ''' then fills the cache.
    ''' </summary>
    Private Shared Function LoadColumnsByConnectionString(connectionString As String, tableName As String) As HashSet(Of String)
        Dim safeName = SafeSqlTableName(tableName)
        Dim cacheKey = TableColumnsCacheKey(connectionString, safeName)
        SyncLock SchemaGateLock
            Dim cached As HashSet(Of String) = Nothing
            If TableColumnsCache.TryGetValue(cacheKey, cached) Then Return cached
        End SyncLock
        Using con = New SqlConnection(connectionString)
            con.Open()
            Return LoadColumns(con, Nothing, safeName)
        End Using
    End Function

    Private Shared Function TableColumnsCacheKey(connectionString As String, tableName As String) As String
        ' Keying by database as well as table keeps same-named tables in different databases
        ' apart.
        Return "jardcolumns|" & DatabaseCacheKey(connectionString) & "|" & SafeSqlTableName(tableName)
    End Function

    Private Shared Sub AppendBatchedStatement(batch As StringBuilder, parameters As List(Of SqlParameter), index As Integer, sql As String, ParamArray statementParameters As SqlParameter())
        If batch.Length > 0 Then batch.Append(";"c)
        Dim suffix = "__b" & index.ToString(CultureInfo.InvariantCulture)
        batch.Append(BatchParameterRegex.Replace(sql, Function(m) "@" & m.Groups(1).Value & suffix))
        If statementParameters Is Nothing Then Return
        For Each source In statementParameters
            If source Is Nothing Then Continue For
            parameters.Add(CloneParameter(source, "@" & source.ParameterName.TrimStart("@"c) & suffix))
        Next
    End Sub

    ''' <summary>
    ''' Copies type, nullability and value. Decimal and variable-length types also get explicit
    ''' precision, scale or size.
    ''' </summary>
    Private Shared Function CloneParameter(source As SqlParameter, newName As String) As SqlParameter
        Dim copy = New SqlParameter(newName, source.SqlDbType) With {.IsNullable = source.IsNullable, .Value = source.Value}
        If copy.SqlDbType = SqlDbType.Decimal Then
            Dim prec As Integer = 0
            Dim scl As Integer = 0
            Dim sourceVal = source.Value
            If sourceVal IsNot Nothing AndAlso sourceVal IsNot Convert.DBNull Then
                ' SqlDecimal reports the value's own precision and scale; for example, 12.5 gives
                ' precision 3 and scale 1.
                Dim probe As New SqlTypes.SqlDecimal(Convert.ToDecimal(sourceVal, CultureInfo.InvariantCulture))
                prec = probe.Precision
                scl = probe.Scale
            End If
            Dim sourcePrec As Integer = source.Precision
            Dim sourceScale As Integer = source.Scale
            ' An explicit source precision is kept only when it differs from the value's own.
            ' Otherwise the copy uses precision 38 with scale at least 6, so 12.5 becomes 38,6 and
            ' 1.23456789 becomes 38,8.
            If sourcePrec <> 0 AndAlso (sourcePrec <> prec OrElse sourceScale <> scl) Then
                copy.Precision = CType(sourcePrec, Byte)
                copy.Scale = CType(sourceScale, Byte)
            Else
                copy.Precision = CType(38, Byte)
                copy.Scale = CType(Math.Max(6, scl), Byte)
            End If
            Return copy
        End If
        ' Other types keep the SqlParameter default size and precision.
        If copy.SqlDbType = SqlDbType.NVarChar OrElse copy.SqlDbType = SqlDbType.VarBinary OrElse copy.SqlDbType = SqlDbType.VarChar Then
            Dim maxLength = If(copy.SqlDbType = SqlDbType.VarChar OrElse copy.SqlDbType = SqlDbType.VarBinary, 8000, 4000)
            Dim actualLength As Integer = 0
            Dim sourceVal As Object = source.Value
            If TypeOf sourceVal Is String Then
                actualLength = CType(sourceVal, String).Length
            ElseIf TypeOf sourceVal Is Byte() Then
                actualLength = CType(sourceVal, Byte()).Length
            End If
            Dim sourceLength = source.Size
            ' A positive source size smaller than the value is kept, so the value is sent cut to
            ' that size. Otherwise the size is 4000 for NVarChar or 8000 for VarChar and VarBinary
            ' when the value fits, else -1 (MAX). For example, a 5000-character NVarChar string
            ' gets -1.
            If sourceLength > 0 AndAlso sourceLength < actualLength Then
                copy.Size = sourceLength
            Else
                copy.Size = If(actualLength <= maxLength, maxLength, -1)
            End If
        End If
        Return copy
    End Function

End Class
