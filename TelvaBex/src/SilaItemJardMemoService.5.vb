' Saves one chunk of inventory-count (jard memo) lines inside the caller's open transaction and
' returns how many lines were written. It runs in four phases. First it loads item details,
' checking each item is allowed for the sheet. Next it loads book, ledger and expiry balances plus
' any existing line for the session. Then it computes each line's count snapshot, roll-forward
' values and warnings. Finally it sends all item-card updates, line inserts/updates and optional
' session totals as batched SQL. Two loading strategies exist: one batched statement per request
' when any request updates the item card, and set-based statements keyed by a 1-based "Pos" column
' otherwise. Per-request state is kept in parallel arrays indexed by request position, and the
' autoSkip flags decide which entries later phases ignore.
Partial Public NotInheritable Class SilaItemJardMemoService

    Private Shared Function SaveLinesChunk(con As SqlClient.SqlConnection,
                                           tx As SqlClient.SqlTransaction,
                                           header As JardSessionHeader,
                                           requests As IList(Of JardSaveLineRequest),
                                           includeTotals As Boolean,
                                           warnings As List(Of SilaItemJardMemoSaveWarning)) As Integer
        ' A null or empty chunk does no database work and reports zero saved lines.
        If requests Is Nothing OrElse requests.Count = 0 Then Return 0

        ' A single card-updating request switches the whole chunk to the per-request statement
        ' path for both the details and the balances phases.
        Dim anyCardUpdate As Boolean = False
        For Each request As JardSaveLineRequest In requests
            If request.UpdateItemCard Then anyCardUpdate = True
        Next

        ' These parallel arrays are indexed by the request's position in the chunk. Every later
        ' phase reads them by that same index.
        Dim itemRows(requests.Count - 1) As DataRow
        ' autoSkip is set only by the set-based detail path and by the auto-fill rules further
        ' down. On the card-update path it stays False through the balance loading below.
        Dim autoSkip(requests.Count - 1) As Boolean

        If anyCardUpdate Then
            Dim detailsSql As New System.Text.StringBuilder()
            Dim detailsParams As New List(Of SqlClient.SqlParameter)()
            Dim detailStatementIndex As Integer = 0
            ' Each request appends exactly two statements: the item details first, then the
            ' allowed check. This fixed order is what the table arithmetic below relies on.
            For Each request As JardSaveLineRequest In requests
                AppendBatchedStatement(detailsSql, detailsParams, detailStatementIndex, LoadItemDetailsSql,
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
                                       New SqlClient.SqlParameter("@unit_id", SqlDbType.BigInt) With {.Value = request.UnitId},
                                       New SqlClient.SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID},
                                       New SqlClient.SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = ParseSqlDateOrDbNull(request.SlahiaDateText)})
                detailStatementIndex += 1
                AppendBatchedStatement(detailsSql, detailsParams, detailStatementIndex, ItemAllowedSql,
                                       New SqlClient.SqlParameter("@SheetID", SqlDbType.BigInt) With {.Value = header.SheetID},
                                       New SqlClient.SqlParameter("@ItemID", SqlDbType.BigInt) With {.Value = request.ItemId})
                detailStatementIndex += 1
            Next

            Dim detailTables = ExecuteBatchedTables(con, tx, detailsSql.ToString(), detailsParams)
            For requestIndex As Integer = 0 To requests.Count - 1
                ' Request i's results sit at tables 2i and 2i+1. For example, request 3 reads its
                ' details from table 6 and its allowed flag from table 7.
                Dim dtItem As DataTable = detailTables(requestIndex * 2)
                ' On this path a missing or disallowed item always throws, even for auto-fill
                ' requests, so the transaction fails instead of skipping the line.
                If dtItem Is Nothing OrElse dtItem.Rows.Count = 0 Then
                    Throw New Exception("لم يتم العثور على بيانات الصنف.")
                End If

                itemRows(requestIndex) = dtItem.Rows(0)
                Dim allowed As Integer = SafeInt(BatchedScalar(detailTables, requestIndex * 2 + 1))
                If allowed <> 1 Then Throw New Exception("الصنف غير مسموح ضمن فئات أصناف دفتر مذكرة الجرد الحالي.")
            Next
        Else
            ' Batched detail fetch
            Dim setIntoTempTable As String = ""
            Dim setParams As New List(Of SqlClient.SqlParameter)()
            ' Builds a single statement that covers every request at once. Its result rows carry a
            ' 1-based Pos column that links each row back to its request.
            BuildItemDetailsSetStatement(setIntoTempTable, setParams, requests, header)

            Dim detailsBatchSql As New System.Text.StringBuilder()
            Dim detailsBatchParams As New List(Of SqlClient.SqlParameter)()

            AppendBatchedStatement(detailsBatchSql, detailsBatchParams, 0, setIntoTempTable, setParams.ToArray())

            Dim detailsTables = ExecuteBatchedTables(con, tx, detailsBatchSql.ToString(), detailsBatchParams)
            Dim batchItemsMap As New Dictionary(Of Integer, DataRow)
            If detailsTables.Count > 0 AndAlso detailsTables(0) IsNot Nothing Then
                For Each r As DataRow In detailsTables(0).Rows
                    ' Pos is converted to the zero-based request index, so Pos 1 maps to request
                    ' 0. Requests with no returned row stay Nothing in itemRows.
                    batchItemsMap(Convert.ToInt32(SafeDec(r("Pos"))) - 1) = r
                Next
            End If

            For requestIndex As Integer = 0 To requests.Count - 1
                Dim request = requests(requestIndex)
                Dim mappedItem As DataRow = Nothing
                If batchItemsMap.TryGetValue(requestIndex, mappedItem) Then
                    itemRows(requestIndex) = mappedItem
                End If
                ' The Allowed column comes back on the same detail row, so it is checked only when
                ' that row exists.
                Dim allowed As Boolean = itemRows(requestIndex) IsNot Nothing AndAlso SafeInt(itemRows(requestIndex)("Allowed")) = 1
                If itemRows(requestIndex) Is Nothing OrElse Not allowed Then
                    ' Auto-fill requests whose item is missing or not allowed are skipped
                    ' silently. Manual requests throw, and the two cases use different messages.
                    If request.AutoFillMode IsNot Nothing Then
                        autoSkip(requestIndex) = True
                    Else
                        If itemRows(requestIndex) Is Nothing Then
                            Throw New Exception("لم يتم العثور على بيانات الصنف.")
                        Else
                            Throw New Exception("الصنف غير مسموح ضمن فئات أصناف دفتر مذكرة الجرد الحالي.")
                        End If
                    End If
                End If
            Next
        End If

        Dim balanceRows(requests.Count - 1) As DataRow
        Dim lineRows(requests.Count - 1) As DataRow

        If anyCardUpdate Then

            Dim singlePassSql As New System.Text.StringBuilder()
            Dim singlePassParams As New List(Of SqlClient.SqlParameter)()
            Dim statementIndex As Integer = 0

            ' Every request here adds exactly eight statements, in a fixed order: store book,
            ' store ledger, cached expiry total, movement expiry, expiry book, expiry ledger,
            ' movement watermark, existing line.
            For requestIndex As Integer = 0 To requests.Count - 1
                ' On this path no entry has been flagged yet, so this never skips. That keeps the
                ' eight-per-request layout aligned with requestIndex.
                If autoSkip(requestIndex) Then Continue For
                Dim request = requests(requestIndex)
                Dim slahiaDateParam As Object = ParseSqlDateOrDbNull(request.SlahiaDateText)
                ' The same date parameter object is passed to all three date-bound statements of
                ' this request. A null or unparsable date text becomes DBNull, so those statements
                ' get a NULL date.
                Dim pSlahiaDate As New Data.SqlClient.SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = slahiaDateParam}

                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, StoreBookBalanceSql,
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, ItemStoreBalanceSql,
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, SlahiaCachedTotalSql,
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, MovementExpiryBalanceSql,
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                statementIndex += 1
                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, SlahiaBookBalanceSql,
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
                                       pSlahiaDate)
                statementIndex += 1
                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, SlahiaLedgerBalanceSql,
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
                                       pSlahiaDate)
                statementIndex += 1
                ' The highest movement IDNumber at this moment is stored as CountMovementId when
                ' the count inputs change. It marks which movements the snapshot already includes.
                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, "SELECT ISNULL(MAX(IDNumber),0) FROM dbo.TblFatoraHaraka WITH (READCOMMITTED)")
                statementIndex += 1
                AppendBatchedStatement(singlePassSql, singlePassParams, statementIndex, ExistingLineSql,
                                       New SqlClient.SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID},
                                       New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId},
                                       pSlahiaDate)
                statementIndex += 1
            Next

            Dim tablesSinglePass As List(Of DataTable) = Nothing
            If singlePassSql.Length > 0 Then
                tablesSinglePass = ExecuteBatchedTables(con, tx, singlePassSql.ToString(), singlePassParams)
            End If

            For requestIndex As Integer = 0 To requests.Count - 1
                If autoSkip(requestIndex) Then Continue For
                ' Request i's tables start at 8i. For example, request 2 uses tables 16 to 22 for
                ' the seven scalars and table 23 for the existing line.
                Dim baseBalIdx = requestIndex * 8

                ' Packs the seven scalars into a one-row table whose column names match the
                ' set-based balance rows. The compute loop can then read both paths the same way.
                Dim bBalances As New DataTable()
                bBalances.Columns.Add("StoreBook")
                bBalances.Columns.Add("StoreLedger")
                bBalances.Columns.Add("SlahiaCached")
                bBalances.Columns.Add("MovementExpiry")
                bBalances.Columns.Add("SlahiaBook")
                bBalances.Columns.Add("SlahiaLedger")
                bBalances.Columns.Add("Watermark")
                bBalances.Rows.Add(BatchedScalar(tablesSinglePass, baseBalIdx),
                                   BatchedScalar(tablesSinglePass, baseBalIdx + 1),
                                   BatchedScalar(tablesSinglePass, baseBalIdx + 2),
                                   BatchedScalar(tablesSinglePass, baseBalIdx + 3),
                                   BatchedScalar(tablesSinglePass, baseBalIdx + 4),
                                   BatchedScalar(tablesSinglePass, baseBalIdx + 5),
                                   BatchedScalar(tablesSinglePass, baseBalIdx + 6))
                balanceRows(requestIndex) = bBalances.Rows(0)

                Dim dtExists As DataTable = tablesSinglePass(baseBalIdx + 7)
                ' If no line exists yet for this session, item and date, lineRows stays Nothing
                ' and the line will be inserted rather than updated.
                If dtExists IsNot Nothing AndAlso dtExists.Rows.Count > 0 Then
                    lineRows(requestIndex) = dtExists.Rows(0)
                End If

            Next
        Else
            ' Only requests that survived the detail checks are sent for balances, so a skipped
            ' item adds no rows to the set statements.
            Dim balanceRequestIndexes As New List(Of Integer)
            For requestIndex As Integer = 0 To requests.Count - 1
                If Not autoSkip(requestIndex) Then balanceRequestIndexes.Add(requestIndex)
            Next

            If balanceRequestIndexes.Count > 0 Then
                Dim balancesSql As New System.Text.StringBuilder()
                Dim balancesParams As New List(Of SqlClient.SqlParameter)()

                Dim balancesSet As String = ""
                Dim balancesSetParams As New List(Of SqlClient.SqlParameter)()
                ' The item rows are passed along with the request indexes, so building the balance
                ' statement can use the loaded item details.
                BuildBalancesSetStatement(balancesSet, balancesSetParams, requests, balanceRequestIndexes, header, itemRows)
                ' The balances set is statement 0 and the existing-lines set is statement 1. The
                ' sets(0) and sets(1) reads below depend on this order.
                AppendBatchedStatement(balancesSql, balancesParams, 0, balancesSet, balancesSetParams.ToArray())

                Dim existingSet As String = ""
                Dim existingSetParams As New List(Of SqlClient.SqlParameter)()
                BuildExistingLinesSetStatement(existingSet, existingSetParams, requests, balanceRequestIndexes, header)
                AppendBatchedStatement(balancesSql, balancesParams, 1, existingSet, existingSetParams.ToArray())

                Dim sets = ExecuteBatchedTables(con, tx, balancesSql.ToString(), balancesParams)

                Dim balItemsMap As New Dictionary(Of Integer, DataRow)
                If sets.Count > 0 AndAlso sets(0) IsNot Nothing Then
                    For Each r As DataRow In sets(0).Rows
                        ' As with the details, Pos is 1-based and is turned back into the
                        ' request's zero-based index.
                        balItemsMap(Convert.ToInt32(SafeDec(r("Pos"))) - 1) = r
                    Next
                End If

                Dim lineItemsMap As New Dictionary(Of Integer, DataRow)
                If sets.Count > 1 AndAlso sets(1) IsNot Nothing Then
                    For Each r As DataRow In sets(1).Rows
                        lineItemsMap(Convert.ToInt32(SafeDec(r("Pos"))) - 1) = r
                    Next
                End If

                For Each idx As Integer In balanceRequestIndexes
                    Dim mappedRow As DataRow = Nothing
                    If balItemsMap.TryGetValue(idx, mappedRow) Then balanceRows(idx) = mappedRow

                    Dim mappedLine As DataRow = Nothing
                    If lineItemsMap.TryGetValue(idx, mappedLine) Then lineRows(idx) = mappedLine
                Next
            End If
        End If

        ' Runs after both balance strategies so every path goes through the same step. The
        ' per-request flags it returns decide the unallocated-expiry warning at the end of the
        ' compute loop.
        Dim unresolvedExpiryBalances As Boolean() = HealBalanceCachesForChunk(con, tx, header, requests, autoSkip, itemRows, balanceRows, anyCardUpdate)

        Dim fullNameRowsByIndex(requests.Count - 1) As DataTable
        Dim fullNameFieldsByIndex(requests.Count - 1) As List(Of String)

        For requestIndex As Integer = 0 To requests.Count - 1
            If autoSkip(requestIndex) Then Continue For
            ' Full-name data is needed only for requests that rewrite the item card. All others
            ' keep a Nothing entry in both arrays.
            If Not requests(requestIndex).UpdateItemCard Then Continue For

            Dim fullNameFields = ItemFullNameFieldList(con, tx)
            fullNameFieldsByIndex(requestIndex) = fullNameFields

            If fullNameFields IsNot Nothing AndAlso fullNameFields.Count > 0 Then
                Dim selectFields As New List(Of String)()
                For Each field In fullNameFields
                    ' Each field is selected as nvarchar with NULL turned into an empty string,
                    ' under its own name, so the full-name builder can read every part as text.
                    selectFields.Add("ISNULL(CONVERT(nvarchar(max),[" & field & "]),N'') AS [" & field & "]")
                Next
                fullNameRowsByIndex(requestIndex) = ExecuteDataTable(con, tx,
                    "SELECT TOP(1) " & String.Join(",", selectFields.ToArray()) & " FROM dbo.TblItem WITH (NOLOCK) WHERE ItemID=@item_id",
                    New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = requests(requestIndex).ItemId})
            End If
        Next

        Dim computedLines(requests.Count - 1) As JardComputedLine

        For requestIndex As Integer = 0 To requests.Count - 1
            If autoSkip(requestIndex) Then Continue For
            Dim request = requests(requestIndex)
            Dim dtItem As DataRow = itemRows(requestIndex)

            Dim itemName As String = request.ItemName
            ' Only a Nothing name falls back to the stored item name. An empty string sent by the
            ' caller is kept and is later written to the card and the line.
            If itemName Is Nothing Then itemName = SafeString(dtItem("ItemName")).Trim()
            Dim itemAlwasf As String = request.ItemAlwasf
            If itemAlwasf Is Nothing Then itemAlwasf = SafeString(dtItem("ItemAlwasf")).Trim()

            ' A cost sent with the request overrides the stored item cost. Either value is then
            ' rounded by the calculator's unit-cost rule.
            Dim itemCost As Decimal = If(request.RequestedItemCost.HasValue, request.RequestedItemCost.Value, SafeDec(dtItem("ItemCost")))
            itemCost = VelratoInventoryCountCalculator.RoundUnitCost(itemCost)

            Dim slahiaValue As Object = ParseSqlDateOrDbNull(request.SlahiaDateText)
            Dim addSlahiaBalance As Boolean = SafeDec(dtItem("ItemHasSlahia")) = 1
            ' With an expiry date, the quantities come from that date's book and ledger balances.
            ' Without one, they come from the whole store balance. The book quantity is rounded to
            ' 3 decimals.
            Dim accountQty As Decimal = Decimal.Round(SafeDec(If(slahiaValue IsNot DBNull.Value, balanceRows(requestIndex)("SlahiaBook"), balanceRows(requestIndex)("StoreBook"))), 3)
            Dim ledgerQty As Decimal = SafeDec(If(slahiaValue IsNot DBNull.Value, balanceRows(requestIndex)("SlahiaLedger"), balanceRows(requestIndex)("StoreLedger")))
            ' For an expiry-tracked item counted without a date, only the quantity not yet
            ' assigned to a date is counted. For example, a store book of 10 with 7 cached under
            ' dates gives an accountQty of 3.
            If addSlahiaBalance AndAlso slahiaValue Is DBNull.Value Then
                accountQty = Decimal.Round(accountQty - SafeDec(balanceRows(requestIndex)("SlahiaCached")), 3)
                ledgerQty = ledgerQty - SafeDec(balanceRows(requestIndex)("MovementExpiry"))
            End If

            If request.AutoFillMode IsNot Nothing Then
                ' Auto-negative mode saves only lines whose book quantity is below zero. Auto-zero
                ' mode saves only lines whose book quantity is zero, within 0.0001.
                If String.Equals(request.AutoFillMode, SourceAutoNegative, StringComparison.OrdinalIgnoreCase) AndAlso accountQty >= 0D Then
                    autoSkip(requestIndex) = True
                    Continue For
                End If
                If String.Equals(request.AutoFillMode, SourceAutoZero, StringComparison.OrdinalIgnoreCase) AndAlso Math.Abs(accountQty) > 0.0001D Then
                    autoSkip(requestIndex) = True
                    Continue For
                End If
            End If

            ' When book and ledger differ by more than 0.0001, the ledger quantity wins and a
            ' warning is recorded. For example, book 5 with ledger 4.5 counts against 4.5.
            If Math.Abs(accountQty - ledgerQty) > 0.0001D Then
                accountQty = ledgerQty
                AddSaveWarning(warnings, request.ItemId,
                               "تنبيه: رصيد الصنف " & SafeString(dtItem("ItemName")) & " لا يطابق سجل الحركات؛ اعتُمد رصيد الحركات في العدّ.")
            End If

            Dim unitFactor As Decimal = SafeDec(dtItem("UnitKmia"))
            ' A zero or negative unit factor is treated as 1, so the calculator never scales by a
            ' non-positive factor.
            If unitFactor <= 0D Then unitFactor = 1D

            ' This result, based on the current quantity, is used only for the physical-base check
            ' below. The stored line uses the snapshot calculation further down.
            Dim calculation As VelratoInventoryCountResult =
        VelratoInventoryCountCalculator.Calculate(accountQty, request.PhysicalQty, unitFactor, itemCost)

            If addSlahiaBalance AndAlso slahiaValue Is DBNull.Value Then
                If Math.Abs(accountQty) > 0.0001D OrElse
                   Math.Abs(calculation.PhysicalBaseQuantity) > 0.0001D Then

                    ' A manual count with a physical quantity but no expiry date on an
                    ' expiry-tracked item stops the save. Otherwise any leftover undated balance
                    ' only adds a warning.
                    If request.AutoFillMode Is Nothing AndAlso
                       Math.Abs(calculation.PhysicalBaseQuantity) > 0.0001D Then
                        Throw New Exception("الصنف مربوط بالصلاحية؛ يجب تحديد تاريخ صلاحية قبل حفظ الجرد.")
                    End If

                    AddSaveWarning(warnings, request.ItemId, "تنبيه: الصنف " & SafeString(dtItem("ItemName")) & " له رصيد بلا تاريخ صلاحية؛ جُرد بلا تاريخ.")
                End If
            End If

            Dim existing As DataRow = lineRows(requestIndex)
            ' Auto-fill never overwrites a line that already exists in the session, so such
            ' requests are skipped here.
            If existing IsNot Nothing AndAlso request.AutoFillMode IsNot Nothing Then
                autoSkip(requestIndex) = True
                Continue For
            End If
            ' A LineId of 0 marks the line for insertion in the write phase. A non-zero id marks
            ' it for update.
            Dim lineId As Long = If(existing Is Nothing, 0L, Convert.ToInt64(SafeDec(existing("JardSessionLineID"))))

            Dim countDate As DateTime = Date.Now
            Dim currentUnitId As Long = Convert.ToInt64(SafeDec(dtItem("UnitID")))
            ' The snapshot is refreshed when the line is new, the physical quantity moved by more
            ' than 0.0001, the item's unit changed, or no count date was stored. Otherwise the
            ' earlier snapshot is kept.
            Dim countInputsChanged As Boolean =
        existing Is Nothing OrElse
        Math.Abs(SafeDec(existing("PhysicalKmia")) - request.PhysicalQty) > 0.0001D OrElse
        Convert.ToInt64(SafeDec(existing("UnitID"))) <> currentUnitId OrElse
        existing("CountDate") Is DBNull.Value

            Dim bookKmia As Decimal = If(countInputsChanged, accountQty, SafeDec(existing("BookKmia")))
            Dim ledgerAtCount As Decimal = If(countInputsChanged, ledgerQty, SafeDec(existing("LedgerKmiaAtCount")))
            Dim countMovementId As Long = If(countInputsChanged, Convert.ToInt64(SafeDec(balanceRows(requestIndex)("Watermark"))), Convert.ToInt64(SafeDec(existing("CountMovementID"))))
            Dim countUser As Long = If(countInputsChanged, CurrentUserNo(), Convert.ToInt64(SafeDec(existing("CountUser"))))
            Dim countDateValue As Object = If(countInputsChanged, CType(countDate.Date, Object), existing("CountDate"))
            Dim countTimeValue As Object = If(countInputsChanged, CType(countDate.TimeOfDay, Object), existing("CountTime"))
            ' A new line starts at revision 1. An existing line at revision 4 stays at 4 when the
            ' inputs are unchanged and becomes 5 when they changed.
            Dim countRevision As Long = If(existing Is Nothing, 1L, Convert.ToInt64(SafeDec(existing("CountRevision"))) + If(countInputsChanged, 1L, 0L))

            ' The variance is computed against the snapshot book quantity, while the roll-forward
            ' carries that count onto the current quantity in accountQty.
            Dim calculationAtCount As VelratoInventoryCountResult =
        VelratoInventoryCountCalculator.Calculate(bookKmia, request.PhysicalQty, unitFactor, itemCost)

            Dim rollForwardValues As VelratoItemJardRollForwardResult =
        VelratoInventoryCountCalculator.RollForward(
            bookKmia,
            calculationAtCount.PhysicalBaseQuantity,
            accountQty,
            itemCost)

            Dim itemFullName As String = Nothing
            If request.UpdateItemCard Then
                Dim fullNameRow As DataRow = Nothing
                If fullNameRowsByIndex(requestIndex) IsNot Nothing AndAlso fullNameRowsByIndex(requestIndex).Rows.Count > 0 Then
                    fullNameRow = fullNameRowsByIndex(requestIndex).Rows(0)
                End If

                ' The full name is built from the item category and the fetched field values, with
                ' the request's ItemAlwasf. It is Nothing for requests that do not update the
                ' card.
                itemFullName = BuildItemFullNameFromParts(SafeString(dtItem("ItemCategory")), fullNameFieldsByIndex(requestIndex), fullNameRow, request.ItemAlwasf)
            End If

            computedLines(requestIndex) = New JardComputedLine With {
                .ItemName = itemName,
                .ItemAlwasf = itemAlwasf,
                .ItemCost = itemCost,
                .UnitKmia = unitFactor,
                .SlahiaValue = slahiaValue,
                .LineId = lineId,
                .NowValue = countDate,
                .BookKmia = bookKmia,
                .LedgerAtCount = ledgerAtCount,
                .CountMovementId = countMovementId,
                .CountUser = countUser,
                .CountDate = countDateValue,
                .CountTime = countTimeValue,
                .CountRevision = countRevision,
                .Calculation = calculationAtCount,
                .RollForward = rollForwardValues,
                .ItemFullName = itemFullName}

            ' The unallocated-expiry warning is added only when the item is not expiry-tracked or
            ' an expiry date was given, and never for the "Uncounted" auto-fill mode.
            If unresolvedExpiryBalances(requestIndex) AndAlso (Not addSlahiaBalance OrElse slahiaValue IsNot DBNull.Value) AndAlso
               Not String.Equals(request.AutoFillMode, "Uncounted", StringComparison.OrdinalIgnoreCase) Then
                AddSaveWarning(warnings, request.ItemId, UnallocatedExpiryWarningText(SafeString(dtItem("ItemName")).Trim()))
            End If
        Next

        ' Apply all ItemName and ItemAlwasf updates in one single batched sql execution
        Dim setCardNamesSql As New System.Text.StringBuilder()
        Dim setCardNamesParams As New List(Of SqlClient.SqlParameter)()
        Dim setCardNamesStatementIndex As Integer = 0

        ' The line table's column list is loaded once and passed to every insert built below.
        Dim updateColumns = LoadColumns(con, tx, "TblItemJardMemoLine")

        For requestIndex As Integer = 0 To requests.Count - 1
            If autoSkip(requestIndex) Then Continue For
            ' Entries the compute loop skipped have no computed line and produce no statements.
            If computedLines(requestIndex) Is Nothing Then Continue For

            Dim request = requests(requestIndex)
            Dim dtItem As DataRow = itemRows(requestIndex)
            Dim computed = computedLines(requestIndex)
            If request.UpdateItemCard Then

                ' The card update leaves deleted items untouched through the Del filter.
                AppendBatchedStatement(setCardNamesSql, setCardNamesParams, setCardNamesStatementIndex, "
UPDATE dbo.TblItem
SET ItemName=@item_name,
    ItemAlwasf=@item_alwasf,
    ItemFullName=@item_full_name
WHERE ItemID=@item_id AND ISNULL(Del,0)<>1",
                New SqlClient.SqlParameter("@item_name", SqlDbType.NVarChar) With {.Value = computed.ItemName},
                New SqlClient.SqlParameter("@item_alwasf", SqlDbType.NVarChar) With {.Value = computed.ItemAlwasf},
                New SqlClient.SqlParameter("@item_full_name", SqlDbType.NVarChar) With {.Value = computed.ItemFullName},
                New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId})
                setCardNamesStatementIndex += 1
            End If

            If computed.LineId = 0 Then
                Dim insertSql As String = ""
                Dim insertParams() As SqlClient.SqlParameter = {}
                ' The insert statement and its parameters are generated from the line's value set
                ' and the loaded column list, then queued in the shared batch.
                BuildInsertParts("TblItemJardMemoLine",
                                 BuildLineInsertValues(header, request, dtItem, computed),
                                 "",
                                 updateColumns,
                                 insertSql,
                                 insertParams)
                AppendBatchedStatement(setCardNamesSql, setCardNamesParams, setCardNamesStatementIndex, insertSql, insertParams)
                setCardNamesStatementIndex += 1
            Else

                AppendBatchedStatement(setCardNamesSql, setCardNamesParams, setCardNamesStatementIndex, UpdateExistingLineSql, BuildUpdateLineParameters(header, request, dtItem, computed))
                setCardNamesStatementIndex += 1

            End If

            ' Manual saves then refresh every live line of this item in the session. For example,
            ' a cost of 2.5 with UnitKmia 12 gives a JardCost of 30, and BookKmia 10 with KmiaJard
            ' 7 gives an AljardQema of 7.5.
            If request.AutoFillMode Is Nothing Then
                Dim lastUserEditAt As DateTime = computed.NowValue
                AppendBatchedStatement(setCardNamesSql, setCardNamesParams, setCardNamesStatementIndex, "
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
                New SqlClient.SqlParameter("@item_name", SqlDbType.NVarChar) With {.Value = computed.ItemName},
                New SqlClient.SqlParameter("@item_alwasf", SqlDbType.NVarChar) With {.Value = computed.ItemAlwasf},
                New SqlClient.SqlParameter("@item_cost", SqlDbType.Decimal) With {.Precision = 21, .Scale = 6, .Value = computed.ItemCost},
                New SqlClient.SqlParameter("@edit_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
                New SqlClient.SqlParameter("@edit_date", SqlDbType.Date) With {.Value = lastUserEditAt.Date},
                New SqlClient.SqlParameter("@edit_time", SqlDbType.Time) With {.Value = lastUserEditAt.TimeOfDay},
                New SqlClient.SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID},
                New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemId})
                setCardNamesStatementIndex += 1
            End If
        Next

        ' For multi-line chunks, the line writes are run first as their own batch. The builder,
        ' parameters and statement index are then reset so the totals statement runs in a second
        ' batch.
        If includeTotals AndAlso requests.Count > 1 Then
            ExecuteBatchedNonQuery(con, tx, setCardNamesSql.ToString(), setCardNamesParams)
            setCardNamesSql.Clear()
            setCardNamesParams.Clear()
            setCardNamesStatementIndex = 0
        End If

        If includeTotals Then
            ' Update the session totals once at the end of the batch
            AppendBatchedStatement(setCardNamesSql, setCardNamesParams, setCardNamesStatementIndex, "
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
WHERE s.JardSessionID=@session_id", New SqlClient.SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
            setCardNamesStatementIndex += 1
        End If

        ' Runs whatever is queued: all line writes and totals for a single-line chunk, only the
        ' totals after the split, or only the line writes when totals are not requested.
        ExecuteBatchedNonQuery(con, tx, setCardNamesSql.ToString(), setCardNamesParams)

        Dim savedCount As Integer = 0
        ' Counts only requests that produced a computed line and were never flagged for skipping,
        ' so filtered auto-fill requests are not counted.
        For requestIndex As Integer = 0 To requests.Count - 1
            If Not autoSkip(requestIndex) AndAlso computedLines(requestIndex) IsNot Nothing Then savedCount += 1
        Next
        Return savedCount
    End Function

End Class
