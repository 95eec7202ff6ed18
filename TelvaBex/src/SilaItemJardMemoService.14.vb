' Loads the rows of an inventory-count memo session for a chosen set of items and reconciles their
' book quantities with the posted movement ledger. A session that is not a draft is served from
' its persisted lines. A draft is built by one query that combines current store balances, split
' by SlahiaDate for items flagged ItemHasSlahia, with the session's saved lines and item master
' data. ApplyLedgerBookBalances then overwrites the book quantity of rows that have no saved line
' with sums from posted document movements. LoadLedgerBookBalance computes the same ledger sum for
' a single item and store, optionally limited to one day or to undated movements.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaItemJardMemoService
    ''' <summary>
    ''' Passed as the filter when a non-draft session is read back, so every persisted line is
    ''' fetched and the item narrowing happens in memory.
    ''' </summary>
    Public Const FilterAll As String = "All"

    Public Shared Function LoadItemRowsForSession(sessionId As Long, itemIds As IEnumerable(Of Long)) As DataTable
        ' A positive session id is required; otherwise an exception with a user-facing message is
        ' thrown before any database work.
        If sessionId <= 0 Then Throw New Exception("افتح أو أنشئ مسودة جرد أولاً.")
        ' Nothing is treated as an empty list, non-positive ids are dropped and duplicates
        ' removed, so {5,5,0,-2,7} becomes {5,7}. An empty result returns a DataTable with no
        ' columns.
        Dim ids = (If(itemIds, Enumerable.Empty(Of Long)())).Where(Function(value) value > 0).Distinct().ToList()
        If ids.Count = 0 Then Return New DataTable()
        ' The header supplies the status, store, sheet and tree-cost values used below.
        Dim header = LoadHeader(sessionId)
        ' Any status other than StatusDraft, compared case-insensitively, reads saved lines
        ' instead of live stock.
        If Not String.Equals(header.SessionStatus, StatusDraft, StringComparison.OrdinalIgnoreCase) Then
            Dim source = LoadPersistedSessionLines(sessionId, FilterAll, Nothing, Nothing, Nothing)
            Dim allowed = New HashSet(Of Long)(ids)
            ' Clone copies only the schema, and ImportRow copies each persisted row whose ItemID
            ' was requested, keeping the source order.
            Dim found = source.Clone()
            For Each row As DataRow In source.Rows
                If allowed.Contains(Convert.ToInt64(SafeDec(row("ItemID")))) Then found.ImportRow(row)
            Next
            Return found
        End If
        ' A draft is built from live stock, and each CurrentRows branch limits items by @sheet_id.
        ' When that sheet has AllowFatoraItemGroupSheet set, only items listed for it in
        ' ViewItemEffectiveSheetScope are taken. Saved lines outside that scope are still shown
        ' but get SheetItemAllowed 0.
        If header.SheetID <= 0 Then Throw New Exception("اختر دفتر مذكرة الجرد أولاً.")
        ' The ids are Long values formatted with the invariant culture, so the joined text holds
        ' only numbers and commas before it is pasted into each IN list. CurrentRows takes
        ' non-deleted items whose ItemType is not 1, in three branches. Items without
        ' ItemHasSlahia get their store balance. Items with it get one row per SlahiaDate with
        ' summed SlahiaMelsavel. They also get an undated remainder row (store balance minus dated
        ' total), but only when they have no SlahiaDate rows or the two differ by more than
        ' 0.0001.
        Dim idsText = String.Join(",", ids.Select(Function(value) value.ToString(CultureInfo.InvariantCulture)))
        ' RowsToShow adds saved session lines whose item and SlahiaDate pair has no CurrentRows
        ' row, so a counted line stays visible after its stock row disappears. Its book quantity
        ' is recomputed the same way. Each row joins the newest saved line for its pair (highest
        ' JardSessionLineID) and the item's default unit, else its lowest UnitID. Cost comes from
        ' that line, else the newest line of the item in the session, else the item master.
        ' Non-null values on the saved line win over these defaults.
        Dim dt = ExecuteDataTable(";WITH CurrentRows AS (
    SELECT i.ItemID,
           CAST(NULL AS date) AS SlahiaDate,
           CAST(ISNULL(si.StoreMelsavel,0) AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblStoreItem si WITH (NOLOCK)
    INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=si.ItemID
    WHERE si.StoreID=@store_id
       AND i.ItemID IN (" & idsText & ")
       AND ISNULL(i.Del,0)<>1
       AND ISNULL(i.ItemType,0)<>1
       AND ISNULL(i.ItemHasSlahia,0)<>1
       AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
            OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))

    UNION ALL

    SELECT i.ItemID,
           sd.SlahiaDate,
           CAST(SUM(ISNULL(sd.SlahiaMelsavel,0)) AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblSlahiaDate sd WITH (NOLOCK)
    INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=sd.ItemID
    WHERE sd.StoreID=@store_id
       AND i.ItemID IN (" & idsText & ")
       AND ISNULL(i.Del,0)<>1
       AND ISNULL(i.ItemType,0)<>1
       AND ISNULL(i.ItemHasSlahia,0)=1
       AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
            OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))
     GROUP BY i.ItemID, sd.SlahiaDate

    UNION ALL

    SELECT i.ItemID,
           CAST(NULL AS date) AS SlahiaDate,
           CAST(ISNULL(si.StoreMelsavel,0)-ISNULL(sx.SlahiaTotal,0) AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblStoreItem si WITH (NOLOCK)
    INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=si.ItemID
    OUTER APPLY (SELECT SUM(ISNULL(sdx.SlahiaMelsavel,0)) AS SlahiaTotal, COUNT(*) AS SlahiaRows FROM dbo.TblSlahiaDate sdx WITH (NOLOCK) WHERE sdx.ItemID=i.ItemID AND sdx.StoreID=@store_id) sx
    WHERE si.StoreID=@store_id
       AND i.ItemID IN (" & idsText & ")
       AND ISNULL(i.Del,0)<>1
       AND ISNULL(i.ItemType,0)<>1
       AND ISNULL(i.ItemHasSlahia,0)=1
       AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
            OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))
       AND (ISNULL(sx.SlahiaRows,0)=0 OR ABS(ISNULL(si.StoreMelsavel,0)-ISNULL(sx.SlahiaTotal,0))>0.0001)
), RowsToShow AS (
    SELECT ItemID, SlahiaDate, CurrentBookKmia
    FROM CurrentRows

    UNION ALL

    SELECT l.ItemID,
           l.SlahiaDate,
           CAST(CASE WHEN l.SlahiaDate IS NULL
                     THEN ISNULL(si.StoreMelsavel,0)
                          - CASE WHEN EXISTS (SELECT 1 FROM dbo.TblItem ix WITH (NOLOCK) WHERE ix.ItemID=l.ItemID AND ISNULL(ix.ItemHasSlahia,0)=1)
                                 THEN ISNULL((SELECT SUM(ISNULL(sdx.SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate sdx WITH (NOLOCK) WHERE sdx.ItemID=l.ItemID AND sdx.StoreID=@store_id),0)
                                 ELSE 0 END
                     ELSE ISNULL((SELECT SUM(ISNULL(sd.SlahiaMelsavel,0))
                                  FROM dbo.TblSlahiaDate sd WITH (NOLOCK)
                                  WHERE sd.ItemID=l.ItemID AND sd.StoreID=@store_id AND sd.SlahiaDate=l.SlahiaDate),0)
                END AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblItemJardMemoLine l WITH (NOLOCK)
    LEFT JOIN dbo.TblStoreItem si WITH (NOLOCK) ON si.ItemID=l.ItemID AND si.StoreID=@store_id
    WHERE @session_id>0
      AND l.SessionID=@session_id
      AND l.ItemID IN (" & idsText & ")
      AND ISNULL(l.Del,0)<>1
      AND NOT EXISTS (
          SELECT 1 FROM CurrentRows r
          WHERE r.ItemID=l.ItemID
            AND ((r.SlahiaDate IS NULL AND l.SlahiaDate IS NULL) OR r.SlahiaDate=l.SlahiaDate)
      )
)
SELECT
    ISNULL(l.JardSessionLineID,0) AS JardSessionLineID,
    @session_id AS SessionID,
     i.ItemID,
     i.ItemName,
     i.ItemCategoryID,
     REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory,
     i.ItemFilterGroupID,
     i.ItemFilterClassificationID,
    CASE ISNULL(i.ItemType,0)
         WHEN 0 THEN N'صنف'
         WHEN 1 THEN N'خدمة'
         WHEN 2 THEN N'مواد خام'
         WHEN 3 THEN N'منتج'
         WHEN 4 THEN N'إضافات'
         ELSE CONVERT(nvarchar(50),ISNULL(i.ItemType,0)) END AS ItemTypeName,
    ISNULL(filterGroup.GroupName,N'') AS ItemFilterGroup,
    ISNULL(filterClassification.ClassificationName,N'') AS ItemFilterClassification,
       ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup,ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef,
    ISNULL(i.ItemAlwasf,N'') AS ItemAlwasf,
    ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
    ISNULL(l.UnitID, ISNULL(u.UnitID,0)) AS UnitID,
    ISNULL(l.UnitName, ISNULL(u.UnitName,N'')) AS UnitName,
    ISNULL(l.UnitKmia, ISNULL(u.UnitKmia,1)) AS UnitKmia,
    r.SlahiaDate,
    ISNULL(l.TreeCostID,@tree_cost_id) AS TreeCostID,
    ISNULL(l.TreeCostName,@tree_cost_name) AS TreeCostName,
    ISNULL(l.BookKmia, r.CurrentBookKmia) AS BookKmia,
    ISNULL(l.OriginalBookKmia,ISNULL(l.BookKmia,r.CurrentBookKmia)) AS OriginalBookKmia,
    ISNULL(l.PhysicalKmia,0) AS PhysicalKmia,
    ISNULL(l.FatoraKmia,0) AS FatoraKmia,
    ISNULL(l.KmiaJard,0) AS KmiaJard,
    ISNULL(l.LedgerKmiaAtCount,ISNULL(l.BookKmia,r.CurrentBookKmia)) AS LedgerKmiaAtCount,
    ISNULL(l.CountMovementID,0) AS CountMovementID,
    ISNULL(l.CountUser,0) AS CountUser,
    l.CountDate,l.CountTime,ISNULL(l.CountRevision,1) AS CountRevision,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 THEN ROUND(r.CurrentBookKmia-ISNULL(l.BookKmia,r.CurrentBookKmia),3) ELSE 0 END AS decimal(18,3)) AS MovementAfterCount,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 THEN ROUND(ISNULL(l.KmiaJard,0)+(r.CurrentBookKmia-ISNULL(l.BookKmia,r.CurrentBookKmia)),3) ELSE 0 END AS decimal(18,3)) AS RolledPhysicalKmia,
    ISNULL(l.Ajez,0) AS Ajez,
    ISNULL(l.Zyada,0) AS Zyada,
    ISNULL(l.ItemCost, ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0))) AS ItemCost,
    ISNULL(l.JardCost, ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0)) * ISNULL(u.UnitKmia,1)) AS JardCost,
    ISNULL(l.AljardQema,0) AS AljardQema,
    ISNULL(l.KmiaType,N'') AS KmiaType,
     ISNULL(l.JardDone,0) AS JardDone,
     CAST(CASE WHEN EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
                    AND NOT EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)
               THEN 0 ELSE 1 END AS bigint) AS SheetItemAllowed,
     CASE WHEN EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
                    AND NOT EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)
               THEN N'غير مسموح بالدفتر'
          WHEN ISNULL(l.JardDone,0)=0 THEN N'غير مجرود'
          WHEN ISNULL(l.Ajez,0)>0 THEN N'عجز'
         WHEN ISNULL(l.Zyada,0)>0 THEN N'زيادة'
         ELSE N'مطابق' END AS CountStatus,
    ISNULL(l.SourceKind,N'') AS SourceKind,
    ISNULL(l.ChangedFromBookKmia,0) AS ChangedFromBookKmia,
    ISNULL(l.Note,N'') AS Note,
    r.CurrentBookKmia AS CurrentStoreMelsavel,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 THEN ROUND(r.CurrentBookKmia-(ISNULL(l.KmiaJard,0)+(r.CurrentBookKmia-ISNULL(l.BookKmia,r.CurrentBookKmia))),3) ELSE 0 END AS decimal(18,3)) AS LiveDifference,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 AND (ISNULL(l.Ajez,0)>0 OR ISNULL(l.Zyada,0)>0) THEN 1 ELSE 0 END AS bigint) AS NeedsAdjustment,
    CASE WHEN l.JardSessionLineID IS NOT NULL AND ABS(r.CurrentBookKmia - ISNULL(l.BookKmia,0)) > 0.0001 THEN 1 ELSE 0 END AS MelsavelChanged
FROM RowsToShow r
INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=r.ItemID
 LEFT JOIN dbo.ViewItemCategoryPath categoryPath WITH (NOLOCK) ON categoryPath.CategoryID=i.ItemCategoryID
 LEFT JOIN dbo.TblItemFilterGroup filterGroup WITH (NOLOCK) ON filterGroup.FilterGroupID=i.ItemFilterGroupID AND filterGroup.Del=0
 LEFT JOIN dbo.TblItemLegacyTaxonomy legacy ON legacy.ItemID=i.ItemID
 LEFT JOIN dbo.TblItemFilterClassification filterClassification WITH (NOLOCK) ON filterClassification.FilterClassificationID=i.ItemFilterClassificationID AND (filterClassification.FilterGroupID=i.ItemFilterGroupID OR (filterClassification.FilterGroupID IS NULL AND i.ItemFilterGroupID IS NULL)) AND filterClassification.Del=0
OUTER APPLY (
    SELECT TOP(1) uu.UnitID, uu.UnitName, uu.UnitKmia
    FROM dbo.TblUnity uu WITH (NOLOCK)
    WHERE uu.ItemID=i.ItemID
    ORDER BY CASE WHEN ISNULL(uu.UnitDefult,0)=1 THEN 0 ELSE 1 END, uu.UnitID
) u
OUTER APPLY (
    SELECT TOP(1) ll.*
    FROM dbo.TblItemJardMemoLine ll WITH (NOLOCK)
    WHERE @session_id>0
      AND ll.SessionID=@session_id
      AND ll.ItemID=r.ItemID
      AND ISNULL(ll.Del,0)<>1
      AND ((ll.SlahiaDate IS NULL AND r.SlahiaDate IS NULL) OR ll.SlahiaDate=r.SlahiaDate)
    ORDER BY ll.JardSessionLineID DESC
) l
OUTER APPLY (
    SELECT TOP(1) lc.ItemCost
    FROM dbo.TblItemJardMemoLine lc WITH (NOLOCK)
    WHERE @session_id>0
      AND lc.SessionID=@session_id
      AND lc.ItemID=r.ItemID
      AND ISNULL(lc.Del,0)<>1
    ORDER BY lc.JardSessionLineID DESC
) lcost
WHERE ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1" & SilaItemMasterQueryHelper.StandardItemFilter(GetConnectionString(), "i") & "
 ORDER BY i.ItemName",
        New SqlParameter() {
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID},
            New SqlParameter("@tree_cost_id", SqlDbType.BigInt) With {.Value = header.TreeCostID},
            New SqlParameter("@tree_cost_name", SqlDbType.NVarChar) With {.Value = If(header.TreeCostName, "")}
        })
        ' The count columns compare the saved line with live stock. With BookKmia 10 saved,
        ' KmiaJard 8 counted and a current book quantity of 12, MovementAfterCount is 2,
        ' RolledPhysicalKmia is 10 and LiveDifference is 2; all three stay 0 until JardDone is 1.
        ' The ledger pass then rewrites rows that have no saved line.
        ApplyLedgerBookBalances(dt, header.StoreID, ids)
        Return dt
    End Function

    ''' <summary>
    ''' Replaces BookKmia on rows whose JardSessionLineID is 0 with the quantity summed from posted
    ''' movements in the store, and returns how many rows changed. Rows with a saved line keep their
    ''' values. Rows are matched by item and by the calendar day of SlahiaDate.
    ''' </summary>
    Public Shared Function ApplyLedgerBookBalances(table As DataTable, storeId As Long, itemIds As IList(Of Long)) As Integer
        ' An empty table or a non-positive store returns 0 without querying.
        If table Is Nothing OrElse table.Rows.Count = 0 OrElse storeId <= 0 Then Return 0
        ' A table lacking any of the four columns read below is left untouched and 0 is returned.
        If Not table.Columns.Contains("BookKmia") OrElse Not table.Columns.Contains("ItemID") OrElse Not table.Columns.Contains("SlahiaDate") OrElse Not table.Columns.Contains("JardSessionLineID") Then Return 0
        ' The ledger query runs only if at least one row has no saved line, because only such rows
        ' are ever rewritten.
        Dim hasCountedRow = False
        For Each row As DataRow In table.Rows
            If SafeDec(row("JardSessionLineID")) = 0D Then
                hasCountedRow = True
                Exit For
            End If
        Next
        If Not hasCountedRow Then Return 0
        ' Sums KmiaShra minus KmiaPay per item and calendar day of SlahiaDate. It skips waiting or
        ' deleted documents, sheets with StopFatoraHaraka set and the listed sheet document types.
        ' LoadLedgerBookBalance uses the same filters, so both paths produce the same totals.
        Dim sql = "SELECT h.ItemID, CAST(h.SlahiaDate AS date) AS SlahiaDate, CAST(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)) AS decimal(18,3)) AS Ledger
FROM dbo.TblFatoraHaraka h WITH (NOLOCK)
INNER JOIN dbo.TblFatora f WITH (NOLOCK) ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s WITH (NOLOCK) ON h.DocumentType=s.SheetID
WHERE h.StoreID=@store_id
                 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"
        ' Nothing means every item in the store. An empty list returns 0 because no row could
        ' match. Otherwise the ids are inlined as invariant-formatted numbers.
        If itemIds IsNot Nothing Then
            If itemIds.Count = 0 Then Return 0
            sql &= vbLf & "  AND h.ItemID IN (" & String.Join(",", itemIds.Select(Function(value) value.ToString(CultureInfo.InvariantCulture))) & ")"
        End If
        sql &= vbLf & "GROUP BY h.ItemID, CAST(h.SlahiaDate AS date)"
        ' undatedByItem ends as each item's total over all days plus the undated group.
        ' slahiaUndatedByItem holds only the group with a null SlahiaDate. datedByItem maps each
        ' item to its per-day totals keyed by LedgerDayNumber.
        Dim undatedByItem As New Dictionary(Of Long, Decimal)()
        Dim slahiaUndatedByItem As New Dictionary(Of Long, Decimal)()
        Dim datedByItem As New Dictionary(Of Long, Dictionary(Of Integer, Decimal))()
        Try
            Using con As New SqlConnection(GetConnectionString())
                con.Open()
                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            Dim itemId = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)
                            Dim hasDate = Not reader.IsDBNull(1)
                            Dim dayNumber = If(hasDate, LedgerDayNumber(reader.GetDateTime(1)), 0)
                            Dim ledger = If(reader.IsDBNull(2), 0D, reader.GetDecimal(2))
                            ' TryGetValue leaves 0 when the item is new, so the running total
                            ' starts from zero.
                            Dim undated As Decimal = Nothing
                            undatedByItem.TryGetValue(itemId, undated)
                            undatedByItem(itemId) = undated + ledger
                            If hasDate Then
                                Dim dated As Dictionary(Of Integer, Decimal) = Nothing
                                If Not datedByItem.TryGetValue(itemId, dated) Then
                                    dated = New Dictionary(Of Integer, Decimal)()
                                    datedByItem(itemId) = dated
                                End If
                                ' GROUP BY yields each item and day once, so plain assignment is
                                ' enough here.
                                dated(dayNumber) = ledger
                            Else
                                slahiaUndatedByItem(itemId) = ledger
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch
            ' Any failure while opening the connection or reading leaves the table unchanged and
            ' reports 0 changed rows.
            Return 0
        End Try
        Dim changed = 0
        Dim lineIdCol = table.Columns("JardSessionLineID")
        Dim itemCol = table.Columns("ItemID")
        Dim dateCol = table.Columns("SlahiaDate")
        Dim bookCol = table.Columns("BookKmia")
        ' ItemHasSlahia is optional; without it, undated rows always use the all-days total.
        Dim hasSlahiaCol = If(table.Columns.Contains("ItemHasSlahia"), table.Columns("ItemHasSlahia"), Nothing)
        Dim aliasColumns As New List(Of DataColumn)()
        ' These columns carry the book quantity in the draft query, so they are rewritten together
        ' with BookKmia.
        For Each columnName As String In {"OriginalBookKmia", "LedgerKmiaAtCount", "CurrentStoreMelsavel"}
            If table.Columns.Contains(columnName) Then aliasColumns.Add(table.Columns(columnName))
        Next
        For Each row As DataRow In table.Rows
            ' Rows with a saved line keep the quantities recorded on that line.
            If SafeDec(row(lineIdCol)) <> 0D Then Continue For
            Dim itemId = Convert.ToInt64(SafeDec(row(itemCol)))
            Dim ledger As Decimal = Nothing
            ' For an item with ItemHasSlahia 1 the undated row is the remainder outside the dated
            ' groups, so only the null-date ledger group applies; otherwise the item's whole total
            ' applies. With a null group of 3 and one day of 5, a flagged item gets 3 and an
            ' unflagged one gets 8. Missing entries count as 0.
            If row.IsNull(dateCol) Then
                If hasSlahiaCol IsNot Nothing AndAlso SafeDec(row(hasSlahiaCol)) = 1D Then
                    If Not slahiaUndatedByItem.TryGetValue(itemId, ledger) Then ledger = 0D
                ElseIf Not undatedByItem.TryGetValue(itemId, ledger) Then
                    ledger = 0D
                End If
            Else
                ' A dated row looks up the exact day; a missing item or day gives 0.
                Dim slahiaRows As Dictionary(Of Integer, Decimal) = Nothing
                If Not datedByItem.TryGetValue(itemId, slahiaRows) OrElse
                   Not slahiaRows.TryGetValue(LedgerDayNumber(Convert.ToDateTime(row(dateCol))), ledger) Then
                    ledger = 0D
                End If
            End If
            ' Both sides are rounded to 3 places and compared with a 0.0001 tolerance. A BookKmia
            ' of 4.0004 against a ledger value of 4 is left alone, while 4.1 against 4 is
            ' replaced.
            ledger = Math.Round(ledger, 3)
            If Math.Abs(Math.Round(SafeDec(row(bookCol)), 3) - ledger) > 0.0001D Then
                row(bookCol) = ledger
                For Each aliasColumn In aliasColumns
                    row(aliasColumn) = ledger
                Next
                changed += 1
            End If
        Next
        ' AcceptChanges makes the overwritten values the rows' original state, so they do not
        ' appear as pending edits. It also accepts any other pending changes in the table.
        If changed > 0 Then table.AcceptChanges()
        Return changed
    End Function

    ''' <summary>
    ''' Encodes a date as year*10000+month*100+day, so day 7 of month 3 becomes year*10000+307. Time
    ''' of day is ignored, so reader dates and row dates match by calendar day.
    ''' </summary>
    Private Shared Function LedgerDayNumber(day As DateTime) As Integer
        Return day.Year * 10000 + day.Month * 100 + day.Day
    End Function

    ''' <summary>
    ''' Without a parseable date this form sums every movement of the item in the store, dated or
    ''' not.
    ''' </summary>
    Public Shared Function LoadLedgerBookBalance(itemId As Long,
                                                 storeId As Long,
                                                 slahiaDateText As String) As Decimal
        Return LoadLedgerBookBalance(itemId, storeId, slahiaDateText, False)
    End Function

    Public Shared Function LoadLedgerBookBalance(itemId As Long,
                    storeId As Long,
                    slahiaDateText As String,
                    undatedOnly As Boolean) As Decimal
        ' Uses the same posted-movement filters as ApplyLedgerBookBalances for one item and store.
        ' ISNULL around SUM makes an item with no movements return 0.
        Dim sql = "SELECT CAST(ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0) AS decimal(18,3))
FROM dbo.TblFatoraHaraka h WITH (NOLOCK)
INNER JOIN dbo.TblFatora f WITH (NOLOCK) ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s WITH (NOLOCK) ON h.DocumentType=s.SheetID
WHERE h.ItemID=@item_id AND h.StoreID=@store_id
                 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"
        Dim params As New List(Of SqlParameter) From {
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId}
        }
        Dim parsedDate As Date
        ' Concatenating with an empty string turns Nothing into an empty string before trimming.
        ' Date.TryParse uses the current culture. A parsed date limits the sum to that calendar
        ' day; otherwise undatedOnly limits it to movements with no SlahiaDate; otherwise every
        ' movement is summed.
        If Date.TryParse((slahiaDateText & "").Trim(), parsedDate) Then
            sql &= vbLf & "  AND CAST(h.SlahiaDate AS date)=@slahia_date"
            params.Add(New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = parsedDate.Date})
        ElseIf undatedOnly Then
            sql &= vbLf & "  AND h.SlahiaDate IS NULL"
        End If
        Dim dt = ExecuteDataTable(sql, params.ToArray())
        ' The aggregate query returns one row. The empty-table guard returns 0 otherwise, and the
        ' value is rounded to 3 places.
        If dt.Rows.Count = 0 Then Return 0D
        Return Math.Round(SafeDec(dt.Rows(0)(0)), 3)
    End Function
End Class
