' Checks whether an inventory-count session is ready by comparing cached store and expiry-date
' balances with a ledger summed from posted movement rows, and fills uncounted, zero or negative
' items automatically. Auto-fill reads its candidate rows in a serializable preflight transaction.
' It then re-locks the header in a second serializable transaction and saves the lines in chunks.
' The preview path classifies the same candidates without writing anything. RefreshDifferences
' runs re-anchoring, ledger validation, recalculation and total updates in that order, all inside
' one serializable transaction. The readiness checks send item ids in groups of 500, each id bound
' to its own parameter in a VALUES list.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Globalization

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' The Source values are stamped on each saved auto-fill line. The AutoFill values are mode
    ''' strings compared case-insensitively, and any other mode produces SourceAutoUncounted.
    ''' </summary>
    Public Const SourceAutoUncounted As String = "AutoUncounted"
    Public Const SourceAutoZero As String = "AutoZero"
    Public Const SourceAutoNegative As String = "AutoNegative"
    Public Const AutoFillNegative As String = "Negative"
    Public Const AutoFillZero As String = "Zero"

    ' Chunk size for source auto fill save to prevent watchdog timeout.
    ''' <summary>
    ''' Used by the readiness checks for each set of item ids sent in a single VALUES list.
    ''' </summary>
    Private Const ReadinessSetChunkSize As Integer = 500

    ''' <summary>
    ''' CurrentStoreMelsavel is the book quantity plus the movement after the count; BookKmia 10 and
    ''' MovementAfterCount -3 give 7.000. When RolledPhysicalKmia is null, KmiaJard is used.
    ''' SheetItemAllowed and MelsavelChanged are fixed values.
    ''' </summary>
    Private Shared Function LoadReadinessPersistedRows(sessionId As Long) As DataTable
        ' Lines with Del = 1 are skipped, and a null Del counts as live. The LEFT JOIN keeps lines
        ' whose item row is absent; for those, ItemHasSlahia reads 0.
        Return ExecuteDataTable("
SELECT l.ItemID,
       ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
       ISNULL(l.JardDone,0) AS JardDone,
       CAST(1 AS bigint) AS SheetItemAllowed,
       l.PhysicalKmia,
       l.ItemCost,
       l.UnitKmia,
       CAST(0 AS bigint) AS MelsavelChanged,
       ISNULL(l.RolledPhysicalKmia,l.KmiaJard) AS RolledPhysicalKmia,
       l.SlahiaDate,
       CAST(ISNULL(l.BookKmia,0)+ISNULL(l.MovementAfterCount,0) AS decimal(18,3)) AS CurrentStoreMelsavel,
       l.KmiaJard,
       l.BookKmia
  FROM dbo.TblItemJardMemoLine l
  LEFT JOIN dbo.TblItem i ON i.ItemID=l.ItemID
 WHERE l.SessionID=@session_id AND ISNULL(l.Del,0)<>1",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
    End Function

    ''' <summary>
    ''' For each item this compares four totals: the cached store balance, the cached sum of expiry
    ''' buckets, the ledger total, and the ledger total of dated movements only. Any pair that
    ''' differs by more than 0.0001 puts the item in the returned set. Example: cached 10, expiry
    ''' 10, ledger 10, dated ledger 8 makes the item both a failure and unallocated.
    ''' </summary>
    Private Shared Function ReadinessExpiryFailures(con As SqlConnection, tx As SqlTransaction, storeId As Long, itemIds As ICollection(Of Long), unallocated As HashSet(Of Long)) As HashSet(Of Long)
        Dim result As New HashSet(Of Long)()
        ' Null or empty input returns an empty set without querying, and the caller's unallocated
        ' set is left untouched.
        If itemIds Is Nothing OrElse itemIds.Count = 0 Then Return result
        Dim ids As New List(Of Long)(itemIds)
        ' Ids are walked in slices; 1201 ids give slices at 0, 500 and 1000 with counts 500, 500
        ' and 201.
        For startIndex = 0 To ids.Count - 1 Step ReadinessSetChunkSize
            Dim count = Math.Min(ReadinessSetChunkSize, ids.Count - startIndex)
            Dim values As New StringBuilder()
            Dim parameters As New List(Of SqlParameter)()
            For i = 0 To count - 1
                If values.Length > 0 Then values.Append(",")
                ' Parameter names restart at @i0 for every slice, which works because each slice
                ' runs its own query with a fresh parameter list.
                values.Append("(@i" & i.ToString(CultureInfo.InvariantCulture) & ")")
                parameters.Add(New SqlParameter("@i" & i.ToString(CultureInfo.InvariantCulture), SqlDbType.BigInt) With {.Value = ids(startIndex + i)})
            Next
            ' OUTER APPLY keeps every id even when it has no store row or movements, and ISNULL
            ' turns those gaps into 0. Ledger quantity is KmiaShra minus KmiaPay over invoices
            ' that are neither waiting nor deleted, on sheets without StopFatoraHaraka set and
            ' outside the listed document types.
            Dim sql As String = "
SELECT v.ItemID,
       ISNULL(si.StoreMelsavel,0) AS CachedStore,
       ISNULL(se.CachedExpiry,0) AS CachedExpiry,
       ISNULL(la.LedgerStore,0) AS LedgerStore,
       ISNULL(le.LedgerExpiry,0) AS LedgerExpiry
FROM (VALUES " & values.ToString() & ") AS v(ItemID)
OUTER APPLY (SELECT TOP(1) si.StoreMelsavel FROM dbo.TblStoreItem si WHERE si.ItemID=v.ItemID AND si.StoreID=@store_id) si
OUTER APPLY (SELECT SUM(ISNULL(sd.SlahiaMelsavel,0)) AS CachedExpiry FROM dbo.TblSlahiaDate sd WHERE sd.ItemID=v.ItemID AND sd.StoreID=@store_id) se
OUTER APPLY (SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0) AS LedgerStore
             FROM dbo.TblFatoraHaraka h
             INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
             INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
             WHERE h.ItemID=v.ItemID AND h.StoreID=@store_id
               AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
               AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)) la
OUTER APPLY (SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) AS LedgerExpiry
             FROM dbo.TblFatoraHaraka h
             INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
             INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
             WHERE h.ItemID=v.ItemID AND h.StoreID=@store_id AND h.SlahiaDate IS NOT NULL
               AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
               AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)) le"
            ' @store_id is appended after the id parameters, and all slice queries share it.
            parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
            For Each row As DataRow In ExecuteDataTable(con, tx, sql, parameters.ToArray()).Rows
                Dim itemId = Convert.ToInt64(SafeDec(row("ItemID")))
                ' Only the cached store total is rounded to 3 decimals; the other three totals are
                ' compared unrounded within the 0.0001 tolerance.
                Dim storeTotal = Decimal.Round(SafeDec(row("CachedStore")), 3)
                Dim expiryTotal = SafeDec(row("CachedExpiry"))
                Dim ledgerStore = SafeDec(row("LedgerStore"))
                Dim ledgerExpiry = SafeDec(row("LedgerExpiry"))
                ' Here the ledger total differs from its dated part, so some movements carry no
                ' expiry date. The id is added to the caller's set, which therefore must not be
                ' null once rows come back.
                If Math.Abs(ledgerStore - ledgerExpiry) > 0.0001D Then unallocated.Add(itemId)
                If Math.Abs(storeTotal - ledgerStore) > 0.0001D OrElse Math.Abs(ledgerStore - ledgerExpiry) > 0.0001D _
                   OrElse Math.Abs(expiryTotal - ledgerExpiry) > 0.0001D OrElse Math.Abs(storeTotal - expiryTotal) > 0.0001D Then
                    result.Add(itemId)
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns True at the first mismatch found. It tests, in order: a counted item already in
    ''' expiryFailures, then a counted item whose cached store balance differs from the ledger, then
    ''' a counted line whose date bucket differs from the ledger for the same bucket.
    ''' </summary>
    Private Shared Function ReadinessHasLedgerMismatch(con As SqlConnection, tx As SqlTransaction, header As JardSessionHeader, sessionId As Long, expiryFailures As HashSet(Of Long)) As Boolean
        Dim itemsTable = ExecuteDataTable(con, tx, "
SELECT DISTINCT l.ItemID
FROM dbo.TblItemJardMemoLine l
WHERE l.SessionID=@session_id AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
        Dim itemIds As New List(Of Long)()
        For Each row As DataRow In itemsTable.Rows
            Dim itemId = Convert.ToInt64(SafeDec(row("ItemID")))
            ' Ids of zero or below are ignored. DISTINCT means each item is seen once even when it
            ' has several dated lines.
            If itemId > 0L Then
                itemIds.Add(itemId)
                ' Returns before the remaining ids are read, so no totals query runs at all.
                If expiryFailures.Contains(itemId) Then Return True
            End If
        Next
        ' A session with no counted lines is reported as matching without any ledger queries.
        If itemIds.Count = 0 Then Return False

        For startIndex = 0 To itemIds.Count - 1 Step ReadinessSetChunkSize
            Dim chunkCount = Math.Min(ReadinessSetChunkSize, itemIds.Count - startIndex)
            ' BuildValuesList creates this list through its ByRef argument.
            Dim parameters As List(Of SqlParameter) = Nothing
            Dim values As String = BuildValuesList(itemIds, startIndex, chunkCount, parameters)
            ' Item parameters are named @v0 onward, so @store_id cannot collide with them.
            parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
            Dim totalsTable = ExecuteDataTable(con, tx, "
SELECT v.ItemID,
       ISNULL(si.StoreMelsavel,0) AS CachedTotal,
       ISNULL(la.LedgerTotal,0) AS LedgerTotal
FROM (VALUES " & values & ") AS v(ItemID)
OUTER APPLY (SELECT TOP(1) si.StoreMelsavel FROM dbo.TblStoreItem si WHERE si.ItemID=v.ItemID AND si.StoreID=@store_id) si
OUTER APPLY (SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0) AS LedgerTotal
             FROM dbo.TblFatoraHaraka h
             INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
             INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
             WHERE h.ItemID=v.ItemID AND h.StoreID=@store_id
               AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
               AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)) la",
                parameters.ToArray())
            For Each row As DataRow In totalsTable.Rows
                ' Example: a cached 7.0004 rounds to 7.000 and matches a ledger of 7.
                If Math.Abs(Decimal.Round(SafeDec(row("CachedTotal")), 3) - SafeDec(row("LedgerTotal"))) > 0.0001D Then Return True
            Next
        Next

        ' This query is bound only by session and store and is not sliced. An undated line
        ' compares the whole store balance, while a dated line compares that date's cached bucket
        ' with the ledger rows carrying the same SlahiaDate.
        Dim bucketsTable = ExecuteDataTable(con, tx, "
SELECT l.ItemID, l.SlahiaDate,
       CASE WHEN l.SlahiaDate IS NULL
            THEN ISNULL((SELECT TOP(1) si.StoreMelsavel FROM dbo.TblStoreItem si WHERE si.ItemID=l.ItemID AND si.StoreID=@store_id),0)
            ELSE ISNULL((SELECT SUM(ISNULL(sd.SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate sd WHERE sd.ItemID=l.ItemID AND sd.StoreID=@store_id AND sd.SlahiaDate=l.SlahiaDate),0)
       END AS CachedBalance,
       CASE WHEN l.SlahiaDate IS NULL
            THEN ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0))
                         FROM dbo.TblFatoraHaraka h
                         INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
                         INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
                         WHERE h.ItemID=l.ItemID AND h.StoreID=@store_id
                           AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                           AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)),0)
            ELSE ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0))
                         FROM dbo.TblFatoraHaraka h
                         INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
                         INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
                         WHERE h.ItemID=l.ItemID AND h.StoreID=@store_id AND h.SlahiaDate=l.SlahiaDate
                           AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                           AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)),0)
       END AS MovementBalance
FROM dbo.TblItemJardMemoLine l
WHERE l.SessionID=@session_id AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
        For Each row As DataRow In bucketsTable.Rows
            If Math.Abs(Decimal.Round(SafeDec(row("CachedBalance")), 3) - SafeDec(row("MovementBalance"))) > 0.0001D Then Return True
        Next
        Return False
    End Function

    Private Shared Function BuildValuesList(itemIds As IList(Of Long), start As Integer, count As Integer, ByRef parameters As List(Of SqlParameter)) As String
        Dim values As New StringBuilder()
        If parameters Is Nothing Then parameters = New List(Of SqlParameter)()
        For i = 0 To count - 1
            If values.Length > 0 Then values.Append(",")
            Dim parameterName As String = "@v" & i.ToString(CultureInfo.InvariantCulture)
            values.Append("(" & parameterName & ")")
            parameters.Add(New SqlParameter(parameterName, SqlDbType.BigInt) With {.Value = itemIds(start + i)})
        Next
        Return values.ToString()
    End Function

    ''' <summary>
    ''' Each candidate is run through the calculator with its store balance, a counted quantity of
    ''' 0, ratio 1 and its cost, and the results are tallied. A positive shortage is checked first;
    ''' a surplus counts only when there is no shortage, and anything else counts as matched.
    ''' </summary>
    Public Shared Function PreviewAutoFill(sessionId As Long, mode As String) As SilaItemJardMemoAutoFillPreview

        Dim preview As New SilaItemJardMemoAutoFillPreview()
        EnsureSchema()

        Using con As New SqlConnection(GetConnectionString())
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.ReadCommitted)

                ' Draft state, sheet permission and store/cost scope are checked before reading. A
                ' throw leaves the transaction uncommitted when the Using block disposes it.
                Dim header As JardSessionHeader = LoadHeader(con, tx, sessionId, False, False)
                EnsureDraft(header)
                EnsureSheetAllowedForCurrentUser(con, tx, header.SheetID)
                EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)

                Dim dt As DataTable = LoadAutoFillCandidates(con, tx, header, mode)

                For Each row As DataRow In dt.Rows
                    Dim storeMelsavel As Decimal = SafeDec(row("StoreMelsavel"))
                    Dim unitCount As Decimal = 0D
                    Dim ratio As Decimal = 1D
                    Dim itemCost As Decimal = SafeDec(row("ItemCost"))

                    Dim countResult As VelratoInventoryCountResult = VelratoInventoryCountCalculator.Calculate(storeMelsavel, unitCount, ratio, itemCost)

                    preview.RowCount += 1
                    If countResult.ShortageQuantity > 0D Then
                        preview.ShortageCount += 1
                        preview.TotalShortage += countResult.ShortageQuantity
                        preview.TotalShortageValue += countResult.AdjustmentValue
                    ElseIf countResult.SurplusQuantity > 0D Then
                        preview.SurplusCount += 1
                        preview.TotalSurplus += countResult.SurplusQuantity
                        preview.TotalSurplusValue += countResult.AdjustmentValue
                    Else
                        preview.MatchedCount += 1
                    End If
                Next

                ' The commit only ends the read transaction, because nothing is written here.
                tx.Commit()
            End Using
        End Using

        Return preview

    End Function

    ''' <summary>Returns the number of saved auto-fill lines.</summary>
    Public Shared Function AutoFill(sessionId As Long, mode As String) As Integer
        ' Warnings and error messages are dropped here, so a failed save shows up only as 0.
        ' Preflight failures still throw.
        Return ExecuteAutoFill(sessionId, mode).SavedCount
    End Function

    ''' <summary>
    ''' Main source auto fill logic with header lock and line chunking to prevent watchdog timeout.
    ''' </summary>
    Public Shared Function ExecuteAutoFill(sessionId As Long, mode As String) As SilaItemJardMemoAutoFillResult
        EnsureSchema()

        Dim result As New SilaItemJardMemoAutoFillResult()
        Dim dt As New DataTable()
        Using con As New SqlConnection(GetConnectionString())
            con.Open()

            ' Errors in this phase are rethrown to the caller, unlike the save phase below.
            Using txPreflight As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim header As JardSessionHeader = LoadHeader(con, txPreflight, sessionId, False, False)
                    EnsureDraft(header)
                    EnsureSheetAllowedForCurrentUser(con, txPreflight, header.SheetID)
                    EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)

                    ' Read the governed item set once, before the header transaction is acquired.
                    dt = LoadAutoFillCandidates(con, txPreflight, header, mode).Copy()
                    ' The copied rows outlive this transaction, and the candidate set is not read
                    ' again under the second one.
                    txPreflight.Commit()
                Catch
                    Try : txPreflight.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using

            ' RequestedCount is kept even when the save phase fails.
            result.RequestedCount = dt.Rows.Count

            ' Transaction 2: Short focused transaction for saving lines to keep watchdog safe.
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim header As JardSessionHeader = Nothing
                    ' Passing True re-locks the header. Everything that follows uses this header
                    ' and the rows read in the preflight.
                    LoadHeaderWithSheetChecks(con, tx, sessionId, True, header) ' Re-lock header after lines are ready.

                    ' 1. Prepare all request objects.
                    Dim saveRequests As New List(Of JardSaveLineRequest)()
                    For Each row As DataRow In dt.Rows
                        Dim slahiaDateString As String = ""
                        If row("SlahiaDate") IsNot DBNull.Value Then
                            slahiaDateString = CDate(row("SlahiaDate")).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                        End If

                        ' Mode decides the source kind for every line: Negative maps to
                        ' SourceAutoNegative, Zero to SourceAutoZero, and anything else stays
                        ' SourceAutoUncounted.
                        Dim sourceKind As String = SourceAutoUncounted
                        If String.Equals(mode, AutoFillNegative, StringComparison.OrdinalIgnoreCase) Then sourceKind = SourceAutoNegative
                        If String.Equals(mode, AutoFillZero, StringComparison.OrdinalIgnoreCase) Then sourceKind = SourceAutoZero

                        ' Each request saves a physical quantity of 0 with unit 0. The expiry date
                        ' is written as yyyy-MM-dd, or left empty when the candidate's date is
                        ' null.
                        saveRequests.Add(New JardSaveLineRequest() With {
                            .ItemId = Convert.ToInt64(SafeDec(row("ItemID"))),
                            .UnitId = 0L,
                            .PhysicalQty = 0D,
                            .SlahiaDateText = slahiaDateString,
                            .SourceKind = sourceKind,
                            .Note = "",
                            .ItemName = Nothing,
                            .ItemGroup = Nothing,
                            .ItemAltasnef = Nothing,
                            .ItemAlwasf = Nothing,
                            .RequestedItemCost = Nothing,
                            .UpdateItemCard = False,
                            .AutoFillMode = mode,
                            .RowNumber = 0
                        })
                    Next

                    ' 2. Save lines serially inside this single transaction but utilizing chunk size to slice safely.
                    Dim savedCount As Integer = 0
                    ' The last-chunk flag is True only when i plus the chunk size reaches the
                    ' request count. Warnings from every chunk collect into result.Warnings.
                    For i = 0 To saveRequests.Count - 1 Step SaveLineChunkSize
                        Dim chunk As List(Of JardSaveLineRequest) = saveRequests.GetRange(i, Math.Min(SaveLineChunkSize, saveRequests.Count - i))
                        savedCount += SaveLinesChunk(con, tx, header, chunk, i + chunk.Count >= saveRequests.Count, result.Warnings)
                    Next

                    tx.Commit()
                    result.SavedCount = savedCount
                    ' Skipped is requested minus saved, floored at 0; for example, 120 requested
                    ' and 115 saved gives 5.
                    result.SkippedCount = Math.Max(0, result.RequestedCount - savedCount)

                Catch ex As Exception
                    ' On any save error everything is rolled back, the counts are reset,
                    ' FailedCount becomes 1 and the message is recorded. The method then returns
                    ' normally, and warnings from earlier chunks stay in the result.
                    Try : tx.Rollback() : Catch : End Try
                    ' Absorb the error to present it normally on the UI layer later
                    result.SavedCount = 0
                    result.SkippedCount = 0
                    result.FailedCount = 1
                    result.ErrorMessages.Add(ex.Message)
                End Try
            End Using
        End Using

        Return result
    End Function

    Public Shared Function RefreshDifferences(sessionId As Long) As SilaItemJardMemoRefreshResult
        EnsureSchema()
        Dim result As New SilaItemJardMemoRefreshResult()

        Using con As New SqlConnection(GetConnectionString())
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim h As JardSessionHeader = LoadHeader(con, tx, sessionId, False, False)
                    EnsureDraft(h)
                    EnsureSheetAllowedForCurrentUser(con, tx, h.SheetID)
                    EnsureUserStoreAndCostScope(h.StoreID, h.TreeCostID)
                    ' Order matters: re-anchoring runs before counted lines are loaded so they
                    ' reflect it, validation runs before recalculation, and totals are updated
                    ' last. Any failure rolls back all of these steps together.
                    ReanchorLegacyUndatedExpiryLines(con, tx, h)
                    Dim countedLines As DataTable = LoadCountedLines(con, tx, sessionId)
                    ValidateCachedBalancesMatchLedger(con, tx, h, countedLines)
                    result.ChangedCount = RecalculateCountedLines(con, tx, h, countedLines, True)
                    UpdateSessionTotals(con, tx, sessionId)
                    tx.Commit()
                Catch
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using

        ' The message is set only after a successful commit. When no line changed it reports that
        ' there were no later movements; otherwise it states the changed count.
        result.Message = If(result.ChangedCount = 0,
            "لا توجد حركات مخزنية بعد لحظات العد.",
            "تم ترحيل الحركات اللاحقة على " & result.ChangedCount.ToString(CultureInfo.InvariantCulture) & " صنف دون تغيير فرق الجرد الأصلي.")
        Return result
    End Function

    Public Shared Function RollForwardSession(sessionId As Long) As SilaItemJardMemoRefreshResult
        ' Same behaviour and result as RefreshDifferences.
        Return RefreshDifferences(sessionId)
    End Function

    Public Shared Function ApproveSession(sessionId As Long, shiftId As Long, acceptAccountingWarnings As Boolean, approvalMoment As Date?, allowUncounted As Boolean) As SilaItemJardMemoSaveResult
        ' Forwards every argument and passes False for the last parameter of the longer overload.
        Return ApproveSession(sessionId, shiftId, acceptAccountingWarnings, approvalMoment, allowUncounted, False)
    End Function

End Class
