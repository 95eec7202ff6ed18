' Builds and saves inventory-count adjustment records. For a single count line it produces a
' one-row TblFatoraHaraka template filled with column defaults and count values. It writes
' movement rows either one at a time or in batches, and it writes a journal header in TblQaidNo
' with paired TblQaid rows, which it then links to the TblFatora document. It also records each
' item's previous cost before updating the item's cost. Every method runs on the caller's
' connection and transaction, so the HOLDLOCK and UPDLOCK hints keep rows locked until the caller
' ends that transaction. InsertInventoryQaid expects saveResult.FatoraID to already identify the
' saved document.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Returns a DataTable with the TblFatoraHaraka schema and one row. The row is first filled
    ''' from the table's own default constraints and then overwritten with values from the count
    ''' line, while quantities and totals stay zero.
    ''' </summary>
    Friend Shared Function BuildZeroCountMovementTemplate(
        con As SqlConnection,
        tx As SqlTransaction,
        jardSessionLineId As Long
    ) As DataTable
        ' A zero or negative id is rejected before any query runs.
        If jardSessionLineId <= 0 Then Throw New InvalidOperationException("سطر الجرد المطلوب غير محدد.")
        ' HOLDLOCK on both the line and its memo header keeps them stable for the rest of the
        ' transaction. The inner join supplies sheet, cost-tree and currency ids from the memo
        ' header.
        Dim lineTable = ExecuteDataTable(
            con,
            tx,
            "
SELECT l.*, m.SheetID AS MemoSheetID, m.TreeCostID AS MemoTreeCostID, m.ProofCurrID AS MemoProofCurrID
FROM dbo.TblItemJardMemoLine l WITH (HOLDLOCK)
INNER JOIN dbo.TblItemJardMemo m WITH (HOLDLOCK) ON m.JardSessionID=l.SessionID
WHERE l.JardSessionLineID=@line",
            New SqlParameter("@line", SqlDbType.BigInt) With {.Value = jardSessionLineId})
        ' Both no match and more than one match throw. Because of the inner join, a line whose
        ' memo header is missing also gives zero rows.
        If lineTable.Rows.Count <> 1 Then Throw New InvalidOperationException("سطر الجرد المطلوب غير موجود أو غير فريد.")

        Dim count = lineTable.Rows(0)
        ' TOP(0) fetches only the column structure, including the AutoIncrement flags checked
        ' further down, and no data.
        Dim template = ExecuteDataTable(
            con,
            tx,
            "SELECT TOP(0) * FROM dbo.TblFatoraHaraka")
        Dim row As DataRow = template.NewRow()
        ' Reads each default-constraint expression for the table, leaving out identity and
        ' computed columns, which cannot take a written value.
        Dim defaults = ExecuteDataTable(
            con,
            tx,
            "
SELECT c.name AS ColumnName, dc.definition AS Definition
FROM sys.default_constraints dc
INNER JOIN sys.columns c ON c.object_id=dc.parent_object_id AND c.column_id=dc.parent_column_id
WHERE dc.parent_object_id=OBJECT_ID(N'dbo.TblFatoraHaraka') AND c.is_identity=0 AND c.is_computed=0")
        ' Each default expression is run as its own SELECT in the same transaction, so it becomes
        ' a concrete value. Defaults for columns missing from the template are skipped, and a null
        ' or DBNull result leaves the column untouched.
        For Each defaultRow As DataRow In defaults.Rows
            Dim columnName = Convert.ToString(defaultRow("ColumnName"), CultureInfo.InvariantCulture)
            If template.Columns.Contains(columnName) Then
                Dim defaultValue As Object
                Using cmd = New SqlCommand($"SELECT {Convert.ToString(defaultRow("Definition"), CultureInfo.InvariantCulture)}", con, tx)
                    defaultValue = cmd.ExecuteScalar()
                End Using
                If defaultValue IsNot Nothing AndAlso defaultValue IsNot DBNull.Value Then
                    row(columnName) = defaultValue
                End If
            End If
        Next

        Dim physicalKmia = SafeDec(count("PhysicalKmia"))
        Dim unitKmia = SafeDec(count("UnitKmia"))
        ' A zero or negative unit factor becomes 1 before it reaches the calculator or the
        ' UnitKmia column. For example, a stored 0 is written as 1.
        If unitKmia <= 0D Then unitKmia = 1D
        ' The calculation is used here only for the cost fields and the raw physical base
        ' quantity. All moved quantities and sums are forced to 0 below.
        Dim calc = VelratoInventoryCountCalculator.Calculate(
            SafeDec(count("BookKmia")),
            physicalKmia,
            unitKmia,
            SafeDec(count("ItemCost")))
        ' These values override the evaluated defaults. FatoraID is 0 and every movement quantity
        ' and total is 0, so only KmiaJard carries the rolled physical quantity. CountDate and
        ' SlahiaDate lose their time part, and DBNull is passed through unchanged.
        For Each pair In New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", 0L},
            {"DocumentType", SafeDec(count("MemoSheetID"))},
            {"TreeCostID", SafeDec(count("MemoTreeCostID"))},
            {"ItemID", SafeDec(count("ItemID"))},
            {"ItemName", SafeString(count("ItemName"))},
            {"UnitID", SafeDec(count("UnitID"))},
            {"UnitKmia", unitKmia},
            {"FatoraKmia", 0D},
            {"Kmia", 0D},
            {"KmiaJard", SafeDec(count("RolledPhysicalKmia"))},
            {"KmiaShra", 0D},
            {"KmiaPay", 0D},
            {"CurrSar", calc.SelectedUnitCost},
            {"Sar", calc.SelectedUnitCost},
            {"Sum", 0D},
            {"ItemCost", calc.BaseItemCost},
            {"InventoryCostTotal", 0D},
            {"Note", SafeString(count("KmiaType"))},
            {"RecNote", SafeString(count("Note"))},
            {"CurrID", SafeDec(count("MemoProofCurrID"))},
            {"CurrSarf", 1D},
            {"StoreID", SafeDec(count("StoreID"))},
            {"HideRow", 0},
            {"IsEntajRow", 0},
            {"JardCalcVersion", 3},
            {"JardSourceLineID", jardSessionLineId},
            {"JardBookKmiaAtCount", SafeDec(count("BookKmia"))},
            {"JardRawCountKmia", calc.PhysicalBaseQuantity},
            {"JardMovementAfterCount", SafeDec(count("MovementAfterCount"))},
            {"JardCountDate", If(count("CountDate") Is DBNull.Value, CType(DBNull.Value, Object), CDate(count("CountDate")).Date)},
            {"JardCountTime", If(count("CountTime") Is DBNull.Value, CType(DBNull.Value, Object), count("CountTime"))},
            {"SlahiaDate", If(count("SlahiaDate") Is DBNull.Value, CType(DBNull.Value, Object), CDate(count("SlahiaDate")).Date)}
        }
            ' Keys with no matching column are ignored, and auto-increment columns are never
            ' assigned, so the same dictionary works even if the table lacks some of these
            ' columns.
            If template.Columns.Contains(pair.Key) AndAlso Not template.Columns(pair.Key).AutoIncrement Then row(pair.Key) = pair.Value
        Next
        template.Rows.Add(row)
        Return template
    End Function

    ''' <summary>
    ''' Counts TblTree rows with the given id that are not flagged as deleted. A null Del is treated
    ''' as 0, so such a row counts as present.
    ''' </summary>
    Private Shared Function TreeAccountExists(con As SqlConnection, tx As SqlTransaction, treeId As Long) As Boolean
        Using cmd = New SqlCommand("SELECT COUNT(1) FROM dbo.TblTree WITH (NOLOCK) WHERE TreeID=@tree_id AND ISNULL(Del,0)<>1", con, tx)
            cmd.Parameters.Add(New SqlParameter("@tree_id", SqlDbType.BigInt) With {.Value = treeId})
            Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) > 0
        End Using
    End Function

    ''' <summary>
    ''' Single-statement insert path. It uses the same value builder as the batched path, so both
    ''' paths write identical column values for a line.
    ''' </summary>
    Private Shared Sub InsertInventoryLine(
        con As SqlConnection,
        tx As SqlTransaction,
        header As JardSessionHeader,
        saveResult As SilaItemJardMemoSaveResult,
        line As DataRow,
        currId As Integer
    )
        InsertRow(con, tx, "TblFatoraHaraka", BuildInventoryLineValues(header, saveResult, line, currId), "")
    End Sub

    ''' <summary>
    ''' Inserts movement rows in groups of 25 statements per round trip. For example, 60 lines give
    ''' batches of 25, 25 and 10. An empty table sends nothing.
    ''' </summary>
    Private Shared Sub InsertInventoryLinesBatched(
        con As SqlConnection,
        tx As SqlTransaction,
        header As JardSessionHeader,
        saveResult As SilaItemJardMemoSaveResult,
        lines As DataTable,
        currId As Integer
    )
        ' The column list is loaded once and shared by every batch rather than reread for each
        ' row.
        Dim columns = LoadColumns(con, tx, "TblFatoraHaraka")
        For offset = 0 To lines.Rows.Count - 1 Step 25
            Dim rowsCount = Math.Min(25, lines.Rows.Count - offset)
            Dim batch As New Text.StringBuilder()
            Dim parameters As New List(Of SqlParameter)()
            For index = 0 To rowsCount - 1
                Dim sql = ""
                Dim rowParameters() As SqlParameter = New SqlParameter() {}
                ' BuildInsertParts fills sql and rowParameters for the row at the absolute
                ' position offset + index. The statement index passed on starts again at 0 in each
                ' batch, because each batch is executed as a separate command.
                BuildInsertParts(
                    "TblFatoraHaraka",
                    BuildInventoryLineValues(header, saveResult, lines.Rows(offset + index), currId),
                    "",
                    columns,
                    sql,
                    rowParameters)
                AppendBatchedStatement(batch, parameters, index, sql, rowParameters)
            Next
            ExecuteBatchedNonQuery(con, tx, batch.ToString(), parameters)
        Next
    End Sub

    ''' <summary>
    ''' Maps one count line to TblFatoraHaraka values. The document, sheet, cost-tree and store ids
    ''' come from the saved header instead of the line.
    ''' </summary>
    Private Shared Function BuildInventoryLineValues(
        header As JardSessionHeader,
        saveResult As SilaItemJardMemoSaveResult,
        line As DataRow,
        currId As Integer
    ) As IDictionary(Of String, Object)
        Dim calc = VelratoInventoryCountCalculator.Calculate(
            SafeDec(line("BookKmia")),
            SafeDec(line("PhysicalKmia")),
            SafeDec(line("UnitKmia")),
            SafeDec(line("ItemCost")))
        Dim rolledPhysical = SafeDec(line("RolledPhysicalKmia"))
        ' The sign of the difference decides the side. Take a difference of -3 with no surplus:
        ' Kmia is 3, KmiaShra is 0 and KmiaPay is 3. A surplus of 3 instead puts the 3 in
        ' KmiaShra. A zero difference leaves all three at 0.
        Dim isSurplus = calc.SurplusQuantity > 0D
        Dim movementQuantity = Math.Abs(calc.DifferenceBaseQuantity)
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", saveResult.FatoraID},
            {"DocumentType", header.SheetID},
            {"TreeCostID", header.TreeCostID},
            {"ItemID", SafeDec(line("ItemID"))},
            {"ItemName", SafeString(line("ItemName"))},
            {"UnitID", SafeDec(line("UnitID"))},
            {"UnitKmia", SafeDec(line("UnitKmia"))},
            {"FatoraKmia", calc.AdjustmentUnitQuantity},
            {"Kmia", movementQuantity},
            {"KmiaJard", rolledPhysical},
            {"KmiaShra", If(isSurplus, movementQuantity, 0D)},
            {"KmiaPay", If(isSurplus, 0D, movementQuantity)},
            {"CurrSar", calc.SelectedUnitCost},
            {"Sar", calc.SelectedUnitCost},
            {"Sum", calc.AdjustmentValue},
            {"ItemCost", calc.BaseItemCost},
            {"Note", SafeString(line("KmiaType"))},
            {"RecNote", SafeString(line("Note"))},
            {"CurrID", currId},
            {"CurrSarf", 1D},
            {"StoreID", header.StoreID},
            {"HideRow", 0},
            {"IsEntajRow", 0},
            {"JardCalcVersion", 3},
            {"JardSourceLineID", SafeDec(line("JardSessionLineID"))},
            {"JardBookKmiaAtCount", SafeDec(line("BookKmia"))},
            {"JardRawCountKmia", calc.PhysicalBaseQuantity},
            {"JardMovementAfterCount", SafeDec(line("MovementAfterCount"))},
            {"JardCountDate", If(line("CountDate") Is DBNull.Value, CType(DBNull.Value, Object), CDate(line("CountDate")).Date)},
            {"JardCountTime", If(line("CountTime") Is DBNull.Value, CType(DBNull.Value, Object), line("CountTime"))},
            {"SlahiaDate", If(line("SlahiaDate") Is DBNull.Value, CType(DBNull.Value, Object), CDate(line("SlahiaDate")).Date)}
        }
    End Function


    ''' <summary>
    ''' Creates the journal for a saved count document and returns the new QaidID. Both accounts are
    ''' resolved first, so a missing account throws before anything is inserted.
    ''' </summary>
    Private Shared Function InsertInventoryQaid(con As SqlConnection, tx As SqlTransaction, header As JardSessionHeader, saveResult As SilaItemJardMemoSaveResult, lines As DataTable, currId As Integer, nowValue As DateTime) As Long
        Dim adjustmentTree = ResolveAdjustmentAccountId(con, tx, header)
        If adjustmentTree <= 0 Then Throw New Exception("حساب عجز وفائض المخزون غير مضبوط في إعدادات الدفتر أو دليل الحسابات.")
        Dim storeTree = LoadStoreTreeId(con, tx, CInt(header.StoreID))
        If storeTree <= 0 Then Throw New Exception("حساب المخزن غير مضبوط في بطاقة المخزن.")
        ' A blank or whitespace-only sheet name is replaced by a fixed label. The document number
        ' is then appended in invariant format.
        Dim qaidNote = If(header.SheetName.Trim() = "", "مذكرة جرد", header.SheetName) & " رقم: " & saveResult.FatoraID.ToString(CultureInfo.InvariantCulture)
        ' InsertRow returns the generated QaidID, which is converted through SafeDec to Long. All
        ' dates use the date part of nowValue, and the time is stored as invariant HH:mm:ss text.
        Dim qaidId = CLng(SafeDec(InsertRow(con, tx, "TblQaidNo", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DocumentNo", If(saveResult.DocumentNo, "")},
            {"DocumentType", header.SheetID},
            {"DocumentID", saveResult.FatoraID},
            {"DocumentDate", nowValue.Date},
            {"QaidDate", nowValue.Date},
            {"QaidNote", qaidNote},
            {"ShiftID", header.ShiftID},
            {"SaveDate", nowValue.Date},
            {"SaveTime", nowValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
            {"SaveUser", CurrentUserNo()},
            {"DocumentWait", 0},
            {"Del", 0},
            {"QaidDon", 0}
        }, "QaidID")))
        Dim totalM As Decimal = 0D, totalD As Decimal = 0D
        Dim qaidColumns = LoadColumns(con, tx, "TblQaid")
        ' Only lines whose AljardQema is greater than 0 take part. Lines with a zero or negative
        ' value produce no journal rows.
        Dim payableRows As New List(Of Integer)()
        For index = 0 To lines.Rows.Count - 1
            If SafeDec(lines.Rows(index)("AljardQema")) > 0D Then payableRows.Add(index)
        Next
        ' Handles 12 lines per batch. Each line writes up to two statements, so a batch holds at
        ' most 24. The statement index starts again at 0 in each batch.
        For offset = 0 To payableRows.Count - 1 Step 12
            Dim rowsCount = Math.Min(12, payableRows.Count - offset)
            Dim batch As New Text.StringBuilder()
            Dim parameters As New List(Of SqlParameter)()
            Dim index = 0
            For rowIndex = 0 To rowsCount - 1
                Dim line = lines.Rows(payableRows(offset + rowIndex))
                Dim amount = SafeDec(line("AljardQema"))
                Dim qaidNoteText = SafeString(line("KmiaType"))
                If SafeString(line("ItemName")).Trim() <> "" Then qaidNoteText &= " - " & SafeString(line("ItemName"))
                ' When FilterAjez is positive, the adjustment account gets the amount in ma and
                ' the store account gets it in da. When FilterZyada is positive, the roles are
                ' reversed. If both are positive, only the FilterAjez branch runs. If neither is,
                ' the line adds nothing. For example, a deficit of 150 writes adjustment ma 150
                ' and store da 150, and raises both totals by 150.
                If SafeDec(line(FilterAjez)) > 0D Then
                    AppendQaidRowStatement(batch, parameters, index, qaidColumns, qaidId, header.SheetID, saveResult.FatoraID, adjustmentTree, header.TreeCostID, amount, 0D, currId, qaidNoteText) : index += 1
                    AppendQaidRowStatement(batch, parameters, index, qaidColumns, qaidId, header.SheetID, saveResult.FatoraID, storeTree, header.TreeCostID, 0D, amount, currId, qaidNoteText) : index += 1
                    totalM += amount : totalD += amount
                ElseIf SafeDec(line(FilterZyada)) > 0D Then
                    AppendQaidRowStatement(batch, parameters, index, qaidColumns, qaidId, header.SheetID, saveResult.FatoraID, storeTree, header.TreeCostID, amount, 0D, currId, qaidNoteText) : index += 1
                    AppendQaidRowStatement(batch, parameters, index, qaidColumns, qaidId, header.SheetID, saveResult.FatoraID, adjustmentTree, header.TreeCostID, 0D, amount, currId, qaidNoteText) : index += 1
                    totalM += amount : totalD += amount
                End If
            Next
            ExecuteBatchedNonQuery(con, tx, batch.ToString(), parameters)
        Next
        ' Each written line adds equally to both totals. In practice this check stops a journal
        ' with no rows, which happens when every line was skipped. It also allows a difference of
        ' up to 0.01.
        If Math.Abs(totalM - totalD) > 0.01D OrElse totalM <= 0D Then Throw New Exception("قيد الجرد غير متوازن، تم إلغاء الاعتماد.")
        ' Links the journal to the document by FatoraID and DocumentType together, so a document
        ' id shared by another sheet type is not changed.
        ExecuteNonQuery(con, tx, "UPDATE dbo.TblFatora SET QaidID=@qaid_id WHERE FatoraID=@fatora_id AND DocumentType=@document_type",
                        New SqlParameter("@qaid_id", SqlDbType.BigInt) With {.Value = qaidId},
                        New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = saveResult.FatoraID},
                        New SqlParameter("@document_type", SqlDbType.BigInt) With {.Value = header.SheetID})
        Return qaidId
    End Function

    ''' <summary>
    ''' Adds one TblQaid insert to a batch. Currma and Currda repeat ma and da with CurrSarf fixed
    ''' at 1. The column values must stay in step with InsertInventoryQaidRow.
    ''' </summary>
    Private Shared Sub AppendQaidRowStatement(batch As Text.StringBuilder, parameters As List(Of SqlParameter), index As Integer, qaidColumns As HashSet(Of String), qaidId As Long, documentType As Long, documentId As Long, treeId As Long, treeCostId As Long, ma As Decimal, da As Decimal, currId As Integer, note As String)
        Dim sql = ""
        Dim parameterValues() As SqlParameter = New SqlParameter() {}
        BuildInsertParts("TblQaid", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"QaidID", qaidId}, {"DocumentType", documentType}, {"DocumentID", documentId}, {"TreeID", treeId}, {"TreeCostID", treeCostId},
            {"GarmetraAmalID", 0}, {"GarmetraAmalHarakaType", 0}, {"Currma", ma}, {"Currda", da}, {"ma", ma}, {"da", da},
            {"DocumentWait", 0}, {"Note", note}, {"RecNote", note}, {"CurrID", currId}, {"CurrSarf", 1D}, {"Del", 0}
        }, "", qaidColumns, sql, parameterValues)
        AppendBatchedStatement(batch, parameters, index, sql, parameterValues)
    End Sub


    ''' <summary>
    ''' Single-row TblQaid insert with the same column values as AppendQaidRowStatement.
    ''' </summary>
    Private Shared Sub InsertInventoryQaidRow(con As SqlConnection, tx As SqlTransaction, qaidId As Long, documentType As Long, documentId As Long, treeId As Long, treeCostId As Long, ma As Decimal, da As Decimal, currId As Integer, note As String)
        InsertRow(con, tx, "TblQaid", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"QaidID", qaidId},
            {"DocumentType", documentType},
            {"DocumentID", documentId},
            {"TreeID", treeId},
            {"TreeCostID", treeCostId},
            {"GarmetraAmalID", 0},
            {"GarmetraAmalHarakaType", 0},
            {"Currma", ma},
            {"Currda", da},
            {"ma", ma},
            {"da", da},
            {"DocumentWait", 0},
            {"Note", note},
            {"RecNote", note},
            {"CurrID", currId},
            {"CurrSarf", 1D},
            {"Del", 0}
        }, "")
    End Sub

    ''' <summary>
    ''' Settles one cost per item, records each item's old cost on the session lines, and then
    ''' writes the new cost to TblItem.
    ''' </summary>
    Private Shared Sub UpdateApprovedItemCosts(con As SqlConnection, tx As SqlTransaction, lines As DataTable)
        Dim finalCosts As New Dictionary(Of Long, Decimal)()
        ' Costs are rounded with RoundUnitCost before they are compared. Lines with an item id of
        ' 0 or less are skipped. Two lines of the same item whose costs differ by more than
        ' 0.0000005 throw before any write. For example, 12.500000 against 12.500001 differs by
        ' 0.000001 and throws.
        For Each line As DataRow In lines.Rows
            Dim itemId = Convert.ToInt64(SafeDec(line("ItemID")))
            Dim itemCost = VelratoInventoryCountCalculator.RoundUnitCost(SafeDec(line("ItemCost")))
            If itemId <= 0 Then Continue For
            If finalCosts.ContainsKey(itemId) AndAlso Math.Abs(finalCosts(itemId) - itemCost) > 0.0000005D Then Throw New Exception("تكلفة الصنف غير موحدة بين سطور الصلاحيات. أعد حفظ السطر ثم حاول الاعتماد.")
            finalCosts(itemId) = itemCost
        Next
        ' lines must hold at least one row. The SessionID of the first row is used for every
        ' PreviousItemCost update.
        Dim sessionId = Convert.ToInt64(SafeDec(lines.Rows(0)("SessionID")))
        Dim itemIds As New List(Of Long)(finalCosts.Keys)
        ' Handles 25 items per batch. The UPDLOCK,HOLDLOCK reads lock each item row, so its cost
        ' cannot change between the read and the update that follows in the same transaction.
        For offset = 0 To itemIds.Count - 1 Step 25
            Dim rowsCount = Math.Min(25, itemIds.Count - offset)
            Dim costBatch As New Text.StringBuilder()
            Dim costParameters As New List(Of SqlParameter)()
            For index = 0 To rowsCount - 1
                AppendBatchedStatement(
                    costBatch,
                    costParameters,
                    index,
                    "SELECT TOP(1) ISNULL(ItemCost,0) FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND ISNULL(Del,0)<>1",
                    New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemIds(offset + index)})
            Next
            Dim costs = ExecuteBatchedTables(con, tx, costBatch.ToString(), costParameters)
            Dim updateBatch As New Text.StringBuilder()
            Dim updateParameters As New List(Of SqlParameter)()
            Dim updateIndex = 0
            For index = 0 To rowsCount - 1
                Dim itemId = itemIds(offset + index)
                ' The old cost is rounded the same way as the new one, and it is stored on every
                ' non-deleted session line of that item before the item is updated.
                Dim previousCost = VelratoInventoryCountCalculator.RoundUnitCost(SafeDec(BatchedScalar(costs, index)))
                AppendBatchedStatement(
                    updateBatch,
                    updateParameters,
                    updateIndex,
                    "UPDATE dbo.TblItemJardMemoLine SET PreviousItemCost=@previous_cost WHERE SessionID=@session_id AND ItemID=@item_id AND ISNULL(Del,0)<>1",
                    New SqlParameter("@previous_cost", SqlDbType.Decimal) With {.Precision = 21, .Scale = 6, .Value = previousCost},
                    New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
                    New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
                updateIndex += 1
                ' The @item_cost>0 guard leaves ItemCost unchanged when the final cost is 0 or
                ' negative, while PreviousItemCost is still written. With two statements per item,
                ' a batch of 25 items sends 50 statements.
                AppendBatchedStatement(
                    updateBatch,
                    updateParameters,
                    updateIndex,
                    "UPDATE dbo.TblItem SET ItemCost=@item_cost WHERE @item_cost>0 AND ItemID=@item_id AND ISNULL(Del,0)<>1",
                    New SqlParameter("@item_cost", SqlDbType.Decimal) With {.Precision = 21, .Scale = 6, .Value = finalCosts(itemId)},
                    New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
                updateIndex += 1
            Next
            ExecuteBatchedNonQuery(con, tx, updateBatch.ToString(), updateParameters)
        Next
    End Sub


End Class
