' Supports a count memo stored in TblItemJardMemoLine, and every method uses the connection and
' transaction the caller supplies. BuildItemFullName and UpdateDraftItemSnapshotAndCost refresh
' one item's name, cost and cost-derived values on its draft lines. SetAsideUnpostableLines
' soft-deletes counted lines that cannot be posted. ValidateSheetItemsAllowed and
' ValidateCountedLines throw on the same kinds of problem instead.
' ValidateCachedBalancesMatchLedger compares stored balance figures with ledger queries, queues
' repairs through MarkHeal, and returns item names for BuildUnallocatedExpiryApprovalWarning; the
' remaining methods build a negative-balance warning and enforce the delete permission.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports ZaldaTor

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Joins three kinds of part with single spaces: the category path, itemAlwasf, and the TblItem
    ''' text columns chosen below. Blank parts are dropped. Example: path "Tools \ Hand", itemAlwasf
    ''' "", ItemStoreName "Main" and ItemModel " " give "Tools \ Hand Main".
    ''' </summary>
    Private Shared Function BuildItemFullName(con As SqlConnection,
                                              tx As SqlTransaction,
                                              itemId As Long,
                                              itemGroup As String,
                                              itemAltasnef As String,
                                              itemAlwasf As String) As String
        Dim categoryFullPath As String = ""
        ' The LEFT JOIN keeps the item row when it has no category path, and ISNULL turns that
        ' case into an empty string. Each " / " separator in the path is rewritten as " \ ".
        Using cmd As New SqlCommand("SELECT TOP(1) REPLACE(ISNULL(p.FullPath,N''),N' / ',N' \ ') FROM dbo.TblItem i LEFT JOIN dbo.ViewItemCategoryPath p ON p.CategoryID=i.ItemCategoryID WHERE i.ItemID=@item_id", con, tx)
            cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
            categoryFullPath = SafeString(cmd.ExecuteScalar())
        End Using

        ' These two parts always come first. They are trimmed here, and any blank one is removed
        ' at the end.
        Dim itemFullName As New List(Of String) From {categoryFullPath.Trim(), (If(itemAlwasf, "")).Trim()}

        ' Candidate column names in output order. Only names that exist in TblItem are queried.
        Dim itemInfoPartsOrder As New List(Of String) From {
            "ItemStoreName",
            "ItemSecondName",
            "ItemPartNumber",
            "ItemNote",
            "ItemModel",
            "ItemMadeYear"
        }

        ' Each optional group is appended only when its program setting reads 1. The default of 0
        ' leaves the group out when the setting is absent.
        If LoadProgramSettingInt(con, tx, "SystemEdit_Gartefen", 0) = 1 Then
            ' ItemStoreName is also in the base list. The duplicate check below keeps it only at
            ' its first position.
            itemInfoPartsOrder.AddRange(New String() {
                "ItemAlraqmAltejary",
                "ItemCarName",
                "ItemCarModel",
                "ItemGlassType",
                "ItemGlassColor",
                "ItemAlmaqas",
                "ItemStoreName"
            })
        End If

        If LoadProgramSettingInt(con, tx, "SystemEdit_Car", 0) = 1 Then
            itemInfoPartsOrder.AddRange(New String() {
                "CarIDNo",
                "CarColor",
                "CarCountry",
                "CarMeter",
                "CarYearMade",
                "CarMoreInfo"
            })
        End If

        If LoadProgramSettingInt(con, tx, "SystemEdit_PelteZa", 0) = 1 Then
            itemInfoPartsOrder.AddRange(New String() {
                "ItemTreeName",
                "ItemKham2",
                "ItemKham1",
                "ItemKham3",
                "ItemKham2Wazn",
                "ItemKham1Wazn",
                "ItemKham3Wazn",
                "ItemTadlee",
                "ItemSenf",
                "ItemAltol",
                "ItemAlard",
                "ItemAlertefa",
                "ItemSharehaAltol",
                "ItemSharehaAlard",
                "ItemForma",
                "ItemAdadInForma",
                "ItemMasaha",
                "MontajNote",
                "ItemClolorCount",
                "ItemKlasheh",
                "MontajColor1",
                "MontajColor2",
                "MontajColor3",
                "MontajColor4",
                "MontajColor5",
                "ItemTaglef",
                "ItemTransfer"
            })
        End If

        Dim itemInfoCols As New List(Of String)()
        ' Filtering against the table's real columns lets these lists name fields that a given
        ' database lacks without the SELECT failing.
        Dim tblItemCols As HashSet(Of String) = LoadColumns(con, tx, "TblItem")
        For Each col In itemInfoPartsOrder
            ' Keeps the first occurrence of each name, so the order stays as built above.
            If tblItemCols.Contains(col) AndAlso Not itemInfoCols.Contains(col) Then
                itemInfoCols.Add(col)
            End If
        Next

        ' Later parts keep list order: base fields, then the Gartefen, Car and PelteZa groups,
        ' each only when its setting is 1.
        If itemInfoCols.Count > 0 Then
            Dim infoSelectList As New List(Of String)()
            For Each col In itemInfoCols
                ' Converting each column to nvarchar(max) reads numbers and dates as text, with
                ' NULL becoming an empty string. Column names come only from the fixed lists above
                ' that passed the TblItem column check.
                infoSelectList.Add("ISNULL(CONVERT(nvarchar(max),[" & col & "]),N'') AS [" & col & "]")
            Next

            Dim infoDt As DataTable = ExecuteDataTable(con, tx,
                "SELECT TOP(1) " & String.Join(",", infoSelectList.ToArray()) & " FROM dbo.TblItem WITH (NOLOCK) WHERE ItemID=@item_id",
                New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
            ' If no item row comes back, only the category path and itemAlwasf remain.
            If infoDt.Rows.Count > 0 Then
                For Each col In itemInfoCols
                    ' Values are read by column name, so their order follows itemInfoCols.
                    itemFullName.Add(SafeString(infoDt.Rows(0)(col)).Trim())
                Next
            End If
        End If

        Dim finalParts As New List(Of String)()
        For Each p In itemFullName
            ' Whitespace-only parts are skipped so the join never yields doubled spaces.
            If p.Trim() <> "" Then finalParts.Add(p.Trim())
        Next

        Return String.Join(" ", finalParts.ToArray()).Trim()
    End Function

    ''' <summary>
    ''' Rewrites the item details and cost on every non-deleted line of this item in the session,
    ''' and recomputes two values in SQL from each line's own quantities. Example: itemCost 2.5 with
    ''' UnitKmia 12 gives JardCost 30. BookKmia 10 and KmiaJard 7 give AljardQema ROUND(3 × 2.5, 3)
    ''' = 7.5. A zero, negative or NULL UnitKmia uses a factor of 1.
    ''' </summary>
    Private Shared Sub UpdateDraftItemSnapshotAndCost(con As SqlConnection,
                                                      tx As SqlTransaction,
                                                      sessionId As Long,
                                                      itemId As Long,
                                                      itemName As String,
                                                      itemGroup As String,
                                                      itemAltasnef As String,
                                                      itemAlwasf As String,
                                                      itemCost As Decimal)
        ' One timestamp so that EditDate and EditTime describe the same instant.
        Dim now As DateTime = Date.Now

        ' ItemCategoryID is read from TblItem at update time rather than passed in. CalcVersion is
        ' stamped 3 on each line the statement touches.
        ExecuteNonQuery(con, tx,
"
UPDATE dbo.TblItemJardMemoLine
SET ItemName=@item_name,
    ItemCategoryID=(SELECT ItemCategoryID FROM dbo.TblItem WHERE ItemID=@item_id),
    ItemAlwasf=@item_alwasf,
    ItemCost=@item_cost,
    JardCost=ROUND(@item_cost * CASE WHEN ISNULL(UnitKmia,0)>0 THEN UnitKmia ELSE 1 END,6),
    AljardQema=ROUND(ABS(ISNULL(BookKmia,0)-ISNULL(KmiaJard,0)) * @item_cost,3),
    CalcVersion=3,
    EditUser=@edit_user,
    EditDate=@edit_date,
    EditTime=@edit_time
WHERE SessionID=@session_id AND ItemID=@item_id AND ISNULL(Del,0)<>1",
            New SqlParameter("@item_name", SqlDbType.NVarChar) With {.Value = itemName},
            New SqlParameter("@item_alwasf", SqlDbType.NVarChar) With {.Value = itemAlwasf},
            New SqlParameter("@item_cost", SqlDbType.Decimal) With {.Precision = 21, .Scale = 6, .Value = itemCost},
            New SqlParameter("@edit_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
            New SqlParameter("@edit_date", SqlDbType.[Date]) With {.Value = now.[Date]},
            New SqlParameter("@edit_time", SqlDbType.[Time]) With {.Value = now.TimeOfDay},
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
    End Sub

    ''' <summary>
    ''' Targets counted lines (JardDone=1) of the session that cannot be posted, soft-deleting them
    ''' instead of rejecting the memo. A line qualifies if any of these holds: negative counted
    ''' quantity, negative cost, non-positive unit factor, an expiry-tracked item with non-zero
    ''' KmiaJard but no SlahiaDate, or an item outside the scope of a sheet that restricts items.
    ''' These tests parallel ValidateCountedLines and ValidateSheetItemsAllowed, except that the
    ''' expiry test here reads the stored KmiaJard.
    ''' </summary>
    Private Shared Function SetAsideUnpostableLines(con As SqlConnection,
                                                    tx As SqlTransaction,
                                                    header As JardSessionHeader) As Integer
        ' One timestamp shared by DeleteDate and DeleteTime.
        Dim now As DateTime = Date.Now
        Using cmd As New SqlCommand("
UPDATE l
SET l.Del=1, l.DeleteUser=@delete_user, l.DeleteDate=@delete_date, l.DeleteTime=@delete_time
FROM dbo.TblItemJardMemoLine l
INNER JOIN dbo.TblItem i ON i.ItemID=l.ItemID
WHERE l.SessionID=@session_id
  AND ISNULL(l.Del,0)<>1
  AND ISNULL(l.JardDone,0)=1
  AND (ISNULL(l.PhysicalKmia,0)<0
       OR ISNULL(l.ItemCost,0)<0
       OR ISNULL(l.UnitKmia,0)<=0
       OR (ISNULL(i.ItemHasSlahia,0)=1 AND l.SlahiaDate IS NULL AND ABS(ISNULL(l.KmiaJard,0))>0.0001)
       OR (EXISTS (SELECT 1 FROM dbo.TblSheet s WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
           AND NOT EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)))", con, tx)
            cmd.Parameters.Add(New SqlParameter("@delete_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()})
            cmd.Parameters.Add(New SqlParameter("@delete_date", SqlDbType.[Date]) With {.Value = now.[Date]})
            cmd.Parameters.Add(New SqlParameter("@delete_time", SqlDbType.[Time]) With {.Value = now.TimeOfDay})
            cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
            cmd.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
            ' Returns the number of rows the UPDATE changed. Lines that were already deleted are
            ' excluded by the WHERE clause, so zero means nothing new was set aside.
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Throws, naming the first offending counted line in JardSessionLineID order, when its item is
    ''' outside the scope of a sheet with AllowFatoraItemGroupSheet set. A sheet without that flag
    ''' accepts every item. The lines table only gates the call; the query itself reads the
    ''' session's lines from the database. UPDLOCK with HOLDLOCK keeps the scanned rows locked until
    ''' the transaction ends, so other transactions cannot update them before the approval finishes.
    ''' </summary>
    Private Shared Sub ValidateSheetItemsAllowed(con As SqlConnection,
                                                 tx As SqlTransaction,
                                                 header As JardSessionHeader,
                                                 lines As DataTable)
        If lines Is Nothing OrElse lines.Rows.Count = 0 Then Return
        Dim illegalItem As Object
        Using cmd As New SqlCommand("
SELECT TOP(1) ISNULL(i.ItemName,N'')
FROM dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK)
INNER JOIN dbo.TblItem i ON i.ItemID=l.ItemID
WHERE l.SessionID=@session_id
  AND ISNULL(l.Del,0)<>1
  AND ISNULL(l.JardDone,0)=1
  AND EXISTS (SELECT 1 FROM dbo.TblSheet s WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
  AND NOT EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)
ORDER BY l.JardSessionLineID", con, tx)
            cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
            cmd.Parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
            illegalItem = cmd.ExecuteScalar()
        End Using
        ' ExecuteScalar gives Nothing when no row matches, and a DBNull result is also treated as
        ' no offending item.
        If illegalItem IsNot Nothing AndAlso illegalItem IsNot DBNull.Value Then
            Throw New Exception("تحتوي المسودة على صنف غير مسموح في فئات الدفتر: " & SafeString(illegalItem) & ". احذف السطر قبل الاعتماد.")
        End If
    End Sub

    ''' <summary>
    ''' Checks rows in order and throws on the first problem, so a later row's error surfaces only
    ''' after earlier rows are corrected. Each row must carry ItemName, PhysicalKmia, ItemCost,
    ''' UnitKmia, BookKmia, ItemHasSlahia and SlahiaDate.
    ''' </summary>
    Private Shared Sub ValidateCountedLines(lines As DataTable)
        For Each r As DataRow In lines.Rows
            Dim itemLabel As String = SafeString(r("ItemName"))
            Dim countedRaw As Decimal = SafeDec(r("PhysicalKmia"))
            Dim unitCost As Decimal = SafeDec(r("ItemCost"))
            Dim convertFactor As Decimal = SafeDec(r("UnitKmia"))
            If countedRaw < 0D Then
                Throw New Exception("الكمية الفعلية للصنف " & itemLabel & " سالبة؛ صححها قبل الاعتماد.")
            End If
            If unitCost < 0D Then
                Throw New Exception("تكلفة الصنف " & itemLabel & " سالبة؛ صحح تكلفة الوحدة الأساسية قبل الاعتماد.")
            End If
            ' Zero is rejected along with negative values. This is the same bound as UnitKmia<=0
            ' in SetAsideUnpostableLines.
            If convertFactor <= 0D Then
                Throw New Exception("معامل وحدة الصنف " & itemLabel & " غير صالح.")
            End If
            ' Only PhysicalBaseQuantity from the result is used. An expiry date is demanded only
            ' when that quantity differs from zero by more than 0.0001.
            Dim calcResult As VelratoInventoryCountResult = VelratoInventoryCountCalculator.Calculate(
                SafeDec(r("BookKmia")), countedRaw, convertFactor, unitCost)
            If SafeDec(r("ItemHasSlahia")) = 1D AndAlso r("SlahiaDate") Is DBNull.Value AndAlso
               Math.Abs(calcResult.PhysicalBaseQuantity) > 0.0001D Then
                Throw New Exception("الصنف " & itemLabel & " مربوط بالصلاحية ويحتاج تاريخ صلاحية قبل الاعتماد.")
            End If
        Next
    End Sub

    Private Shared Function ValidateCachedBalancesMatchLedger(con As SqlConnection,
                                                              tx As SqlTransaction,
                                                              header As JardSessionHeader,
                                                              lines As DataTable) As List(Of String)
        ' plan holds one JardHealItem per item that needs repair, shared by all three passes
        ' below.
        Dim plan As New Dictionary(Of Long, JardHealItem)()
        Dim slahiaRollupWarnings As New List(Of String)()

        ' slahiaOrder keeps the distinct expiry-tracked items in first-seen order.
        ' missingSlahiaDateItems records items with at least one undated line, and those items get
        ' no rollup warning below.
        Dim slahiaItemIds As New HashSet(Of Long)()
        Dim slahiaOrder As New List(Of Long)()
        Dim slahiaItemNames As New Dictionary(Of Long, String)()
        Dim missingSlahiaDateItems As New HashSet(Of Long)()
        For Each r As DataRow In lines.Rows
            If SafeDec(r("ItemHasSlahia")) = 1D Then
                Dim sItemId As Long = Convert.ToInt64(SafeDec(r("ItemID")))
                If r("SlahiaDate") Is DBNull.Value Then
                    missingSlahiaDateItems.Add(sItemId)
                End If
                ' HashSet.Add returns False for an item already seen, so the name comes from the
                ' item's first line.
                If slahiaItemIds.Add(sItemId) Then
                    slahiaOrder.Add(sItemId)
                    slahiaItemNames(sItemId) = SafeString(r("ItemName"))
                End If
            End If
        Next

        ' Rounds of up to 12 items per round trip. Example: 30 items run at pos 0, 12 and 24, with
        ' chunkCount 12, 12 and 6.
        For pos As Integer = 0 To slahiaOrder.Count - 1 Step 12
            Dim chunkCount As Integer = Math.Min(12, slahiaOrder.Count - pos)
            Dim readBatchSql As New StringBuilder()
            Dim readBatchParameters As New List(Of SqlParameter)()
            ' The index restarts for each batch, and each item appends four statements. Item k's
            ' results therefore sit at k*4 through k*4+3, and the appends must stay in the same
            ' order as the reads below.
            Dim statementIndex As Integer = 0
            For chunkOffset As Integer = 0 To chunkCount - 1
                Dim sItemId As Long = slahiaOrder(pos + chunkOffset)
                AppendBatchedStatement(readBatchSql, readBatchParameters, statementIndex, StoreBookBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = sItemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(readBatchSql, readBatchParameters, statementIndex, ItemStoreBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = sItemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(readBatchSql, readBatchParameters, statementIndex, SlahiaCachedTotalSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = sItemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(readBatchSql, readBatchParameters, statementIndex, MovementExpiryBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = sItemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
            Next

            Dim readBatchTables As List(Of DataTable) = ExecuteBatchedTables(
                con, tx, readBatchSql.ToString(), readBatchParameters)
            For chunkOffset As Integer = 0 To chunkCount - 1
                Dim sItemId As Long = slahiaOrder(pos + chunkOffset)
                ' Only this first result is rounded to 3 places before comparing within 0.0001.
                ' Example: 5.0004 rounds to 5.000 and matches a stored 5.000. But 5.0006 rounds to
                ' 5.001, differs by 0.001, and flags the item.
                Dim ledgerStoreQty As Decimal = Decimal.Round(SafeDec(BatchedScalar(readBatchTables, chunkOffset * 4)), 3)
                Dim ledgerSlahiaQty As Decimal = SafeDec(BatchedScalar(readBatchTables, chunkOffset * 4 + 1))
                Dim ctxItemSlahiaTotal As Decimal = SafeDec(BatchedScalar(readBatchTables, chunkOffset * 4 + 2))
                Dim anyMovExpiryTotal As Decimal = SafeDec(BatchedScalar(readBatchTables, chunkOffset * 4 + 3))

                ' A mismatch between the first and second results flags Store. A mismatch between
                ' the third and fourth flags Dates.
                If Math.Abs(ledgerStoreQty - ledgerSlahiaQty) > 0.0001D Then
                    MarkHeal(plan, sItemId).Store = True
                End If
                If Math.Abs(ctxItemSlahiaTotal - anyMovExpiryTotal) > 0.0001D Then
                    MarkHeal(plan, sItemId).Dates = True
                End If
                ' Warns when the second and fourth results differ, unless the item has an undated
                ' line. Since slahiaOrder is distinct, each item is named at most once.
                If Math.Abs(ledgerSlahiaQty - anyMovExpiryTotal) > 0.0001D Then
                    If Not missingSlahiaDateItems.Contains(sItemId) Then
                        slahiaRollupWarnings.Add(slahiaItemNames(sItemId).Trim())
                    End If
                End If
            Next
        Next

        ' The second pass covers every distinct item, expiry-tracked or not, with two statements
        ' each read at chunkOffset*2.
        Dim validationItemOrder As List(Of Long) = DistinctItemIds(lines)
        For pos As Integer = 0 To validationItemOrder.Count - 1 Step 12
            Dim chunkCount As Integer = Math.Min(12, validationItemOrder.Count - pos)
            Dim itemTotalBatchSql As New StringBuilder()
            Dim itemTotalBatchParameters As New List(Of SqlParameter)()
            Dim statementIndex As Integer = 0
            For chunkOffset As Integer = 0 To chunkCount - 1
                Dim itemId As Long = validationItemOrder(pos + chunkOffset)
                AppendBatchedStatement(itemTotalBatchSql, itemTotalBatchParameters, statementIndex, StoreBookBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(itemTotalBatchSql, itemTotalBatchParameters, statementIndex, ItemStoreBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
            Next

            Dim itemTotalBatchTables As List(Of DataTable) = ExecuteBatchedTables(
                con, tx, itemTotalBatchSql.ToString(), itemTotalBatchParameters)
            For chunkOffset As Integer = 0 To chunkCount - 1
                Dim itemId As Long = validationItemOrder(pos + chunkOffset)
                Dim ledgerStoreQty As Decimal = Decimal.Round(SafeDec(BatchedScalar(itemTotalBatchTables, chunkOffset * 2)), 3)
                Dim cachedItemStoreQty As Decimal = SafeDec(BatchedScalar(itemTotalBatchTables, chunkOffset * 2 + 1))
                If Math.Abs(ledgerStoreQty - cachedItemStoreQty) > 0.0001D Then
                    MarkHeal(plan, itemId).Store = True
                End If
            Next
        Next

        ' The third pass works line by line, so an item with several lines is checked once per
        ' line. Each line appends all four statements but reads only the pair that matches whether
        ' the line has a date.
        For pos As Integer = 0 To lines.Rows.Count - 1 Step 12
            Dim chunkCount As Integer = Math.Min(12, lines.Rows.Count - pos)
            Dim validationBatchSql As New StringBuilder()
            Dim validationBatchParameters As New List(Of SqlParameter)()
            Dim statementIndex As Integer = 0
            For chunkOffset As Integer = 0 To chunkCount - 1
                Dim dr As DataRow = lines.Rows(pos + chunkOffset)
                Dim itemId As Long = Convert.ToInt64(SafeDec(dr("ItemID")))
                ' Passes the line's date with its time part removed, or DBNull when the line has
                ' no date.
                Dim slahiaDateParameter As New SqlParameter("@slahia_date", SqlDbType.[Date]) With {
                    .Value = If(dr("SlahiaDate") Is DBNull.Value, DirectCast(DBNull.Value, Object), CDate(dr("SlahiaDate")).Date)}
                AppendBatchedStatement(validationBatchSql, validationBatchParameters, statementIndex, StoreBookBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(validationBatchSql, validationBatchParameters, statementIndex, ItemStoreBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(validationBatchSql, validationBatchParameters, statementIndex, SlahiaBookBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
                                       slahiaDateParameter)
                statementIndex += 1
                AppendBatchedStatement(validationBatchSql, validationBatchParameters, statementIndex, SlahiaLedgerBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
                                       slahiaDateParameter)
                statementIndex += 1
            Next

            Dim validationBatchTables As List(Of DataTable) = ExecuteBatchedTables(
                con, tx, validationBatchSql.ToString(), validationBatchParameters)
            For chunkOffset As Integer = 0 To chunkCount - 1
                Dim dr As DataRow = lines.Rows(pos + chunkOffset)
                Dim itemId As Long = Convert.ToInt64(SafeDec(dr("ItemID")))
                Dim ledgerQty As Decimal
                Dim cachedQty As Decimal
                Dim hasLineSlahiaDate As Boolean = Not (dr("SlahiaDate") Is DBNull.Value)
                If hasLineSlahiaDate Then
                    ledgerQty = Decimal.Round(SafeDec(BatchedScalar(validationBatchTables, chunkOffset * 4 + 2)), 3)
                    cachedQty = SafeDec(BatchedScalar(validationBatchTables, chunkOffset * 4 + 3))
                Else
                    ledgerQty = Decimal.Round(SafeDec(BatchedScalar(validationBatchTables, chunkOffset * 4)), 3)
                    cachedQty = SafeDec(BatchedScalar(validationBatchTables, chunkOffset * 4 + 1))
                End If
                ' A dated line's mismatch flags Dates and an undated line's flags Store. These
                ' flags add to any set in the earlier passes.
                If Math.Abs(ledgerQty - cachedQty) > 0.0001D Then
                    Dim heal As JardHealItem = MarkHeal(plan, itemId)
                    If hasLineSlahiaDate Then
                        heal.Dates = True
                    Else
                        heal.Store = True
                    End If
                End If
            Next
        Next

        ' Repairs run only after all passes, so each item is repaired once with its combined
        ' flags, in groups of up to 400. Example: 950 items go as 400, 400 and 150.
        If plan.Count > 0 Then
            Dim planItems As New List(Of JardHealItem)(plan.Values)
            For pos As Integer = 0 To planItems.Count - 1 Step 400
                RepairBalanceCachesFromLedger(con, tx, header.StoreID, planItems.GetRange(pos, Math.Min(400, planItems.Count - pos)))
            Next
        End If

        ' The list may hold empty strings for items whose name is blank.
        Return slahiaRollupWarnings
    End Function

    ''' <summary>
    ''' Returns the item's existing entry, or adds a new one keyed by itemId. Flags set on the
    ''' returned object therefore stay in plan.
    ''' </summary>
    Private Shared Function MarkHeal(plan As Dictionary(Of Long, JardHealItem), itemId As Long) As JardHealItem
        Dim h As JardHealItem = Nothing
        If Not plan.TryGetValue(itemId, h) Then
            h = New JardHealItem() With {.ItemId = itemId}
            plan(itemId) = h
        End If
        Return h
    End Function

    ''' <summary>
    ''' Builds a one-line notice. It gives the full count of names, duplicates and blanks included,
    ''' and lists at most 8 distinct non-empty names. Nothing or an empty list gives "". Example: 12
    ''' names, 2 of them blank, give a count of 12 and list the first 8 distinct others. With no
    ''' listable name the sentence just ends with a period.
    ''' </summary>
    Private Shared Function BuildUnallocatedExpiryApprovalWarning(names As List(Of String)) As String
        If names Is Nothing OrElse names.Count = 0 Then Return ""
        Dim shown As New List(Of String)()
        For Each name In names
            If name <> "" AndAlso Not shown.Contains(name) AndAlso shown.Count < 8 Then shown.Add(name)
        Next
        Return "تنبيه: " & names.Count.ToString(CultureInfo.InvariantCulture) & " صنف صلاحية له كمية غير موزعة" &
               " على تواريخ صلاحية" & If(shown.Count = 0, ".", ": " & String.Join("، ", shown.ToArray()) & ".")
    End Function

    ''' <summary>
    ''' Adds one message through MergeWarning for each line whose RolledPhysicalKmia is below
    ''' -0.0001. Returns "" when no line qualifies. Example: -2.5 is shown as -2.500.
    ''' </summary>
    Private Shared Function BuildNegativeRolledApprovalWarning(lines As DataTable) As String
        Dim w As String = ""
        For Each r As DataRow In lines.Rows
            Dim rolled As Decimal = SafeDec(r("RolledPhysicalKmia"))
            If rolled < (-0.0001D) Then
                ' ChrW(&H200E), the Unicode left-to-right mark, keeps the minus sign in front of
                ' the number inside the right-to-left Arabic text. The invariant culture makes "."
                ' the decimal separator.
                w = MergeWarning(w, "الصنف " & SafeString(r("ItemName")).Trim() &
                    ": المعدود أقل مما خرج بعد العدّ، فسيصبح رصيده " & ChrW(&H200E) & "-" &
                    Math.Abs(rolled).ToString("0.000", CultureInfo.InvariantCulture) & " بالسالب؛ راجع عدّه إن لزم.")
            End If
        Next
        Return w
    End Function

    ''' <summary>
    ''' Throws unless the permission evaluator allows Delete on the count-memo resource. It returns
    ''' without checking when the current user number is 0 or there is no user row or table.
    ''' </summary>
    Private Shared Sub EnsureDeleteMovementPermission()
        Const resourceCode As String = "inventory.countmemo"
        Dim userNumber As Long = CurrentUserNo()
        If userNumber = 0 OrElse TelvaBexModule.UserDr Is Nothing OrElse TelvaBexModule.UserDr.Table Is Nothing Then
            Return
        End If
        ' legacyDelete is True when the user row has no ChDeleteHaraka column or that column holds
        ' 1. It is handed to the evaluator together with the resource code and the Delete action.
        Dim legacyDelete As Boolean = (Not TelvaBexModule.UserDr.Table.Columns.Contains("ChDeleteHaraka") OrElse
                                       SafeDataRowLong(TelvaBexModule.UserDr, "ChDeleteHaraka", 0) = 1)
        If Not SilaPermissionEvaluator.CanExecuteResource(resourceCode, "Delete", legacyDelete) Then
            Throw New Exception("ليست لديك صلاحية حذف حركة وإلغاء اعتماد مذكرة الجرد.")
        End If
    End Sub

End Class
