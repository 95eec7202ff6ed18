' Reads and repairs the cached stock balances behind a count-memo save, comparing each cache with
' totals summed from movement lines for the same store. The two statement builders share a
' pattern: active request indexes become a parameterized VALUES table, and a Pos column equal to
' index plus one maps result rows back to their requests. HealBalanceCachesForChunk works on
' balance rows from the balances query. Where a cache differs from its ledger, it calls
' RepairBalanceCachesFromLedger once for the chunk and then patches those in-memory rows to match.
' The whole flow expects a caller-supplied connection and transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Produces one SELECT that returns, for every active request, cached and ledger-derived
    ''' balances side by side so a caller can detect drift between them. It writes the SQL into sql
    ''' and appends parameters to the caller's list.
    ''' </summary>
    Private Shared Sub BuildBalancesSetStatement(
        ByRef sql As String,
        parameters As List(Of SqlParameter),
        requests As IList(Of JardSaveLineRequest),
        active As List(Of Integer),
        header As JardSessionHeader,
        itemRows() As DataRow)
        Dim sb As New StringBuilder()
        ' Parameter names carry the request index i, so each row's names are unique within the
        ' batch even when active skips indexes.
        For Each i As Integer In active
            If sb.Length > 0 Then sb.Append(",")
            Dim posParam = "@pos" & i.ToString(CultureInfo.InvariantCulture)
            Dim itemParam = "@item" & i.ToString(CultureInfo.InvariantCulture)
            Dim slahParam = "@slah" & i.ToString(CultureInfo.InvariantCulture)
            Dim expParam = "@exp" & i.ToString(CultureInfo.InvariantCulture)
            ' The CASTs type the VALUES columns. For active = {0,2}, this yields (CAST(@pos0 AS
            ' int),...),(CAST(@pos2 AS int),...), with Pos values 1 and 3.
            sb.Append("(CAST(" & posParam & " AS int),CAST(" & itemParam & " AS bigint),CAST(" &
                      slahParam & " AS date),CAST(" & expParam & " AS int))")
            parameters.Add(New SqlParameter(posParam, SqlDbType.Int) With {.Value = i + 1})
            parameters.Add(New SqlParameter(itemParam, SqlDbType.BigInt) With {.Value = requests(i).ItemId})
            parameters.Add(New SqlParameter(slahParam, SqlDbType.Date) With {.Value = ParseSqlDateOrDbNull(requests(i).SlahiaDateText)})
            ' HasExpiry is 1 only when the item row's ItemHasSlahia is exactly 1; any other value,
            ' including a null read through SafeDec, becomes 0.
            parameters.Add(New SqlParameter(expParam, SqlDbType.Int) With {.Value = If(SafeDec(itemRows(i)("ItemHasSlahia")) = 1D, 1, 0)})
        Next
        ' UPDLOCK,HOLDLOCK on the cache tables keeps the read cache rows locked until the
        ' transaction ends. Every ledger sum uses the same filters: not waiting, not deleted,
        ' sheet movement not stopped, and document types 5, 17, 13 and 18 excluded. StoreLedger is
        ' computed only for expiry items or rows without a date, and otherwise reads 0. Watermark
        ' repeats the current highest movement IDNumber on every row.
        sql = "
SELECT v.Pos,
       ISNULL((SELECT TOP(1) si.StoreMelsavel FROM dbo.TblStoreItem si WITH (UPDLOCK,HOLDLOCK) WHERE si.ItemID=v.ItemID AND si.StoreID=@store_id),0) AS StoreBook,
       CASE WHEN v.HasExpiry=1 OR v.SlahiaDate IS NULL THEN
       ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0))
             FROM dbo.TblFatoraHaraka h
             INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
             INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
             WHERE h.ItemID=v.ItemID
               AND h.StoreID=@store_id
               AND ISNULL(f.DocumentWait,0)<>1
               AND ISNULL(f.Del,0)<>1
               AND ISNULL(s.StopFatoraHaraka,0)<>1
               AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)),0) ELSE 0 END AS StoreLedger,
       CASE WHEN v.HasExpiry=1 THEN
       ISNULL((SELECT SUM(ISNULL(sd.SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate sd WITH (UPDLOCK,HOLDLOCK) WHERE sd.ItemID=v.ItemID AND sd.StoreID=@store_id),0) ELSE 0 END AS SlahiaCached,
       CASE WHEN v.HasExpiry=1 THEN
       ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))
             FROM dbo.TblFatoraHaraka h
             INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
             INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
             WHERE h.ItemID=v.ItemID AND h.StoreID=@store_id AND h.SlahiaDate IS NOT NULL
               AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
               AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)),0) ELSE 0 END AS MovementExpiry,
       CASE WHEN v.SlahiaDate IS NOT NULL THEN
       ISNULL((SELECT SUM(ISNULL(sd.SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate sd WITH (UPDLOCK,HOLDLOCK) WHERE sd.ItemID=v.ItemID AND sd.StoreID=@store_id AND sd.SlahiaDate=v.SlahiaDate),0) ELSE 0 END AS SlahiaBook,
       CASE WHEN v.SlahiaDate IS NOT NULL THEN
       ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0))
             FROM dbo.TblFatoraHaraka h
             INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
             INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
             WHERE h.ItemID=v.ItemID
               AND h.StoreID=@store_id
               AND h.SlahiaDate=v.SlahiaDate
               AND ISNULL(f.DocumentWait,0)<>1
               AND ISNULL(f.Del,0)<>1
               AND ISNULL(s.StopFatoraHaraka,0)<>1
               AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)),0) ELSE 0 END AS SlahiaLedger,
       (SELECT ISNULL(MAX(IDNumber),0) FROM dbo.TblFatoraHaraka WITH (READCOMMITTED)) AS Watermark
FROM (VALUES " & sb.ToString() & ") AS v(Pos,ItemID,SlahiaDate,HasExpiry)"
        ' A single @store_id serves every row and subquery, so it is added once after the loop.
        parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
    End Sub

    ''' <summary>
    ''' Finds, for each active request, the newest non-deleted memo line in the session with the
    ''' same item and expiry date.
    ''' </summary>
    Private Shared Sub BuildExistingLinesSetStatement(
        ByRef sql As String,
        parameters As List(Of SqlParameter),
        requests As IList(Of JardSaveLineRequest),
        active As List(Of Integer),
        header As JardSessionHeader)
        Dim sb As New StringBuilder()
        For Each i As Integer In active
            If sb.Length > 0 Then sb.Append(",")
            Dim posParam = "@pos" & i.ToString(CultureInfo.InvariantCulture)
            Dim itemParam = "@item" & i.ToString(CultureInfo.InvariantCulture)
            Dim slahParam = "@slah" & i.ToString(CultureInfo.InvariantCulture)
            sb.Append("(CAST(" & posParam & " AS int),CAST(" & itemParam & " AS bigint),CAST(" &
                      slahParam & " AS date))")
            parameters.Add(New SqlParameter(posParam, SqlDbType.Int) With {.Value = i + 1})
            parameters.Add(New SqlParameter(itemParam, SqlDbType.BigInt) With {.Value = requests(i).ItemId})
            parameters.Add(New SqlParameter(slahParam, SqlDbType.Date) With {.Value = ParseSqlDateOrDbNull(requests(i).SlahiaDateText)})
        Next
        ' A NULL request date matches only lines whose date is also NULL. ROW_NUMBER ordered by
        ' JardSessionLineID descending keeps only the highest line id for each item and date, and
        ' Pos links that line back to its request.
        sql = "
SELECT x.* FROM (
SELECT l.*,
       ROW_NUMBER() OVER(PARTITION BY l.ItemID, l.SlahiaDate ORDER BY l.JardSessionLineID DESC) AS JardRowNumber,
       v.Pos AS Pos
FROM (VALUES " & sb.ToString() & ") AS v(Pos,ItemID,SlahiaDate)
INNER JOIN dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK)
   ON l.SessionID=@session_id
  AND l.ItemID=v.ItemID
  AND ISNULL(l.Del,0)<>1
  AND ((v.SlahiaDate IS NULL AND l.SlahiaDate IS NULL) OR l.SlahiaDate=v.SlahiaDate)
) x WHERE x.JardRowNumber=1"
        ' @session_id is added once, after the per-row parameters.
        parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
    End Sub

    ' إصلاح احترازي للكاشات من دفتر المخزن لأصناف منتقاة فقط. يُكتب TblItem.ItemMelsavel
    ' فقط إن وُجد العمود (قاعدة بلا عمود لا تعطّل المسار).
    Private Shared Function RepairBalanceCachesFromLedger(
        con As SqlConnection,
        tx As SqlTransaction,
        storeId As Long,
        items As IList(Of JardHealItem)) As Dictionary(Of Long, Decimal)
        Dim result As New Dictionary(Of Long, Decimal)()
        ' Null or empty input returns an empty dictionary without touching the database.
        If items Is Nothing OrElse items.Count = 0 Then Return result

        Dim vals As New StringBuilder()
        Dim pars As New List(Of SqlParameter)()
        For i As Integer = 0 To items.Count - 1
            If vals.Length > 0 Then vals.Append(",")
            Dim pid = "@h" & i.ToString(CultureInfo.InvariantCulture)
            ' Only the item id is a parameter; the two boolean flags are inlined as the literals 1
            ' or 0.
            vals.Append("(CAST(" & pid & " AS bigint)," & If(items(i).Store, "1", "0") & "," &
                        If(items(i).Dates, "1", "0") & ")")
            pars.Add(New SqlParameter(pid, SqlDbType.BigInt) With {.Value = items(i).ItemId})
        Next
        pars.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})

        Dim sql As New StringBuilder()
        ' @l has ItemID as primary key, so the caller must pass each item once or the insert
        ' fails. StoreLedger is filtered by store. ItemLedger sums movements across all stores and
        ' is computed only for DoStore items. Store caches are updated where a row exists and
        ' inserted where one is missing.
        sql.Append("
DECLARE @l TABLE (ItemID bigint NOT NULL PRIMARY KEY, DoStore int NOT NULL, DoDates int NOT NULL, StoreLedger decimal(18,3) NOT NULL, ItemLedger decimal(18,3) NOT NULL);
INSERT INTO @l (ItemID, DoStore, DoDates, StoreLedger, ItemLedger)
SELECT v.ItemID, v.DoStore, v.DoDates,
       ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0))
               FROM dbo.TblFatoraHaraka h
               INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
               INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
               WHERE h.ItemID=v.ItemID AND h.StoreID=@store_id
                 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)),0),
       CASE WHEN v.DoStore=1 THEN ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0))
               FROM dbo.TblFatoraHaraka h
               INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
               INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
               WHERE h.ItemID=v.ItemID
                 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)),0) ELSE 0 END
FROM (VALUES " & vals.ToString() & ") AS v(ItemID,DoStore,DoDates);
UPDATE si SET StoreMelsavel = l.StoreLedger
FROM dbo.TblStoreItem si
INNER JOIN @l l ON si.ItemID=l.ItemID
WHERE si.StoreID=@store_id AND l.DoStore=1;
INSERT INTO dbo.TblStoreItem (ItemID, StoreID, StoreMelsavel)
SELECT l.ItemID, @store_id, l.StoreLedger
FROM @l l
WHERE l.DoStore=1 AND NOT EXISTS (SELECT 1 FROM dbo.TblStoreItem si WHERE si.ItemID=l.ItemID AND si.StoreID=@store_id);
")
        ' The column check runs inside the same transaction, and its result decides whether the
        ' item-level update is added to the batch.
        If HasColumn(con, tx, "TblItem", "ItemMelsavel") Then
            sql.Append("UPDATE i SET ItemMelsavel = l.ItemLedger FROM dbo.TblItem i INNER JOIN @l l ON i.ItemID=l.ItemID WHERE l.DoStore=1;
")
        End If
        ' @d holds per-date ledger totals for DoDates items. Among duplicate cache rows for one
        ' item and date, only the row with the largest cached value receives the ledger, and the
        ' rest are zeroed. Example: cached 5 and 3 with ledger 6 become 6 and 0. Cache rows with
        ' no movements get 0, and missing dates are inserted only when their ledger is non-zero.
        sql.Append("
DECLARE @d TABLE (ItemID bigint NOT NULL, SlahiaDate date NOT NULL, Ledger decimal(18,3) NOT NULL, PRIMARY KEY (ItemID, SlahiaDate));
INSERT INTO @d (ItemID, SlahiaDate, Ledger)
SELECT h.ItemID, CAST(h.SlahiaDate AS date), SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0))
FROM dbo.TblFatoraHaraka h
INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
INNER JOIN @l l ON l.ItemID=h.ItemID AND l.DoDates=1
WHERE h.StoreID=@store_id AND h.SlahiaDate IS NOT NULL
                 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)
GROUP BY h.ItemID, CAST(h.SlahiaDate AS date);
;WITH x AS (
    SELECT sd.SlahiaMelsavel AS CachedValue,
           ROW_NUMBER() OVER (PARTITION BY sd.ItemID, CAST(sd.SlahiaDate AS date) ORDER BY ISNULL(sd.SlahiaMelsavel,0) DESC) AS RowPos,
           ISNULL(d.Ledger,0) AS Ledger
    FROM dbo.TblSlahiaDate sd
    INNER JOIN @l l ON l.ItemID=sd.ItemID AND l.DoDates=1
    LEFT JOIN @d d ON d.ItemID=sd.ItemID AND d.SlahiaDate=CAST(sd.SlahiaDate AS date)
    WHERE sd.StoreID=@store_id
)
UPDATE x SET CachedValue = CASE WHEN RowPos=1 THEN Ledger ELSE 0 END;
INSERT INTO dbo.TblSlahiaDate (ItemID, SlahiaDate, StoreID, SlahiaMelsavel)
SELECT d.ItemID, d.SlahiaDate, @store_id, d.Ledger
FROM @d d
WHERE d.Ledger<>0 AND NOT EXISTS (SELECT 1 FROM dbo.TblSlahiaDate sd WHERE sd.ItemID=d.ItemID AND sd.StoreID=@store_id AND CAST(sd.SlahiaDate AS date)=d.SlahiaDate);
SELECT si.ItemID, MAX(si.StoreMelsavel) AS StoreMelsavel
FROM dbo.TblStoreItem si
INNER JOIN @l l ON si.ItemID=l.ItemID AND l.DoStore=1
WHERE si.StoreID=@store_id
GROUP BY si.ItemID;")
        ' Only the last result set, the final SELECT of stored store caches, is read. Items with
        ' DoStore = 0 never appear in the returned dictionary.
        Dim tables = ExecuteBatchedTables(con, tx, sql.ToString(), pars)
        If tables.Count > 0 AndAlso tables(tables.Count - 1) IsNot Nothing Then
            For Each r As DataRow In tables(tables.Count - 1).Rows
                result(Convert.ToInt64(SafeDec(r("ItemID")))) = SafeDec(r("StoreMelsavel"))
            Next
        End If
        Return result
    End Function

    ' أي تناقض في القيم المسجّلة فعلاً يُرفع تلقائياً ليعبّر عن حقيقة الحركة.
    ' لا يُكتب رقم يدوي بديل للحقيقة؛ إنما يُبنى كل قيمة من الدفاتر بنفس المعادلة المشتركة.
    Private Shared Function HealBalanceCachesForChunk(
        con As SqlConnection,
        tx As SqlTransaction,
        header As JardSessionHeader,
        requests As IList(Of JardSaveLineRequest),
        skipped() As Boolean,
        itemRows() As DataRow,
        balancesRows() As DataRow,
        ledgerAlwaysRead As Boolean) As Boolean()

        ' A warning flag is set for an expiry item whose store ledger differs from the sum of its
        ' dated movements, meaning part of its quantity is not allocated to expiry dates.
        Dim healWarnings(requests.Count - 1) As Boolean

        Dim healItems As Dictionary(Of Long, JardHealItem) = Nothing
        For i As Integer = 0 To requests.Count - 1
            ' Skipped requests and rows without balance or item data are ignored here and again in
            ' the patch loop below.
            If skipped(i) OrElse balancesRows(i) Is Nothing OrElse itemRows(i) Is Nothing Then Continue For
            Dim b = balancesRows(i)
            Dim hasExp = SafeDec(itemRows(i)("ItemHasSlahia")) = 1D
            Dim hasSlah = ParseSqlDateOrDbNull(requests(i).SlahiaDateText) IsNot DBNull.Value
            Dim storeMismatch As Boolean = False
            Dim slahiaMismatch As Boolean = False
            ' يُفحص دفتر المخزن دائماً عند ledgerAlwaysRead، أو لأصناف الصلاحية، أو لسطر بلا تاريخ صلاحية.
            If ledgerAlwaysRead OrElse hasExp OrElse Not hasSlah Then
                ' The cached book is rounded to 3 decimals before comparison, while the ledger is
                ' not. Example: book 10.0012 rounds to 10.001; against ledger 10, the gap of 0.001
                ' exceeds 0.0001, so a mismatch is recorded.
                Dim storeBook = Math.Round(SafeDec(b("StoreBook")), 3)
                Dim storeLedger = SafeDec(b("StoreLedger"))
                If Math.Abs(storeBook - storeLedger) > 0.0001D Then storeMismatch = True
            End If
            If hasExp Then
                ' كاش الصلاحيات يُقارن بحركات الصلاحية، واختلاف دفتر المخزن عنها يحمل تحذيراً.
                If Math.Abs(SafeDec(b("SlahiaCached")) - SafeDec(b("MovementExpiry"))) > 0.0001D Then slahiaMismatch = True
                If Math.Abs(SafeDec(b("StoreLedger")) - SafeDec(b("MovementExpiry"))) > 0.0001D Then healWarnings(i) = True
            End If
            ' The per-date check runs for any dated line, whether or not the item is flagged for
            ' expiry.
            If hasSlah AndAlso Math.Abs(Math.Round(SafeDec(b("SlahiaBook")), 3) - SafeDec(b("SlahiaLedger"))) > 0.0001D Then slahiaMismatch = True
            If storeMismatch OrElse slahiaMismatch Then
                If healItems Is Nothing Then healItems = New Dictionary(Of Long, JardHealItem)()
                Dim heal As JardHealItem = Nothing
                ' Requests sharing an ItemId merge into one heal entry, with flags OR-ed together.
                ' This keeps item ids distinct for the @l primary key.
                If Not healItems.TryGetValue(requests(i).ItemId, heal) Then
                    heal = New JardHealItem() With {.ItemId = requests(i).ItemId}
                    healItems(requests(i).ItemId) = heal
                End If
                If storeMismatch Then heal.Store = True
                If slahiaMismatch Then heal.Dates = True
            End If
        Next
        ' When nothing mismatched, the dictionary stays Nothing and no repair batch is sent.
        If healItems Is Nothing Then Return healWarnings

        ' الكاشات تُصلَح من الدفاتر دفعةً واحدة؛ ثم تُحدَّث قيم الحزمة المُسجَّلة في الذاكرة.
        Dim ledgers = RepairBalanceCachesFromLedger(con, tx, header.StoreID,
                                                     New List(Of JardHealItem)(healItems.Values))
        ' After the repair, every row whose item was healed is patched, including rows that
        ' matched on their own, so later logic sees values consistent with the repaired caches.
        For i As Integer = 0 To requests.Count - 1
            If skipped(i) OrElse balancesRows(i) Is Nothing OrElse itemRows(i) Is Nothing Then Continue For
            Dim heal As JardHealItem = Nothing
            If Not healItems.TryGetValue(requests(i).ItemId, heal) Then Continue For
            Dim b = balancesRows(i)
            If heal.Store Then
                Dim ld As Decimal = Nothing
                ' StoreBook takes the value actually stored after the repair; if the item is
                ' missing from the result, the old value stays.
                If ledgers.TryGetValue(requests(i).ItemId, ld) Then b("StoreBook") = ld
            End If
            If heal.Dates Then
                ' The date caches are set to the ledger values already in the row, not reread from
                ' the database.
                If SafeDec(itemRows(i)("ItemHasSlahia")) = 1D Then b("SlahiaCached") = b("MovementExpiry")
                If ParseSqlDateOrDbNull(requests(i).SlahiaDateText) IsNot DBNull.Value Then b("SlahiaBook") = b("SlahiaLedger")
            End If
        Next
        Return healWarnings
    End Function

    ''' <summary>
    ''' A null list is ignored, and a warning with the same item and text is added only once. The
    ''' duplicate check is a linear scan of the list.
    ''' </summary>
    Private Shared Sub AddSaveWarning(warnings As List(Of SilaItemJardMemoSaveWarning), itemId As Long, text As String)
        If warnings Is Nothing Then Return
        For Each x In warnings
            If x.ItemID = itemId AndAlso x.Text = text Then Return
        Next
        warnings.Add(New SilaItemJardMemoSaveWarning() With {.ItemID = itemId, .Text = text})
    End Sub

    ''' <summary>
    ''' Builds the warning text shown when an item has quantity not distributed over expiry dates,
    ''' stating that the count was still saved.
    ''' </summary>
    Private Shared Function UnallocatedExpiryWarningText(itemName As String) As String
        Return "تنبيه: للصنف " & itemName & " كمية غير موزعة على تواريخ صلاحية؛ حُفظ العدّ."
    End Function

End Class
