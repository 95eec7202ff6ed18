' Rebuilds stored stock balances from movement rows and supplies the conversion and normalization
' helpers the stock-count memo code uses. Every balance is a sum of KmiaShra minus KmiaPay over
' TblFatoraHaraka rows whose invoice is neither waiting nor deleted, whose sheet does not stop
' movements, and whose sheet type is outside a fixed excluded list. Item balances are handled in
' chunks of 25. Each chunk makes one batched read of totals and one batched write that sets the
' item total and replaces the per-store row. Expiry-date balances follow the same read-then-write
' pattern for each distinct item and date pair, inside the caller's transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' These values are the canonical spellings NormalizeSourceKind returns, whatever casing the
    ''' input used.
    ''' </summary>
    Public Const SourceManual As String = "Manual"
    Public Const SourceExcel As String = "Excel"
    ''' <summary>
    ''' Balance of one item in one store. Null quantities count as zero, and an item with no
    ''' qualifying rows yields 0 rather than NULL.
    ''' </summary>
    Private Const ItemStoreBalanceSql As String = "
SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0)
FROM dbo.TblFatoraHaraka h
INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
WHERE h.ItemID=@item_id
  AND h.StoreID=@store_id
  AND ISNULL(f.DocumentWait,0)<>1
  AND ISNULL(f.Del,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"
    ''' <summary>
    ''' Same filter as the per-store balance, narrowed to rows whose SlahiaDate equals the given
    ''' date.
    ''' </summary>
    Private Const SlahiaLedgerBalanceSql As String = "
SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0)
FROM dbo.TblFatoraHaraka h
INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
WHERE h.ItemID=@item_id
  AND h.StoreID=@store_id
  AND h.SlahiaDate=@slahia_date
  AND ISNULL(f.DocumentWait,0)<>1
  AND ISNULL(f.Del,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"
    ''' <summary>
    ''' Balance of one item across all stores, used for the item-level total.
    ''' </summary>
    Private Const ItemTotalBalanceSql As String = "
SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0)
FROM dbo.TblFatoraHaraka h
INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
WHERE h.ItemID=@item_id
  AND ISNULL(f.DocumentWait,0)<>1
  AND ISNULL(f.Del,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"

    Private Shared Sub UpdateItemBalancesBatched(con As SqlConnection, tx As SqlTransaction, itemIds As IEnumerable(Of Long), storeId As Integer)
        ' A non-positive store id makes the whole call a no-op, so neither TblItem nor
        ' TblStoreItem is touched.
        If storeId <= 0 Then Return
        ' Materializes the sequence so it can be counted and indexed by chunk offset.
        Dim uniqueIds As New List(Of Long)(itemIds)
        If uniqueIds.Count = 0 Then Return
        ' The schema is checked once per call, so databases without ItemMelsavel still get their
        ' per-store rows rebuilt.
        Dim hasItemMelsavel = HasColumn(con, tx, "TblItem", "ItemMelsavel")
        Dim storeColumns = LoadColumns(con, tx, "TblStoreItem")

        ' Splits the work into chunks of at most 25 items. For example, 60 items give offsets 0,
        ' 25 and 50, and the last chunk has Min(25, 10) = 10 items.
        For offset = 0 To uniqueIds.Count - 1 Step 25
            Dim chunkSize = Math.Min(25, uniqueIds.Count - offset)
            Dim selectSql As New StringBuilder()
            Dim selectParams As New List(Of SqlParameter)()
            For i = 0 To chunkSize - 1
                ' Each item adds two reads: the total at even index i*2 and the store balance at
                ' odd index i*2+1. The fourth item of a chunk therefore uses indexes 6 and 7, and
                ' the results are read back with the same indexes.
                AppendBatchedStatement(selectSql, selectParams, i * 2, ItemTotalBalanceSql,
                    New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = uniqueIds(offset + i)})
                AppendBatchedStatement(selectSql, selectParams, i * 2 + 1, ItemStoreBalanceSql,
                    New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = uniqueIds(offset + i)},
                    New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
            Next

            ' All reads for the chunk go in one round trip on the caller's transaction, so the
            ' writes below see the same data.
            Dim results = ExecuteBatchedTables(con, tx, selectSql.ToString(), selectParams)
            Dim updateSql As New StringBuilder()
            Dim updateParams As New List(Of SqlParameter)()
            ' The number of statements per item changes with hasItemMelsavel, so a running counter
            ' numbers them instead of a fixed stride.
            Dim statementIndex = 0

            For i = 0 To chunkSize - 1
                Dim itemId = uniqueIds(offset + i)
                Dim itemBalance = SafeDec(BatchedScalar(results, i * 2))
                Dim storeBalance = SafeDec(BatchedScalar(results, i * 2 + 1))

                ' The item-wide total is written only when TblItem has the ItemMelsavel column.
                ' The per-store rows are rebuilt either way.
                If hasItemMelsavel Then
                    AppendBatchedStatement(updateSql, updateParams, statementIndex,
                        "UPDATE dbo.TblItem SET ItemMelsavel=@melsavel WHERE ItemID=@item_id",
                        New SqlParameter("@melsavel", SqlDbType.Decimal) With {.Value = itemBalance},
                        New SqlParameter("@item_id", SqlDbType.Int) With {.Value = CInt(itemId)})
                    statementIndex += 1
                End If

                ' The existing store row is deleted before the insert so each item and store pair
                ' ends with exactly one row holding the new balance.
                AppendBatchedStatement(updateSql, updateParams, statementIndex,
                    "DELETE FROM dbo.TblStoreItem WHERE ItemID=@item_id AND StoreID=@store_id",
                    New SqlParameter("@item_id", SqlDbType.Int) With {.Value = CInt(itemId)},
                    New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
                statementIndex += 1

                Dim insertSql As String = ""
                Dim insertParameters As SqlParameter() = New SqlParameter(-1) {}
                ' The insert is built against the TblStoreItem column list loaded once per call.
                ' The case-insensitive dictionary lets key casing differ from the database column
                ' names.
                BuildInsertParts("TblStoreItem", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"ItemID", CInt(itemId)},
                    {"StoreID", storeId},
                    {"StoreMelsavel", storeBalance}},
                    "", storeColumns, insertSql, insertParameters)
                AppendBatchedStatement(updateSql, updateParams, statementIndex, insertSql, insertParameters)
                statementIndex += 1
            Next

            ' Every write for the chunk runs as one batch in the same transaction, so a failure
            ' can be rolled back with the reads.
            ExecuteBatchedNonQuery(con, tx, updateSql.ToString(), updateParams)
        Next
    End Sub

    Private Shared Sub UpdateSlahiaBalancesBatched(con As SqlConnection, tx As SqlTransaction, lines As DataTable, storeId As Long)
        ' Only the first line for each item and date pair is kept, so duplicate lines produce one
        ' delete, one read and one insert.
        Dim slahiaRows As New List(Of DataRow)()
        Dim seenKeys As New HashSet(Of String)()
        For Each row As DataRow In lines.Rows
            ' The key joins the integer item id with the date as yyyyMMdd, and any time of day is
            ' ignored. Lines without a SlahiaDate are skipped. For example, two lines for item 12
            ' on the same day both give the key 12|yyyyMMdd, and only the first is added.
            If row("SlahiaDate") IsNot DBNull.Value AndAlso seenKeys.Add(Convert.ToInt64(SafeDec(row("ItemID"))).ToString(CultureInfo.InvariantCulture) & "|" & CDate(row("SlahiaDate")).Date.ToString("yyyyMMdd", CultureInfo.InvariantCulture)) Then slahiaRows.Add(row)
        Next
        If slahiaRows.Count = 0 Then Return

        ' Column list of TblSlahiaDate, loaded once and reused for every insert built below.
        Dim columns = LoadColumns(con, tx, "TblSlahiaDate")
        For offset = 0 To slahiaRows.Count - 1 Step 25
            Dim chunkSize = Math.Min(25, slahiaRows.Count - offset)
            Dim selectSql As New StringBuilder()
            Dim selectParams As New List(Of SqlParameter)()
            Dim statementIndex = 0

            For i = 0 To chunkSize - 1
                Dim row = slahiaRows(offset + i)
                Dim itemId = Convert.ToInt64(SafeDec(row("ItemID")))
                ' The old row for the pair is deleted in the read batch, so the write batch only
                ' needs to insert. The running index alternates delete and ledger read.
                AppendBatchedStatement(selectSql, selectParams, statementIndex,
                    "DELETE FROM dbo.TblSlahiaDate WHERE ItemID=@item_id AND StoreID=@store_id AND SlahiaDate=@slahia_date",
                    New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                    New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
                    New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = CDate(row("SlahiaDate")).Date})
                statementIndex += 1
                AppendBatchedStatement(selectSql, selectParams, statementIndex, SlahiaLedgerBalanceSql,
                    New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                    New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
                    New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = CDate(row("SlahiaDate")).Date})
                statementIndex += 1
            Next

            Dim results = ExecuteBatchedTables(con, tx, selectSql.ToString(), selectParams)
            Dim updateSql As New StringBuilder()
            Dim updateParams As New List(Of SqlParameter)()
            For i = 0 To chunkSize - 1
                Dim row = slahiaRows(offset + i)
                ' Balance of this pair recomputed from the ledger, with a missing value taken as
                ' 0.
                Dim balance = SafeDec(BatchedScalar(results, i))
                Dim insertSql As String = ""
                Dim insertParameters As SqlParameter() = New SqlParameter(-1) {}
                BuildInsertParts("TblSlahiaDate", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"ItemID", Convert.ToInt64(SafeDec(row("ItemID")))},
                    {"SlahiaDate", CDate(row("SlahiaDate")).Date},
                    {"StoreID", storeId},
                    {"SlahiaMelsavel", balance}},
                    "", columns, insertSql, insertParameters)
                ' Each pair adds exactly one insert, so the loop counter serves as the statement
                ' index.
                AppendBatchedStatement(updateSql, updateParams, i, insertSql, insertParameters)
            Next
            ExecuteBatchedNonQuery(con, tx, updateSql.ToString(), updateParams)
        Next
    End Sub

    Private Shared Function CalculateTotalValue(lines As DataTable) As Decimal
        ' Null or unparsable AljardQema values add 0. The sum is rounded to 3 decimals, so 1.2345
        ' plus 2.0004 gives 3.2349, which returns 3.235.
        Dim totalValue = 0D
        For Each row As DataRow In lines.Rows
            totalValue += SafeDec(row("AljardQema"))
        Next
        Return Math.Round(totalValue, 3)
    End Function

    Private Shared Function ParseSqlDateOrDbNull(value As String) As Object
        Dim parsedDate As Date
        ' Parsing uses the current culture. Any time part is dropped, and null, blank or
        ' unparsable text becomes DBNull so it can go straight into a SQL parameter.
        If Date.TryParse(If(value, "").Trim(), parsedDate) Then Return parsedDate.Date
        Return DBNull.Value
    End Function

    Private Shared Function NormalizeSourceKind(sourceKind As String) As String
        ' Input is trimmed and compared ignoring case, so " excel " returns "Excel". Empty or
        ' unrecognized values fall back to Manual.
        Dim value = If(sourceKind, "").Trim()
        If value = "" Then Return SourceManual

        If String.Equals(value, SourceAutoZero, StringComparison.OrdinalIgnoreCase) Then Return SourceAutoZero
        If String.Equals(value, SourceAutoUncounted, StringComparison.OrdinalIgnoreCase) Then Return SourceAutoUncounted
        If String.Equals(value, SourceAutoNegative, StringComparison.OrdinalIgnoreCase) Then Return SourceAutoNegative
        If String.Equals(value, SourceExcel, StringComparison.OrdinalIgnoreCase) Then Return SourceExcel
        Return SourceManual
    End Function

    Private Shared Sub EnsureDraft(header As JardSessionHeader)
        ' Throws when the header is missing or its status differs from StatusDraft ignoring case,
        ' which stops edits and approval of sessions that are no longer drafts.
        If header Is Nothing Then Throw New Exception("مسودة الجرد غير موجودة.")
        If Not String.Equals(header.SessionStatus, StatusDraft, StringComparison.OrdinalIgnoreCase) Then
            Throw New Exception("لا يمكن تعديل أو اعتماد مسودة ليست في حالة مسودة.")
        End If
    End Sub

    Private Shared Function CurrentUserNo() As Long
        Try
            ' Any conversion failure yields 0 instead of an exception, so callers always get a
            ' number.
            Return CLng(OBJ.ToDec(User, Nothing))
        Catch
            Return 0
        End Try
    End Function

    Private Shared Function GetConnectionString() As String
        ' Throws a readable error when the shared connection, or its connection string, is missing
        ' or blank.
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse If(OBJ.SQLconn.ConnectionString, "").Trim() = "" Then
            Throw New Exception("نص الاتصال بقاعدة البيانات غير متاح.")
        End If
        Return OBJ.SQLconn.ConnectionString
    End Function

    Private Shared Function DatabaseCacheKey(connectionString As String) As String
        Try
            ' The key uses only the lowercased server and database, so connection strings that
            ' differ in credentials or other options share one key. For example, Data
            ' Source=SRV;Initial Catalog=Stock gives "srv|stock". Text that cannot be parsed falls
            ' back to the whole string, trimmed and lowercased.
            Dim builder As New SqlConnectionStringBuilder(connectionString)
            Return (If(builder.DataSource, "").Trim().ToLowerInvariant() & "|" & If(builder.InitialCatalog, "").Trim().ToLowerInvariant())
        Catch
            Return (If(connectionString, "").Trim().ToLowerInvariant())
        End Try
    End Function

    Private Shared Function SchemaCacheKey(connectionString As String) As String
        ' Prefixes the database key with a schema version number, so a different number yields
        ' keys distinct from existing ones.
        Return "jardschema|v" & (1).ToString(CultureInfo.InvariantCulture) & "|" & DatabaseCacheKey(connectionString)
    End Function

    Private Shared Function SafeString(value As Object) As String
        ' Null and DBNull both become an empty string. Other values are formatted with the
        ' invariant culture.
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function SafeInt(value As Object) As Integer
        ' Rounds the decimal to an integer using banker's rounding, so 2.5 gives 2 and 3.5 gives
        ' 4. Values beyond the Int32 range throw, because this conversion is outside SafeDec's
        ' catch.
        Return CInt(SafeDec(value))
    End Function

    Private Shared Function SafeDec(value As Object) As Decimal
        ' Null and DBNull give 0.
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Try
            ' Common numeric types are converted directly. A Double such as NaN cannot convert,
            ' and the catch then turns it into 0.
            If TypeOf value Is Decimal Then Return DirectCast(value, Decimal)
            If TypeOf value Is Integer Then Return CDec(value)
            If TypeOf value Is Long Then Return CDec(value)
            If TypeOf value Is Double Then Return CDec(value)

            ' Other values are parsed as text, with the invariant culture tried before the current
            ' one. Text neither culture accepts returns 0.
            Dim text = Convert.ToString(value, CultureInfo.InvariantCulture)
            Dim parsed As Decimal = 0D
            If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then Return parsed
            If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then Return parsed
        Catch
        End Try
        Return 0D
    End Function

End Class
