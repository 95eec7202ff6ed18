' Builds and saves the lines of an inventory count memo session, and loads the session header and
' the sheet settings it depends on. When a line is saved, LoadItemDetails checks the item against
' the sheet and reads its unit and cost. The book balance is then compared with the movement
' ledger, with a single cache repair attempt allowed before a mismatch throws. Calculate and
' RollForward then produce the stored quantities. Most helpers take the caller's connection and
' transaction, and the UPDLOCK,HOLDLOCK reads keep their locks until that transaction ends. The
' one-argument LoadHeader overload opens its own connection with no transaction. The remaining
' guards throw when the sheet, the user's store or cost-center scope, or the open shift does not
' permit the operation.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Builds count candidates from three unioned sources: undated store balances for non-expiry
    ''' items, per-date summed balances for expiry items, and an undated remainder row for expiry
    ''' items. Every branch drops items with Del=1 or ItemType=1. When the sheet has
    ''' AllowFatoraItemGroupSheet=1, it also keeps only items listed in the sheet scope view.
    ''' Example: a store balance of 10 with dated rows summing to 7 gives a remainder row of 3. A
    ''' balance of 5 with no non-zero dated rows gives a row of 5. A balance of 10 fully covered by
    ''' dated rows gives no undated row.
    ''' </summary>
    Private Shared Function LoadAutoFillCandidates(con As SqlConnection, tx As SqlTransaction, header As JardSessionHeader, mode As String) As DataTable
        ' S-C1453 / S-C1457: يعتمد أرصدة المخزن على TblStoreItem فقط، وأرصدة التواريخ على TblSlahiaDate فقط.
        ' • صنف الصلاحية يُجرَد على تواريخه، وله أيضاً صف «بلا تاريخ» برصيده غير الموزَّع على التواريخ
        '   (رصيد المخزن - مجموع أرصدة تواريخه) متى كان غير صفري، أو متى لم توجد له أرصدة تواريخ غير صفرية.
        Dim sql As String = ";WITH CandidateRows AS (
    SELECT i.ItemID, CAST(NULL AS date) AS SlahiaDate, CAST(ISNULL(si.StoreMelsavel,0) AS decimal(18,3)) AS StoreMelsavel
    FROM dbo.TblStoreItem si WITH (UPDLOCK,HOLDLOCK)
    INNER JOIN dbo.TblItem i ON i.ItemID=si.ItemID
    WHERE si.StoreID=@store_id
      AND ISNULL(i.Del,0)<>1
      AND ISNULL(i.ItemType,0)<>1
      AND ISNULL(i.ItemHasSlahia,0)<>1
      AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
           OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))

    UNION ALL

    SELECT i.ItemID, sd.SlahiaDate, CAST(SUM(ISNULL(sd.SlahiaMelsavel,0)) AS decimal(18,3)) AS StoreMelsavel
    FROM dbo.TblSlahiaDate sd WITH (UPDLOCK,HOLDLOCK)
    INNER JOIN dbo.TblItem i ON i.ItemID=sd.ItemID
    WHERE sd.StoreID=@store_id
      AND ISNULL(i.Del,0)<>1
      AND ISNULL(i.ItemType,0)<>1
      AND ISNULL(i.ItemHasSlahia,0)=1
      AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
           OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))
    GROUP BY i.ItemID, sd.SlahiaDate

    UNION ALL

    -- S-C1457: صنف الصلاحية له صف «بلا تاريخ» برصيده غير الموزع على تواريخ (رصيد المخزن - مجموع أرصدة التواريخ) متى كان غير صفري،
    -- حتى مع وجود أرصدة بتواريخ؛ وبلا أرصدة تواريخ غير صفرية يبقى كما كان (S-C1453).
    SELECT i.ItemID, CAST(NULL AS date), CAST(ISNULL(si.StoreMelsavel,0)-ISNULL(sx.SlahiaTotal,0) AS decimal(18,3))
    FROM dbo.TblStoreItem si WITH (UPDLOCK,HOLDLOCK)
    INNER JOIN dbo.TblItem i ON i.ItemID=si.ItemID
    OUTER APPLY (SELECT SUM(ISNULL(sd.SlahiaMelsavel,0)) AS SlahiaTotal,
                        SUM(CASE WHEN ABS(ISNULL(sd.SlahiaMelsavel,0))>0.0001 THEN 1 ELSE 0 END) AS NonZeroRows
                 FROM dbo.TblSlahiaDate sd WITH (UPDLOCK,HOLDLOCK)
                 WHERE sd.ItemID=i.ItemID AND sd.StoreID=@store_id) sx
    WHERE si.StoreID=@store_id
      AND ISNULL(i.Del,0)<>1
      AND ISNULL(i.ItemType,0)<>1
      AND ISNULL(i.ItemHasSlahia,0)=1
      AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
           OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))
      AND (ISNULL(sx.NonZeroRows,0)=0 OR ABS(ISNULL(si.StoreMelsavel,0)-ISNULL(sx.SlahiaTotal,0))>0.0001)
)
SELECT c.ItemID, c.SlahiaDate, c.StoreMelsavel,
       ISNULL(i.ItemName,N'') AS ItemName,
       ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0)) AS ItemCost
FROM CandidateRows c
INNER JOIN dbo.TblItem i ON i.ItemID=c.ItemID
OUTER APPLY (
    SELECT TOP(1) l.ItemCost
    FROM dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK)
    WHERE l.SessionID=@session_id AND l.ItemID=c.ItemID AND ISNULL(l.Del,0)<>1
    ORDER BY l.JardSessionLineID DESC
) lcost
WHERE NOT EXISTS (
    SELECT 1 FROM dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK)
    WHERE l.SessionID=@session_id
      AND l.ItemID=c.ItemID
      AND ISNULL(l.Del,0)<>1
      AND ((l.SlahiaDate IS NULL AND c.SlahiaDate IS NULL) OR l.SlahiaDate=c.SlahiaDate)
)"
        ' The filter is appended after the closing parenthesis of the final NOT EXISTS, so it is
        ' ANDed into the outer WHERE. A negative mode keeps rows strictly below zero. A zero mode
        ' keeps rows within 0.0001 of zero. Any other mode value appends nothing and returns every
        ' candidate.
        If String.Equals(mode, AutoFillNegative, StringComparison.OrdinalIgnoreCase) Then
            sql &= " AND ISNULL(c.StoreMelsavel,0)<0"
        ElseIf String.Equals(mode, AutoFillZero, StringComparison.OrdinalIgnoreCase) Then
            sql &= " AND ABS(ISNULL(c.StoreMelsavel,0))<=0.0001"
        End If

        ' Candidates already on a non-deleted session line for the same item and date (NULL
        ' matching NULL) are excluded. ItemCost comes from that item's newest line in the session,
        ' or from the item card when it has none.
        Return ExecuteDataTable(con, tx, sql,
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID},
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
    End Function

    ''' <summary>
    ''' Returns False when a line is skipped: no item row, a line already saved for this item and
    ''' date, or a book balance that no longer fits the auto-fill source kind. It throws when
    ''' validation or the ledger comparison fails, and returns True only after the row is inserted.
    ''' </summary>
    Private Shared Function SaveLineInternal(con As SqlConnection, tx As SqlTransaction, header As JardSessionHeader,
                                             itemId As Long, unitId As Long, physicalQty As Decimal,
                                             slahiaDateText As String, sourceKind As String, note As String) As Boolean
        ' validateCurrentGroup is True, so the sheet and item-category checks run and can throw
        ' before any balance is read.
        Dim itemInfo As DataTable = LoadItemDetails(con, tx, itemId, header.StoreID, header.SheetID, unitId, slahiaDateText, header.SessionID, True)
        If itemInfo.Rows.Count = 0 Then Return False

        Dim row As DataRow = itemInfo.Rows(0)
        ' Runs only for items with ItemHasSlahia = 1. It is called before the duplicate check, so
        ' it runs even when the line would then be skipped.
        If SafeDec(row("ItemHasSlahia")) = 1D Then
            ValidateExpiryAllocationForItem(con, tx, itemId, header.StoreID, SafeString(row("ItemName")))
        End If
        Dim unitKmia As Decimal = SafeDec(row("UnitKmia"))
        ' A missing or non-positive unit factor is treated as 1, so the count is taken as already
        ' in base units and is stored that way.
        If unitKmia <= 0D Then unitKmia = 1D
        Dim slahiaDate As Object = ParseSqlDateOrDbNull(slahiaDateText)

        ' Only one line may exist for each session, item and date. A repeat save returns False and
        ' does not update the existing line.
        If FindLineID(con, tx, header.SessionID, itemId, slahiaDate) > 0 Then Return False

        Dim currentBookKmia As Decimal = GetCurrentBookKmia(con, tx, itemId, header.StoreID, slahiaDate)
        ' An undated row of an expiry item covers only the balance not spread over dates, as the
        ' candidates offer it: a store book of 10 with dated balances of 7 gives 3.
        Dim datedBook As Decimal = 0D
        Dim datedLedger As Decimal = 0D
        If SafeDec(row("ItemHasSlahia")) = 1D AndAlso slahiaDate Is DBNull.Value Then
            datedBook = SafeDec(ExecuteDataTable(con, tx, SlahiaCachedTotalSql,
                New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID}).Rows(0)(0))
            datedLedger = SafeDec(ExecuteDataTable(con, tx, MovementExpiryBalanceSql,
                New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID}).Rows(0)(0))
            ' Rounded to 3 places to match the decimal(18,3) precision used by the candidate
            ' query.
            currentBookKmia = Decimal.Round(currentBookKmia - datedBook, 3)
        End If
        ' The auto-fill modes are rechecked against the book value computed here. A line whose
        ' balance no longer fits its mode is skipped with False instead of being saved.
        If String.Equals(sourceKind, SourceAutoNegative, StringComparison.OrdinalIgnoreCase) AndAlso currentBookKmia >= 0D Then
            Return False
        End If
        If String.Equals(sourceKind, SourceAutoZero, StringComparison.OrdinalIgnoreCase) AndAlso Math.Abs(currentBookKmia) > 0.0001D Then
            Return False
        End If

        ' An undated row is compared with the store-level ledger, less the dated movements for an
        ' expiry item. A dated row is compared with the ledger for that expiry date.
        Dim ledgerBalance As Decimal
        If slahiaDate Is DBNull.Value Then
            ledgerBalance = CDec(CalculateItemStoreBalance(con, tx, CInt(itemId), CInt(header.StoreID))) - datedLedger
        Else
            ledgerBalance = CalculateSlahiaBalance(con, tx, itemId, header.StoreID, CDate(slahiaDate))
        End If

        ' قبل تثبيت لحظة العد يُعالَج كاش رصيد الصنف في المخزن من سجل الحركات؛
        ' وإن بقي الرصيد لا يطابق السجل فلا يُثبَّت الصف.
        If Math.Abs(currentBookKmia - ledgerBalance) > 0.0001D AndAlso slahiaDate Is DBNull.Value Then
            ' The repair runs only for undated rows. A healed store cache of 10 with datedBook 7
            ' resets the book to 3. If the dictionary has no entry for the item, the book value
            ' stays unchanged and the check below decides.
            Dim capFixed As Dictionary(Of Long, Decimal) = RepairBalanceCachesFromLedger(con, tx, header.StoreID,
                New List(Of JardHealItem)() From {New JardHealItem() With {.ItemId = itemId, .Store = True}})
            Dim healedCap As Decimal
            healedCap = 0D
            If capFixed.TryGetValue(itemId, healedCap) Then currentBookKmia = Math.Round(healedCap - datedBook, 3)
        End If
        ' Dated rows get no repair attempt, so any difference above 0.0001 between cache and
        ' ledger stops the save here.
        If Math.Abs(currentBookKmia - ledgerBalance) > 0.0001D Then
            Throw New Exception("رصيد الصنف " & SafeString(row("ItemName")) & " في المخزن لا يطابق سجل الحركات؛ عالج فرق الرصيد قبل تثبيت لحظة العد.")
        End If

        Dim costValue As Decimal = SafeDec(row("ItemCost"))
        ' Calculate converts the counted quantity to base units with unitKmia and picks the unit
        ' cost. The book balance goes to RollForward as both its first and third argument, so at
        ' save time both inputs start from the same figure.
        Dim jardCalc As VelratoInventoryCountResult = VelratoInventoryCountCalculator.Calculate(currentBookKmia, physicalQty, unitKmia, costValue)
        Dim rollResult As VelratoItemJardRollForwardResult = VelratoInventoryCountCalculator.RollForward(
            currentBookKmia, jardCalc.PhysicalBaseQuantity, currentBookKmia, costValue)

        ' An expiry item may have a line with no date only when the counted base quantity is
        ' zero. This runs after Calculate, so the test uses base units. With UnitKmia 12, a count
        ' of 0.5 gives 6 and throws.
        If SafeDec(row("ItemHasSlahia")) = 1D AndAlso slahiaDate Is DBNull.Value Then
            If Math.Abs(jardCalc.PhysicalBaseQuantity) > 0.0001D Then
                Throw New Exception("الصنف " & SafeString(row("ItemName")) & " مربوط بالصلاحية ولا يمكن جرده دون تاريخ صلاحية.")
            End If
        End If

        ' One timestamp feeds both the count and the save fields. CountTime is stored as a
        ' TimeSpan, while SaveTime is an invariant "HH:mm:ss" string.
        Dim nowValue As DateTime = DateTime.Now
        ' BookKmia and OriginalBookKmia start equal, and ChangedFromBookKmia starts at 0. The
        ' ledger balance and the movement watermark record the state at the moment of counting.
        ' FatoraKmia starts as the entered quantity. A null note is stored as an empty string.
        InsertRow(con, tx, "TblItemJardMemoLine", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"SessionID", header.SessionID},
            {"StoreID", header.StoreID},
            {"TreeCostID", header.TreeCostID},
            {"TreeCostName", header.TreeCostName},
            {"ItemID", itemId},
            {"ItemName", SafeString(row("ItemName"))},
            {"ItemCategoryID", SafeNullableLong(row("ItemCategoryID"))},
            {"ItemAlwasf", SafeString(row("ItemAlwasf"))},
            {"UnitID", SafeDec(row("UnitID"))},
            {"UnitName", SafeString(row("UnitName"))},
            {"UnitKmia", unitKmia},
            {"SlahiaDate", slahiaDate},
            {"BookKmia", currentBookKmia},
            {"OriginalBookKmia", currentBookKmia},
            {"LedgerKmiaAtCount", ledgerBalance},
            {"CountMovementID", GetMovementWatermarkUnlocked(con, tx)},
            {"CountUser", CurrentUserNo()},
            {"CountDate", nowValue.Date},
            {"CountTime", nowValue.TimeOfDay},
            {"CountRevision", 1},
            {"PhysicalKmia", physicalQty},
            {"FatoraKmia", physicalQty},
            {"KmiaJard", jardCalc.PhysicalBaseQuantity},
            {"MovementAfterCount", rollResult.MovementAfterCount},
            {"RolledPhysicalKmia", rollResult.RolledPhysicalQuantity},
            {SilaItemJardMemoService.FilterAjez, rollResult.ShortageQuantity},
            {SilaItemJardMemoService.FilterZyada, rollResult.SurplusQuantity},
            {"ItemCost", costValue},
            {"JardCost", jardCalc.SelectedUnitCost},
            {"AljardQema", rollResult.AdjustmentValue},
            {"KmiaType", rollResult.StatusName},
            {"JardDone", 1},
            {"CalcVersion", 3},
            {"SourceKind", NormalizeSourceKind(sourceKind)},
            {"ChangedFromBookKmia", 0},
            {"Note", If(note, "")},
            {"SaveUser", CurrentUserNo()},
            {"SaveDate", nowValue.Date},
            {"SaveTime", nowValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
            {"Del", 0}
        }, "")
        ' True is returned only after InsertRow completes.
        Return True
    End Function

    ''' <summary>
    ''' The sheet check runs before the query when validateCurrentGroup is True. An unparseable or
    ''' empty date text is sent as DBNull, and sessionId defaults to 0.
    ''' </summary>
    Private Shared Function LoadItemDetails(con As SqlConnection, tx As SqlTransaction, itemId As Long,
                                            storeId As Long, sheetId As Long, unitId As Long, slahiaDateText As String,
                                            Optional sessionId As Long = 0, Optional validateCurrentGroup As Boolean = True) As DataTable
        If validateCurrentGroup Then
            EnsureItemAllowedForSheet(con, tx, sheetId, itemId)
        End If
        Using cmd As New SqlCommand(LoadItemDetailsSql, con, tx)
            cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
            cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
            cmd.Parameters.Add(New SqlParameter("@unit_id", SqlDbType.BigInt) With {.Value = unitId})
            cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
            cmd.Parameters.Add(New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = ParseSqlDateOrDbNull(slahiaDateText)})
            Dim dt As New DataTable()
            Using da As New SqlDataAdapter(cmd)
                ' The whole result is filled into a table, and callers treat an empty table as
                ' "item not found".
                da.Fill(dt)
            End Using
            Return dt
        End Using
    End Function

    ''' <summary>
    ''' Opens and closes its own connection with no transaction and no lock, and it skips deleted
    ''' sessions.
    ''' </summary>
    Private Shared Function LoadHeader(sessionId As Long) As JardSessionHeader
        Using con As New SqlConnection(GetConnectionString())
            con.Open()
            Return LoadHeader(con, Nothing, sessionId, False, False)
        End Using
    End Function

    ''' <summary>
    ''' Throws when no session row matches. Otherwise the first row is mapped, and the reader and
    ''' command are disposed by the Using blocks.
    ''' </summary>
    Private Shared Function LoadHeader(con As SqlConnection, tx As SqlTransaction, sessionId As Long,
                                       Optional lockForUpdate As Boolean = False,
                                       Optional includeDeleted As Boolean = False) As JardSessionHeader

        Using cmd As New SqlCommand(HeaderSelectSql(lockForUpdate, includeDeleted), con, tx)
            cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
            Using reader As SqlDataReader = cmd.ExecuteReader()
                If Not reader.Read() Then Throw New Exception("مسودة الجرد غير موجودة.")
                Return ReadHeaderFromReader(reader)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The lock hint is placed directly after the table name. includeDeleted drops the Del filter,
    ''' so deleted sessions can also be read.
    ''' </summary>
    Private Shared Function HeaderSelectSql(Optional lockForUpdate As Boolean = False, Optional includeDeleted As Boolean = False) As String
        Dim lockHint As String = If(lockForUpdate, " WITH (UPDLOCK,HOLDLOCK)", "")
        Return "
SELECT TOP(1) *
FROM dbo.TblItemJardMemo" & lockHint & "
WHERE JardSessionID=@session_id " & If(includeDeleted, "", " AND ISNULL(Del,0)<>1")
    End Function

    Private Shared Function ReadHeaderFromReader(reader As SqlDataReader) As JardSessionHeader
        Dim item As New JardSessionHeader()
        ' Values pass through SafeDec and then CLng, so numeric columns of any SQL numeric type
        ' map onto Long.
        item.SessionID = CLng(SafeDec(reader("JardSessionID")))
        item.SheetID = CLng(SafeDec(reader("SheetID")))
        ' A session with SheetID 0 takes its sheet from DocumentType.
        If item.SheetID = 0 Then item.SheetID = CLng(SafeDec(reader("DocumentType")))
        item.SheetName = SafeString(reader("SheetName"))
        item.TblNoName = SafeString(reader("TblNoName"))
        item.StoreID = CLng(SafeDec(reader("StoreID")))
        item.StoreName = SafeString(reader("StoreName"))
        item.TreeCostID = CLng(SafeDec(reader("TreeCostID")))
        item.TreeCostName = SafeString(reader("TreeCostName"))
        item.ShiftID = CLng(SafeDec(reader("ShiftID")))
        item.SessionStatus = SafeString(reader("SessionStatus"))
        item.FatoraID = CLng(SafeDec(reader("FatoraID")))
        item.DocumentNo = SafeString(reader("DocumentNo"))
        item.QaidID = CLng(SafeDec(reader("QaidID")))
        item.ApprovalMovementID = CLng(SafeDec(reader("ApprovalMovementID")))
        ' ApprovalDate falls back to EditDate and keeps only the date part. When both are NULL,
        ' the property keeps its default value.
        If reader("ApprovalDate") IsNot DBNull.Value Then
            item.ApprovalDate = CDate(reader("ApprovalDate")).Date
        ElseIf reader("EditDate") IsNot DBNull.Value Then
            item.ApprovalDate = CDate(reader("EditDate")).Date
        End If
        If reader("ApprovalTime") IsNot DBNull.Value Then
            item.ApprovalTime = CType(reader("ApprovalTime"), TimeSpan)
        ElseIf reader("EditTime") IsNot DBNull.Value Then
            item.ApprovalTime = CType(reader("EditTime"), TimeSpan)
        End If
        item.StopFatoraQaid = CLng(SafeDec(reader("StopFatoraQaid")))
        ' The column SheetTreeID_AjezFaiedStore is read into SheetAdjustmentAccountID.
        item.SheetAdjustmentAccountID = CLng(SafeDec(reader("SheetTreeID_AjezFaiedStore")))
        item.SkipSetItemOrHesabMelsavel = CLng(SafeDec(reader("SkipSetItemOrHesabMelsavel")))
        Return item
    End Function

    Private Shared Function LoadSheetRow(con As SqlConnection, tx As SqlTransaction, sheetId As Long) As DataRow
        ' Read with NOLOCK, and every optional flag and ID is defaulted to 0 by ISNULL.
        Dim dt As DataTable = ExecuteDataTable(con, tx, "
SELECT TOP(1)
       SheetID,
       SheetName,
       TblNoName,
       DocumentType,
       ISNULL(FatoraStoreID,0) AS FatoraStoreID,
       ISNULL(FatoraTreeCostID,0) AS FatoraTreeCostID,
       ISNULL(AllowFatoraItemGroupSheet,0) AS AllowFatoraItemGroupSheet,
       ISNULL(StopFatoraQaid,0) AS StopFatoraQaid,
       ISNULL(TreeID_AjezFaiedStore,0) AS TreeID_AjezFaiedStore,
       ISNULL(SkipSetItemOrHesabMelsavel,0) AS SkipSetItemOrHesabMelsavel
FROM dbo.TblSheet WITH (NOLOCK)
WHERE SheetID=@sheet_id AND ISNULL(Del,0)<>1",
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
        ' Returns Nothing when the sheet is missing or deleted, so callers must test for Nothing.
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Returns only non-deleted lines with JardDone=1, in line-ID order, locked for the rest of the
    ''' transaction. ItemHasSlahia is joined in from the item card.
    ''' </summary>
    Private Shared Function LoadCountedLines(con As SqlConnection, tx As SqlTransaction, sessionId As Long) As DataTable
        Return ExecuteDataTable(con, tx, "
SELECT l.*,ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia
FROM dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK)
INNER JOIN dbo.TblItem i ON i.ItemID=l.ItemID
WHERE l.SessionID=@session_id AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1
ORDER BY l.JardSessionLineID",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
    End Function

    Private Shared Sub EnsureSheetAllowedForCurrentUser(con As SqlConnection, tx As SqlTransaction, sheetId As Long)
        ' User number 0 skips the check entirely.
        Dim userNo As Long = CurrentUserNo()
        If userNo = 0 Then Return
        ' The user's group comes from TOP(1) with no ORDER BY, and access requires a group-sheet
        ' link for that group.
        Using cmd As New SqlCommand("
SELECT CASE WHEN EXISTS (
    SELECT 1
    FROM dbo.TblGroupAndSheet gs WITH (NOLOCK)
    WHERE gs.SheetID=@sheet_id
      AND gs.GroupNo=(SELECT TOP(1) GroupNo FROM dbo.TblUser WITH (NOLOCK) WHERE UserNo=@user_no)
) THEN 1 ELSE 0 END", con, tx)
            cmd.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
            cmd.Parameters.Add(New SqlParameter("@user_no", SqlDbType.BigInt) With {.Value = userNo})
            If SafeInt(cmd.ExecuteScalar()) <> 1 Then
                Throw New Exception("ليست لديك صلاحية استخدام دفتر مذكرة الجرد المحدد.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' When no user row is loaded, no scope is enforced. A StoreID or TreeCostID of 0 means no
    ''' restriction.
    ''' </summary>
    Private Shared Sub EnsureUserStoreAndCostScope(storeId As Long, treeCostId As Long)
        If UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return

        Dim scopedStoreId As Long = SafeDataRowLong(UserDr, "StoreID", 0)
        ' ChangeStore defaults to 1 when the column is missing or NULL, so a restriction applies
        ' only when it is explicitly 0. Example: StoreID 4, ChangeStore 0, requested store 5
        ' throws.
        Dim changeStore As Long = SafeDataRowLong(UserDr, "ChangeStore", 1)
        If scopedStoreId > 0 AndAlso changeStore = 0 AndAlso storeId <> scopedStoreId Then
            Throw New Exception("المخزن المحدد خارج صلاحية مخزن المستخدم.")
        End If

        Dim scopedTreeCostId As Long = SafeDataRowLong(UserDr, "TreeCostID", 0)
        Dim changeTreeCost As Long = SafeDataRowLong(UserDr, "ChangeTreeCost", 1)
        If scopedTreeCostId > 0 AndAlso changeTreeCost = 0 AndAlso treeCostId <> scopedTreeCostId Then
            Throw New Exception("مركز التكلفة المحدد خارج صلاحية مركز تكلفة المستخدم.")
        End If
    End Sub

    Private Shared Sub ValidateOperationalShift(shiftId As Long)
        ' Only users flagged as shift employees are checked.
        If Not SilaShiftService.IsCurrentUserShiftEmployee() Then Return

        Dim openShiftId As Long = SilaShiftService.GetOpenShiftID(-1)
        ' Throws when there is no open shift, when the session's shift differs from the open one,
        ' or when the user has not joined it.
        If openShiftId <= 0 OrElse shiftId <> openShiftId OrElse
           Not SilaShiftService.IsCurrentUserJoinedOpenShift(openShiftId, -1) Then
            Throw New Exception("يجب أن تكون داخل وردية مفتوحة وصالحة قبل اعتماد مذكرة الجرد.")
        End If
    End Sub

    ''' <summary>
    ''' Any failure, such as a missing column, NULL, or a conversion error, yields defaultValue.
    ''' Otherwise the value is truncated, so 3.9 gives 3.
    ''' </summary>
    Private Shared Function SafeDataRowLong(row As DataRow, columnName As String, defaultValue As Long) As Long
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then
                Return defaultValue
            End If
            If row(columnName) Is DBNull.Value Then Return defaultValue
            Return CLng(Math.Truncate(SafeDec(row(columnName))))
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Zero, negative and NULL values all become DBNull, so 0 is never stored as an ID. Example:
    ''' 12.7 gives 12.
    ''' </summary>
    Private Shared Function SafeNullableLong(value As Object) As Object
        If value Is Nothing OrElse value Is DBNull.Value Then Return DBNull.Value
        Dim number As Long = CLng(Math.Truncate(SafeDec(value)))
        If number <= 0 Then Return DBNull.Value
        Return number
    End Function

    ''' <summary>
    ''' Checks run in order: a positive sheet ID, then a non-deleted sheet row, then the
    ''' item-category rule for that sheet. Each failure throws its own message.
    ''' </summary>
    Private Shared Sub EnsureItemAllowedForSheet(con As SqlConnection, tx As SqlTransaction, sheetId As Long, itemId As Long)
        If sheetId <= 0 Then
            Throw New Exception("اختر دفتر مذكرة الجرد أولاً.")
        End If

        Using sheetCmd As New SqlCommand("SELECT COUNT(1) FROM dbo.TblSheet WHERE SheetID=@sheet_id AND ISNULL(Del,0)<>1", con, tx)
            sheetCmd.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
            If SafeInt(sheetCmd.ExecuteScalar()) = 0 Then
                Throw New Exception("دفتر مذكرة الجرد المحدد غير موجود.")
            End If
        End Using

        If Not VelratoItemCategorySheetService.IsItemAllowed(con, tx, sheetId, itemId) Then
            Throw New Exception("الصنف غير مسموح ضمن فئات أصناف دفتر مذكرة الجرد الحالي.")
        End If
    End Sub

    Private Shared Sub UpdateItemCardMetadata(con As SqlConnection, tx As SqlTransaction,
                                              itemId As Long, itemName As String, itemGroup As String,
                                              itemAltasnef As String, itemAlwasf As String)
        ' The full name is built from the group, the Altasnef and Alwasf values passed in, and the
        ' item ID. itemName is not passed to the builder.
        Dim fullName As String = BuildItemFullName(con, tx, itemId, itemGroup, itemAltasnef, itemAlwasf)
        ' Deleted items are left unchanged, and no error is raised when no row matches.
        ExecuteNonQuery(con, tx, "
UPDATE dbo.TblItem
SET ItemName=@item_name,
    ItemAlwasf=@item_alwasf,
    ItemFullName=@item_full_name
WHERE ItemID=@item_id AND ISNULL(Del,0)<>1",
            New SqlParameter("@item_name", SqlDbType.NVarChar) With {.Value = itemName},
            New SqlParameter("@item_alwasf", SqlDbType.NVarChar) With {.Value = itemAlwasf},
            New SqlParameter("@item_full_name", SqlDbType.NVarChar) With {.Value = fullName},
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
    End Sub

End Class
