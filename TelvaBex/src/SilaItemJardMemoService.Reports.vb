' Prepares the data for saving a counted stock line, builds an item's display name from optional
' item fields, and produces a readiness summary for a count session. The update and insert
' builders both read the same JardComputedLine and session header, so a saved line carries the
' same computed quantities whether it is new or existing. The name helpers run in sequence:
' ItemFullNameFieldList picks the columns, and BuildItemFullNameFromParts reads those columns from
' a row. GetReadiness takes rows from live store balances while the session is a draft and from
' persisted rows otherwise, tallies them in memory, and then runs the expiry and ledger checks in
' one transaction.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaItemJardMemoService

    Private Shared Function BuildUpdateLineParameters(ByVal header As JardSessionHeader,
                                                      ByVal request As JardSaveLineRequest,
                                                      ByVal itemRow As DataRow,
                                                      ByVal values As JardComputedLine) As SqlParameter()
        Return {
            New SqlParameter("@item_name", SqlDbType.NVarChar) With {.Value = values.ItemName},
            New SqlParameter("@item_category_id", SqlDbType.BigInt) With {.Value = SafeNullableLong(itemRow("ItemCategoryID"))},
            New SqlParameter("@item_alwasf", SqlDbType.NVarChar) With {.Value = values.ItemAlwasf},
            New SqlParameter("@unit_id", SqlDbType.BigInt) With {.Value = SafeDec(itemRow("UnitID"))},
            New SqlParameter("@unit_name", SqlDbType.NVarChar) With {.Value = SafeString(itemRow("UnitName"))},
            New SqlParameter("@unit_kmia", SqlDbType.Decimal) With {.Value = values.UnitKmia},
            New SqlParameter("@tree_cost_id", SqlDbType.BigInt) With {.Value = header.TreeCostID},
            New SqlParameter("@tree_cost_name", SqlDbType.NVarChar) With {.Value = header.TreeCostName},
            New SqlParameter("@book_kmia", SqlDbType.Decimal) With {.Value = values.BookKmia},
            New SqlParameter("@ledger_at_count", SqlDbType.Decimal) With {.Value = values.LedgerAtCount},
            New SqlParameter("@count_movement_id", SqlDbType.BigInt) With {.Value = values.CountMovementId},
            New SqlParameter("@count_user", SqlDbType.BigInt) With {.Value = values.CountUser},
            New SqlParameter("@count_date", SqlDbType.Date) With {.Value = values.CountDate},
            New SqlParameter("@count_time", SqlDbType.Time) With {.Value = values.CountTime},
            New SqlParameter("@count_revision", SqlDbType.BigInt) With {.Value = values.CountRevision},
            New SqlParameter("@physical_kmia", SqlDbType.Decimal) With {.Value = request.PhysicalQty},
            New SqlParameter("@kmia_jard", SqlDbType.Decimal) With {.Value = values.Calculation.PhysicalBaseQuantity},
            New SqlParameter("@movement_after_count", SqlDbType.Decimal) With {.Value = values.RollForward.MovementAfterCount},
            New SqlParameter("@rolled_physical", SqlDbType.Decimal) With {.Value = values.RollForward.RolledPhysicalQuantity},
            New SqlParameter("@ajez", SqlDbType.Decimal) With {.Value = values.RollForward.ShortageQuantity},
            New SqlParameter("@zyada", SqlDbType.Decimal) With {.Value = values.RollForward.SurplusQuantity},
            New SqlParameter("@item_cost", SqlDbType.Decimal) With {.Precision = 21, .Scale = 6, .Value = values.ItemCost},
            New SqlParameter("@jard_cost", SqlDbType.Decimal) With {.Precision = 21, .Scale = 6, .Value = values.Calculation.SelectedUnitCost},
            New SqlParameter("@aljard_qema", SqlDbType.Decimal) With {.Value = values.RollForward.AdjustmentValue},
            New SqlParameter("@kmia_type", SqlDbType.NVarChar) With {.Value = values.RollForward.StatusName},
            New SqlParameter("@source_kind", SqlDbType.NVarChar) With {.Value = NormalizeSourceKind(request.SourceKind)},
            New SqlParameter("@note", SqlDbType.NVarChar) With {.Value = If(request.Note, "")},
            New SqlParameter("@edit_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
            New SqlParameter("@edit_date", SqlDbType.Date) With {.Value = values.NowValue.Date},
            New SqlParameter("@edit_time", SqlDbType.Time) With {.Value = values.NowValue.TimeOfDay},
            New SqlParameter("@line_id", SqlDbType.BigInt) With {.Value = values.LineId}
        }
    End Function

    ''' <summary>
    ''' Builds a column-to-value map for inserting a new line, with keys matched case-insensitively.
    ''' BookKmia is written twice, once as the current value and once as OriginalBookKmia, and the
    ''' entered quantity fills both PhysicalKmia and FatoraKmia. JardDone=1, CalcVersion=3,
    ''' ChangedFromBookKmia=0 and Del=0 are fixed for every insert. The From initializer adds keys
    ''' one by one, so if FilterAjez or FilterZyada matched another key ignoring case, building the
    ''' map would throw. Unlike the update path, SaveTime is an invariant-culture "HH:mm:ss" string.
    ''' </summary>
    Private Shared Function BuildLineInsertValues(ByVal header As JardSessionHeader,
                                                  ByVal request As JardSaveLineRequest,
                                                  ByVal itemRow As DataRow,
                                                  ByVal values As JardComputedLine) As IDictionary(Of String, Object)
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"SessionID", header.SessionID},
            {"StoreID", header.StoreID},
            {"TreeCostID", header.TreeCostID},
            {"TreeCostName", header.TreeCostName},
            {"ItemID", request.ItemId},
            {"ItemName", values.ItemName},
            {"ItemCategoryID", SafeNullableLong(itemRow("ItemCategoryID"))},
            {"ItemAlwasf", values.ItemAlwasf},
            {"UnitID", SafeDec(itemRow("UnitID"))},
            {"UnitName", SafeString(itemRow("UnitName"))},
            {"UnitKmia", values.UnitKmia},
            {"SlahiaDate", values.SlahiaValue},
            {"BookKmia", values.BookKmia},
            {"OriginalBookKmia", values.BookKmia},
            {"LedgerKmiaAtCount", values.LedgerAtCount},
            {"CountMovementID", values.CountMovementId},
            {"CountUser", values.CountUser},
            {"CountDate", values.CountDate},
            {"CountTime", values.CountTime},
            {"CountRevision", values.CountRevision},
            {"PhysicalKmia", request.PhysicalQty},
            {"FatoraKmia", request.PhysicalQty},
            {"KmiaJard", values.Calculation.PhysicalBaseQuantity},
            {"MovementAfterCount", values.RollForward.MovementAfterCount},
            {"RolledPhysicalKmia", values.RollForward.RolledPhysicalQuantity},
            {FilterAjez, values.RollForward.ShortageQuantity},
            {FilterZyada, values.RollForward.SurplusQuantity},
            {"ItemCost", values.ItemCost},
            {"JardCost", values.Calculation.SelectedUnitCost},
            {"AljardQema", values.RollForward.AdjustmentValue},
            {"KmiaType", values.RollForward.StatusName},
            {"JardDone", 1},
            {"CalcVersion", 3},
            {"SourceKind", NormalizeSourceKind(request.SourceKind)},
            {"ChangedFromBookKmia", 0},
            {"Note", If(request.Note, "")},
            {"SaveUser", CurrentUserNo()},
            {"SaveDate", values.NowValue.Date},
            {"SaveTime", values.NowValue.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)},
            {"Del", 0}
        }
    End Function

    ''' <summary>
    ''' Returns the TblItem columns that make up an item's full name, in a fixed order. Six base
    ''' fields come first, and each program setting that reads exactly 1 appends its own group. The
    ''' setting calls pass 0 as the fallback value.
    ''' </summary>
    Private Shared Function ItemFullNameFieldList(ByVal con As SqlConnection,
                                           ByVal tx As SqlTransaction) As List(Of String)
        Dim requested As New List(Of String) From {"ItemStoreName", "ItemSecondName", "ItemPartNumber", "ItemNote", "ItemModel", "ItemMadeYear"}
        ' The Gartefen group repeats ItemStoreName, which is already in the base list. The
        ' duplicate check in the loop below keeps only the first, base-list position.
        If LoadProgramSettingInt(con, tx, "SystemEdit_Gartefen", 0) = 1 Then
            requested.AddRange({"ItemAlraqmAltejary", "ItemCarName", "ItemCarModel", "ItemGlassType", "ItemGlassColor", "ItemAlmaqas", "ItemStoreName"})
        End If
        If LoadProgramSettingInt(con, tx, "SystemEdit_Car", 0) = 1 Then
            requested.AddRange({"CarIDNo", "CarColor", "CarCountry", "CarMeter", "CarYearMade", "CarMoreInfo"})
        End If
        If LoadProgramSettingInt(con, tx, "SystemEdit_PelteZa", 0) = 1 Then
            requested.AddRange({"ItemTreeName", "ItemKham2", "ItemKham1", "ItemKham3", "ItemKham2Wazn", "ItemKham1Wazn", "ItemKham3Wazn", "ItemTadlee", "ItemSenf", "ItemAltol", "ItemAlard", "ItemAlertefa", "ItemSharehaAltol", "ItemSharehaAlard", "ItemForma", "ItemAdadInForma", "ItemMasaha", "MontajNote", "ItemClolorCount", "ItemKlasheh", "MontajColor1", "MontajColor2", "MontajColor3", "MontajColor4", "MontajColor5", "ItemTaglef", "ItemTransfer"})
        End If
        ' Drops requested fields that TblItem does not actually have. The database schema, and not
        ' the settings alone, decides the final list, so a setting that names a missing column has
        ' no effect.
        Dim columns = LoadColumns(con, tx, "TblItem")
        Dim result As New List(Of String)
        ' The loop keeps the requested order and removes duplicates. For example, base fields plus
        ' the Car group, in a database with no ItemModel column, give ItemStoreName,
        ' ItemSecondName, ItemPartNumber, ItemNote, ItemMadeYear and then the Car fields.
        For Each fieldName In requested
            If columns.Contains(fieldName) AndAlso Not result.Contains(fieldName) Then
                result.Add(fieldName)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Joins the category path, the descriptive text and each listed field value with single
    ''' spaces. Blank or whitespace-only pieces are skipped, so missing values never leave double
    ''' spaces. For example, the path "Tools", an empty description and fields "Red" and " " give
    ''' "Tools Red".
    ''' </summary>
    Private Shared Function BuildItemFullNameFromParts(ByVal categoryPath As String,
                                                       ByVal availableFields As List(Of String),
                                                       ByVal fieldsRow As DataRow,
                                                       ByVal itemAlwasf As String) As String
        Dim parts As New List(Of String) From {
            (If(categoryPath, "")).Trim(),
            (If(itemAlwasf, "")).Trim()
        }
        ' Every name in availableFields must be a column of fieldsRow, or the indexer throws. If
        ' either argument is Nothing, only the path and the description are used.
        If fieldsRow IsNot Nothing AndAlso availableFields IsNot Nothing Then
            For Each fieldName In availableFields
                parts.Add(SafeString(fieldsRow(fieldName)).Trim())
            Next
        End If
        Dim filtered As New List(Of String)
        For Each item In parts
            If item.Trim() <> "" Then filtered.Add(item.Trim())
        Next
        Return String.Join(" ", filtered.ToArray()).Trim()
    End Function

    ''' <summary>
    ''' Counts each row once in TotalCount and checks the sheet scope for every row. Only rows with
    ''' JardDone=1 go on to the quantity, cost and roll-forward checks. As a result,
    ''' Shortage+Surplus+Matched can be smaller than CountedCount, because rows with a negative
    ''' physical quantity or negative cost are skipped from the roll-forward.
    ''' </summary>
    Public Shared Function GetReadiness(ByVal sessionId As Long) As SilaItemJardMemoReadinessResult
        Dim result As New SilaItemJardMemoReadinessResult()
        Dim header = LoadHeader(sessionId)
        ' The status comparison ignores case. Every status other than StatusDraft, including an
        ' empty one, reads rows from the persisted source instead of the live store balances.
        Dim table = If(String.Equals(header.SessionStatus, StatusDraft, StringComparison.OrdinalIgnoreCase),
                       LoadReadinessStoreRows(header),
                       LoadReadinessPersistedRows(sessionId))

        ' Used as a set of distinct item IDs that have expiry tracking. Several dated rows for one
        ' item add only one key, and IDs that are zero or less are ignored.
        Dim expiryItemIds As New Dictionary(Of Long, String)
        For Each row As DataRow In table.Rows
            result.TotalCount += 1

            If SafeDec(row("SheetItemAllowed")) <> 1D Then result.InvalidSheetItemCount += 1
            If SafeDec(row("ItemHasSlahia")) = 1D Then
                Dim itemId = Convert.ToInt64(SafeDec(row("ItemID")))
                If itemId > 0 AndAlso Not expiryItemIds.ContainsKey(itemId) Then
                    expiryItemIds.Add(itemId, "")
                End If
            End If

            ' An uncounted row contributes only to the total, scope, expiry-item and uncounted
            ' tallies, then moves to the next row.
            If SafeDec(row("JardDone")) <> 1D Then
                result.UncountedCount += 1
                Continue For
            End If

            result.CountedCount += 1
            Dim physicalForCheck = SafeDec(row("PhysicalKmia"))
            Dim costForCheck = SafeDec(row("ItemCost"))
            If physicalForCheck < 0D Then result.NegativePhysicalCount += 1
            ' A negative cost and a zero cost are exclusive, so each counted row adds to at most
            ' one of the two counters.
            If costForCheck < 0D Then
                result.NegativeCostCount += 1
            ElseIf costForCheck = 0D Then
                result.ZeroCostCount += 1
            End If

            If SafeDec(row("UnitKmia")) <= 0D Then result.InvalidUnitFactorCount += 1
            If SafeDec(row("MelsavelChanged")) <> 0D Then result.BalanceChangedCount += 1
            ' The small negative tolerance keeps decimal noise, such as -0.00005, from being
            ' reported as a negative rolled quantity.
            If SafeDec(row("RolledPhysicalKmia")) < -0.0001D Then result.NegativeRolledPhysicalCount += 1
            ' A missing expiry date is reported only for expiry-tracked rows whose counted base
            ' quantity is non-zero beyond 0.0001. A dated row counted as zero is therefore not
            ' flagged.
            If SafeDec(row("ItemHasSlahia")) = 1D AndAlso row("SlahiaDate") Is DBNull.Value AndAlso Math.Abs(SafeDec(row("KmiaJard"))) > 0.0001D Then
                result.MissingExpiryCount += 1
            End If

            ' The roll-forward is recomputed from the stored book quantity, the counted base
            ' quantity, the current live balance and the cost. It does not use the stored shortage
            ' and surplus, so the totals reflect current balances.
            If physicalForCheck >= 0D AndAlso costForCheck >= 0D Then
                Dim rollForwardKmia = SafeDec(row("KmiaJard"))
                Dim rof = VelratoInventoryCountCalculator.RollForward(SafeDec(row("BookKmia")), rollForwardKmia, SafeDec(row("CurrentStoreMelsavel")), costForCheck)
                ' A shortage or surplus whose adjustment value is zero or less, for example
                ' because the cost is zero, is counted as a zero-value adjustment. The same row
                ' also adds to the shortage or surplus totals below.
                If rof.ShortageQuantity > 0D OrElse rof.SurplusQuantity > 0D Then
                    If rof.AdjustmentValue <= 0D Then result.ZeroValueAdjustmentCount += 1
                End If
                ' Shortage is checked first, so a row is classified as a shortage if both
                ' quantities were positive. A row with neither is counted as matched.
                If rof.ShortageQuantity > 0D Then
                    result.ShortageCount += 1
                    result.TotalShortage += rof.ShortageQuantity
                    result.TotalShortageValue += rof.AdjustmentValue
                ElseIf rof.SurplusQuantity > 0D Then
                    result.SurplusCount += 1
                    result.TotalSurplus += rof.SurplusQuantity
                    result.TotalSurplusValue += rof.AdjustmentValue
                Else
                    result.MatchedCount += 1
                End If
            End If
        Next

        ' The database round trip is skipped when nothing is counted and no expiry items were
        ' seen. In that case both error counters stay at 0.
        If result.CountedCount > 0 OrElse expiryItemIds.Count > 0 Then
            Using con As New SqlConnection(GetConnectionString())
                con.Open()
                ' Both checks read inside one read-committed transaction, which is committed once
                ' they finish.
                Using tx = con.BeginTransaction(IsolationLevel.ReadCommitted)
                    Dim availableExpiryIds As New HashSet(Of Long)()
                    ' The helper fills availableExpiryIds through the passed set. Each distinct
                    ' expiry item ID found in that set adds one to ExpiryAllocationErrorCount. The
                    ' returned IDs are then passed on to the ledger check.
                    Dim expiryFailureIds = ReadinessExpiryFailures(con, tx, header.StoreID, expiryItemIds.Keys, availableExpiryIds)
                    For Each itemId In expiryItemIds.Keys
                        If availableExpiryIds.Contains(itemId) Then
                            result.ExpiryAllocationErrorCount += 1
                        End If
                    Next
                    ' The ledger check is a flag rather than a count, so LedgerBalanceErrorCount
                    ' is either 0 or 1, and it runs only when some row was counted.
                    If result.CountedCount > 0 AndAlso ReadinessHasLedgerMismatch(con, tx, header, sessionId, expiryFailureIds) Then
                        result.LedgerBalanceErrorCount = 1
                    End If
                    tx.Commit()
                End Using
            End Using
        End If

        Return result
    End Function

    ''' <summary>
    ''' Loads one row per item and expiry date from live balances, merged with the session's saved
    ''' lines. The sheet filter applies only when the sheet has AllowFatoraItemGroupSheet=1; in that
    ''' case items must appear in ViewItemEffectiveSheetScope, and otherwise every non-deleted item
    ''' whose ItemType is not 1 qualifies.
    ''' </summary>
    Private Shared Function LoadReadinessStoreRows(ByVal header As JardSessionHeader) As DataTable
        ' CurrentRows has three branches: undated items at their store balance, dated items summed
        ' per expiry date, and an undated remainder for dated items. The remainder is the store
        ' balance minus the dated total, emitted when there are no dated rows or the gap exceeds
        ' 0.0001. RowsToShow adds saved lines whose item and date match no current row, and NULL
        ' dates are paired explicitly. The latest line per key is chosen by the highest
        ' JardSessionLineID. Cost falls back from the line, to the item's latest line, to the item
        ' cost, to 0. The unit factor falls back to the default unit, then the lowest UnitID, then
        ' 1.
        Return ExecuteDataTable(";WITH CurrentRows AS (
    SELECT i.ItemID,
           CAST(NULL AS date) AS SlahiaDate,
           CAST(ISNULL(si.StoreMelsavel,0) AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblStoreItem si WITH (NOLOCK)
    INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=si.ItemID
    WHERE si.StoreID=@store_id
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
      AND ISNULL(l.Del,0)<>1
      AND NOT EXISTS (
          SELECT 1 FROM CurrentRows r
          WHERE r.ItemID=l.ItemID
            AND ((r.SlahiaDate IS NULL AND l.SlahiaDate IS NULL) OR r.SlahiaDate=l.SlahiaDate)
      )
)
SELECT r.ItemID,
       ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
       ISNULL(l.JardDone,0) AS JardDone,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
                      AND NOT EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)
                 THEN 0 ELSE 1 END AS bigint) AS SheetItemAllowed,
       ISNULL(l.PhysicalKmia,0) AS PhysicalKmia,
       ISNULL(l.ItemCost, ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0))) AS ItemCost,
       ISNULL(l.UnitKmia, ISNULL(u.UnitKmia,1)) AS UnitKmia,
       CASE WHEN l.JardSessionLineID IS NOT NULL AND ABS(r.CurrentBookKmia - ISNULL(l.BookKmia,0)) > 0.0001 THEN 1 ELSE 0 END AS MelsavelChanged,
       ISNULL(l.RolledPhysicalKmia,0) AS RolledPhysicalKmia,
       r.SlahiaDate,
       r.CurrentBookKmia AS CurrentStoreMelsavel,
       ISNULL(l.KmiaJard,0) AS KmiaJard,
       ISNULL(l.BookKmia, r.CurrentBookKmia) AS BookKmia
FROM RowsToShow r
INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=r.ItemID
OUTER APPLY (
    SELECT TOP(1) uu.UnitID, uu.UnitName, uu.UnitKmia
    FROM dbo.TblUnity uu WITH (NOLOCK)
    WHERE uu.ItemID=i.ItemID
    ORDER BY CASE WHEN ISNULL(uu.UnitDefult,0)=1 THEN 0 ELSE 1 END, uu.UnitID
) u
OUTER APPLY (
    SELECT TOP(1) ll.JardSessionLineID, ll.JardDone, ll.PhysicalKmia, ll.ItemCost, ll.UnitKmia, ll.RolledPhysicalKmia, ll.KmiaJard, ll.BookKmia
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
  AND ISNULL(i.ItemType,0)<>1" & SilaItemMasterQueryHelper.StandardItemFilter(GetConnectionString(), "i"),
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
    End Function
End Class
