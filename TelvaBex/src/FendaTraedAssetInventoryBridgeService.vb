' Moves quantities between store stock and fixed-asset records. ConvertInventoryItemToAsset takes
' units out of a store to create a new asset, and TransferAssetToInventory books an existing asset
' back into a store at its carrying value. Both public entry points re-enter themselves through
' FendaTraedAssetUnitOfWork.RunPost when no unit of work is active, so later queries, inserts and
' journal posts share one connection and transaction. Each path writes a stock document with
' CreateStockDocument, posts a journal with PostJournal, records an asset movement, then adds a
' TblFixedAssetLink row tying the asset to the stock document and the journal. Helper failures
' come back as non-empty message strings, and the first one ends the path.
Imports System.Data.SqlClient
Imports System.Globalization

Public Module FendaTraedAssetInventoryBridgeService

    ''' <summary>
    ''' Picks the lowest SheetID among non-deleted sheets of the given document type that have a
    ''' numbering table name, narrowed further by AllowedBookFilter; returns Nothing when none
    ''' qualify so the caller can report a missing book.
    ''' </summary>
    Private Function ResolveFatoraSheet(documentTypeNumber As Integer) As DataRow
        Dim dt = FendaTraedAssetUnitOfWork.Query("SELECT TOP(1) SheetID, SheetName, TblNoName, FatoraCurrID, FatoraTreeCostID, FatoraStoreID " _
                                                & "FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=" & documentTypeNumber & " AND ISNULL(TblNoName,'')<>'' " _
                                                & FendaTraedAssetPostingService.AllowedBookFilter("SheetID") _
                                                & "ORDER BY SheetID")
        Return If(dt Is Nothing OrElse dt.Rows.Count = 0, Nothing, dt.Rows(0))
    End Function

    ''' <summary>
    ''' Creates the sheet's numbering table on first use, with a bigint identity column and a
    ''' SaveUser column, and leaves an existing table untouched. Returns Execute's message string,
    ''' which is empty on success, or a message of its own when the sheet has no table name.
    ''' </summary>
    Private Function EnsureFatoraNoTable(tableName As String, idColumn As String) As String
        If String.IsNullOrWhiteSpace(tableName) Then Return "لا يوجد جدول تسلسل للمستند المخزني."
        ' Closing brackets are doubled so the names stay inside [ ] identifiers, while the
        ' OBJECT_ID argument doubles single quotes instead because it is a string literal.
        Dim safeTableName = tableName.Replace("]", "]]")
        Dim safeIdColumn = idColumn.Replace("]", "]]")
        Return FendaTraedAssetUnitOfWork.Execute("IF OBJECT_ID(N'dbo." & tableName.Replace("'", "''") & "', N'U') IS NULL" & vbCrLf _
                                                & "CREATE TABLE [dbo].[" & safeTableName & "](" & vbCrLf _
                                                & "    [" & safeIdColumn & "] [bigint] IDENTITY(1,1) NOT NULL," & vbCrLf _
                                                & "    [SaveUser] [bigint] NULL," & vbCrLf _
                                                & "    CONSTRAINT [PK_" & safeTableName & "] PRIMARY KEY CLUSTERED ([" & safeIdColumn & "] ASC)" & vbCrLf _
                                                & ")")
    End Function

    ''' <summary>
    ''' Reads the item with its default unit under UPDLOCK and HOLDLOCK, so both rows stay locked
    ''' until the transaction ends. Only non-deleted items without ItemStopHaraka, with ItemType
    ''' other than 1, and with ItemHasSlahia and ItemHasSerialNumber both zero qualify.
    ''' </summary>
    Private Function GetItemInfo(itemId As Long) As DataRow
        Dim dt = FendaTraedAssetUnitOfWork.Query("SELECT i.ItemID,i.ItemName,ISNULL(i.ItemCost,0) ItemCost,u.UnitID,u.UnitKmia,u.UnitName " _
                                                & "FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblUnity u WITH(UPDLOCK,HOLDLOCK) ON i.ItemID=u.ItemID AND u.UnitDefult=1 " _
                                                & "WHERE i.ItemID=" & itemId & " AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopHaraka,0)<>1 AND i.ItemType<>1 " _
                                                & "AND ISNULL(i.ItemHasSlahia,0)=0 AND ISNULL(i.ItemHasSerialNumber,0)=0")
        ' Requires exactly one default unit row with UnitKmia equal to 1, so the quantity written
        ' to FatoraKmia and Kmia in the detail line is the same figure. An unsuitable item throws
        ' rather than returning Nothing.
        If dt.Rows.Count <> 1 OrElse FendaTraedAssetService.ToDecimalSafe(dt.Rows(0)("UnitKmia")) <> 1D Then
            Throw New InvalidOperationException("يلزم صنف مخزني فعال بوحدة افتراضية واحدة ومعاملها 1. الأصناف المتتبعة بالصلاحية أو التسلسل تحتاج مستندًا يتضمن بيانات التتبع.")
        End If
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Runs three checks and throws on failure: the legacy permission must allow execution, the
    ''' store must exist, and a user bound to one store may use only that store.
    ''' </summary>
    Private Sub RequireBridgeAccess(storeId As Long)
        If Not SilaPermissionEvaluator.EvaluateLegacyPermission("BarFixedAssetInventoryTransfer", False).ExecuteAllowed Then
            Throw New UnauthorizedAccessException("ليس لديك صلاحية تحويل الأصول والمخزون.")
        End If
        If storeId <= 0 OrElse Not FendaTraedAssetUnitOfWork.Exists("SELECT 1 FROM dbo.TblStore WHERE StoreID=" & storeId) Then
            Throw New InvalidOperationException("المخزن غير موجود.")
        End If
        ' The store restriction applies only when the user row has both columns. For example, a
        ' user with StoreID 3 and ChangeStore 0 asking for store 5 is refused, but ChangeStore 1
        ' lets the request through.
        If UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("StoreID") AndAlso UserDr.Table.Columns.Contains("ChangeStore") Then
            Dim userStore = FendaTraedAssetService.ToLong(UserDr("StoreID"))
            If userStore > 0 AndAlso FendaTraedAssetService.ToLong(UserDr("ChangeStore")) = 0 AndAlso userStore <> storeId Then
                Throw New UnauthorizedAccessException("المخزن خارج نطاق صلاحيات المستخدم.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a single-line stock document inside the current transaction and returns an empty
    ''' string on success or a message otherwise. fatoraId and sheetId are set for the caller, which
    ''' uses them in the movement and link rows. Access and item failures throw instead of returning
    ''' a message.
    ''' </summary>
    Private Function CreateStockDocument(documentTypeNumber As Integer, documentDate As Date, itemId As Long, storeId As Long,
                                         quantity As Decimal, unitCost As Decimal, note As String, ByRef fatoraId As Long,
                                         ByRef sheetId As Long, Optional exactAmount As Decimal? = Nothing) As String
        RequireBridgeAccess(storeId)
        Dim itemRow = GetItemInfo(itemId)
        Dim unitId = FendaTraedAssetService.ToLong(itemRow("UnitID"))
        Dim unitCoefficient = FendaTraedAssetService.ToDecimalSafe(itemRow("UnitKmia"))
        ' exactAmount lets the caller fix the total instead of using quantity times unit cost
        ' rounded to 3 places away from zero. For example, 3 × 1.2345 = 3.7035 becomes 3.704.
        Dim amount = If(exactAmount.HasValue, exactAmount.Value, Math.Round(quantity * unitCost, 3, MidpointRounding.AwayFromZero))
        If amount < 0 OrElse quantity <= 0 Then Return "قيمة أو كمية حركة الأصل غير صالحة."
        ' For type 15, the store balance is KmiaShra minus KmiaPay over non-deleted documents
        ' whose sheet does not stop movements, excluding sheet types 5, 13, 17 and 18. A null
        ' DocumentWait counts as waiting and is excluded. For example, 10 in and 4 out give 6, so
        ' a request for 7 is refused before anything is written.
        If documentTypeNumber = 15 AndAlso FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUnitOfWork.Value("SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) Balance " _
                                                                                        & "FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " _
                                                                                        & "JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType WHERE h.ItemID=" & itemId _
                                                                                        & " AND h.StoreID=" & storeId & " AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 " _
                                                                                        & "AND ISNULL(s.StopFatoraHaraka,0)<>1 AND s.DocumentType NOT IN(5,13,17,18)", "Balance")) < quantity Then
            Return "رصيد المخزن لا يكفي للتحويل إلى أصل."
        End If
        Dim sheet = ResolveFatoraSheet(documentTypeNumber)
        If sheet Is Nothing Then Return "لا يوجد دفتر مخزني مناسب لنوع الحركة رقم " & documentTypeNumber & "."
        sheetId = FendaTraedAssetService.ToLong(sheet("SheetID"))
        Dim tableName = Convert.ToString(sheet("TblNoName"))
        ' The numbering table must exist before the identity insert below draws the next FatoraID
        ' from it.
        Dim ensureNo = EnsureFatoraNoTable(tableName, "FatoraID")
        If ensureNo.Trim <> "" Then Return ensureNo
        Dim safeTableName = tableName.Replace("]", "]]")
        Dim saveUser = FendaTraedAssetService.ToLong(User)
        ' The document number is the identity value of a new row in the sheet's numbering table;
        ' that row stores only SaveUser. A result of zero is treated as failure.
        fatoraId = FendaTraedAssetUnitOfWork.InsertIdentity("INSERT INTO [dbo].[" & safeTableName & "](SaveUser) VALUES(@saveUser)", "FatoraID",
                                                           New SqlParameter("@saveUser", SqlDbType.BigInt) With {.Value = saveUser})
        If fatoraId = 0 Then Return "لم يتم إنشاء رقم للمستند المخزني."
        ' The document is written in the base currency at rate 1, so that currency must be set and
        ' must exist in TblCurrency.
        Dim currencyId = FendaTraedAssetService.ToLong(SysCurrID)
        If currencyId <= 0 Then Return "العملة الأساسية غير محددة."
        If Not FendaTraedAssetUnitOfWork.Exists("SELECT 1 FROM dbo.TblCurrency WHERE CurrID=" & currencyId) Then Return "العملة الأساسية غير موجودة."
        Dim treeCostId = FendaTraedAssetService.ToLong(sheet("FatoraTreeCostID"))
        If storeId = 0 Then storeId = FendaTraedAssetService.ToLong(sheet("FatoraStoreID"))
        ' SaveDate and SaveTime come from the current clock, while documentDate is the business
        ' date written as DocumentDate.
        Dim dateText = FendaTraedAssetService.SqlDate(Date.Today)
        Dim timeText = Date.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        ' DocumentType receives the sheet ID, which matches the balance query's join of TblSheet
        ' on SheetID = DocumentType. DocumentWait 0 keeps this document inside later balance
        ' totals. All four total columns carry the same amount because the currency rate is 1.
        Dim sql = "INSERT INTO TblFatora(FatoraID, DocumentType, TreeCostID, DocumentDate, DocumentWait, StoreID, SaveUser, SaveDate, SaveTime, " _
                  & "CurrID, CurrSarf, FatoraNote, Del, FatoraTotal,CurrFatoraTotal,FatoraAlsafy,CurrFatoraAlsafy) VALUES(" _
                  & fatoraId & ", " & sheetId & ", " & treeCostId & ", " & FendaTraedAssetService.SqlDate(documentDate) & ", 0, " & storeId & ", " & saveUser & ", " _
                  & dateText & ", '" & timeText & "', " & currencyId & ", 1, " & FendaTraedAssetService.SqlText(note) & ", 0," _
                  & amount.ToString(CultureInfo.InvariantCulture) & "," & amount.ToString(CultureInfo.InvariantCulture) & "," & amount.ToString(CultureInfo.InvariantCulture) & "," & amount.ToString(CultureInfo.InvariantCulture) & ")"
        Dim insertHeader = FendaTraedAssetUnitOfWork.Execute(sql)
        If insertHeader.Trim <> "" Then Return insertHeader
        Dim itemName = Convert.ToString(itemRow("ItemName"))
        Dim buyQty As Decimal = 0
        Dim sellQty As Decimal = 0
        ' Type 16 adds stock through KmiaShra, and every other type removes it through KmiaPay,
        ' which are the two columns the balance query nets.
        If documentTypeNumber = 16 Then buyQty = quantity Else sellQty = quantity
        ' Invariant culture keeps '.' as the decimal separator in the SQL text whatever the user's
        ' culture.
        Dim kmia = unitCoefficient.ToString(CultureInfo.InvariantCulture)
        Dim qty = quantity.ToString(CultureInfo.InvariantCulture)
        Dim buy = buyQty.ToString(CultureInfo.InvariantCulture)
        Dim sell = sellQty.ToString(CultureInfo.InvariantCulture)
        Dim cost = unitCost.ToString(CultureInfo.InvariantCulture)
        Dim totalText = amount.ToString(CultureInfo.InvariantCulture)
        ' Sar, CurrSar and ItemCost take the unit cost, while Sum takes the amount. With an exact
        ' amount the two can differ: a total of 10 over 3 units has a cost of 3.333 but a Sum of
        ' 10.
        Dim detailSql = "INSERT INTO TblFatoraHaraka(FatoraID, DocumentType, TreeCostID, ItemID, ItemName, UnitID, UnitKmia, FatoraKmia, Kmia, KmiaShra, KmiaPay, " _
                        & "CurrSar, Sar, Sum, ItemCost, CurrID, CurrSarf, StoreID, HideRow, Note) VALUES(" _
                        & fatoraId & ", " & sheetId & ", " & treeCostId & ", " & itemId & ", " & FendaTraedAssetService.SqlText(itemName) & ", " & unitId & ", " _
                        & kmia & ", " & qty & ", " & qty & ", " & buy & ", " & sell & ", " _
                        & cost & ", " & cost & ", " & totalText & ", " & cost & ", " & currencyId & ", 1, " & storeId & ", 0, " & FendaTraedAssetService.SqlText(note) & ")"
        Dim insertDetail = FendaTraedAssetUnitOfWork.Execute(detailSql)
        If insertDetail.Trim <> "" Then Return insertDetail
        ' The refresh receives the unit of work's connection and transaction so it runs against
        ' the rows just inserted.
        RefreshInventoryItemInTransaction(itemId, storeId, FendaTraedAssetUnitOfWork.Connection, FendaTraedAssetUnitOfWork.Transaction)
        Return ""
    End Function

    ''' <summary>
    ''' Converts a stock quantity into a new fixed asset. It writes an outgoing type 15 stock
    ''' document, debits the asset account and credits the inventory account, saves the asset, then
    ''' records the movement, OriginalCost and a link row.
    ''' </summary>
    Public Function ConvertInventoryItemToAsset(assetName As String, fixedAssetTypeId As Long, itemId As Long, storeId As Long,
                                                quantity As Decimal, unitCost As Decimal, acquisitionDate As Date,
                                                startActive As Boolean, assetTreeId As Long, accumDepTreeId As Long,
                                                depExpenseTreeId As Long, gainTreeId As Long, lossTreeId As Long,
                                                inventoryTreeId As Long, usefulLifeMonths As Integer, salvageValue As Decimal,
                                                Optional note As String = "") As FendaTraedAssetPostResult
        ' When no unit of work is active, the call re-enters itself through RunPost with the same
        ' arguments, so the code below runs only inside an active unit of work.
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            Return FendaTraedAssetUnitOfWork.RunPost(Function() ConvertInventoryItemToAsset(assetName, fixedAssetTypeId, itemId, storeId, quantity, unitCost,
                                                                                           acquisitionDate, startActive, assetTreeId, accumDepTreeId,
                                                                                           depExpenseTreeId, gainTreeId, lossTreeId, inventoryTreeId,
                                                                                           usefulLifeMonths, salvageValue, note))
        End If
        EnsureFixedAssetSchema(True)
        Dim result As New FendaTraedAssetPostResult With {.Success = False}
        If String.IsNullOrWhiteSpace(assetName) Then result.ErrorMessage = "الرجاء إدخال اسم الأصل." : Return result
        If itemId = 0 OrElse quantity <= 0 Then result.ErrorMessage = "الرجاء اختيار الصنف والكمية." : Return result
        If assetTreeId = 0 OrElse inventoryTreeId = 0 Then result.ErrorMessage = "حساب الأصل وحساب المخزون مطلوبان." : Return result
        ' A zero or negative unit cost falls back to the item's ItemCost. GetItemInfo throws for
        ' an unsuitable item here, before any row is written.
        If unitCost <= 0 Then
            Dim item = GetItemInfo(itemId)
            If item IsNot Nothing Then unitCost = FendaTraedAssetService.ToDecimalSafe(item("ItemCost"))
        End If
        If unitCost <= 0 Then result.ErrorMessage = "تكلفة الصنف غير محددة." : Return result
        ' Uses the same rounding as CreateStockDocument without exactAmount, so the stock document
        ' total and the journal amount agree.
        Dim amount = Math.Round(quantity * unitCost, 3, MidpointRounding.AwayFromZero)
        Dim stockFatoraId As Long = 0, stockSheetId As Long = 0
        Dim stockError = CreateStockDocument(15, acquisitionDate, itemId, storeId, quantity, unitCost, "تحويل صنف مخزني إلى أصل ثابت",
                                            stockFatoraId, stockSheetId)
        If stockError.Trim <> "" Then result.ErrorMessage = stockError : Return result
        ' The journal has two lines of equal amount: a debit to the asset account and a credit to
        ' the inventory account.
        result = PostJournal(New List(Of FendaTraedAssetJournalLine) From {
            New FendaTraedAssetJournalLine With {.TreeID = assetTreeId, .Debit = amount, .Credit = 0, .Note = "تحويل مخزون إلى أصل ثابت"},
            New FendaTraedAssetJournalLine With {.TreeID = inventoryTreeId, .Debit = 0, .Credit = amount, .Note = "تحويل مخزون إلى أصل ثابت"}},
            acquisitionDate, "تحويل صنف مخزني إلى أصل ثابت: " & assetName, 0, 0, True)
        If Not result.Success Then Return result
        Dim itemRow = GetItemInfo(itemId)
        Dim unitId = If(itemRow Is Nothing, 0L, FendaTraedAssetService.ToLong(itemRow("UnitID")))
        ' Starting active sets the active date to the acquisition date; otherwise the status is
        ' InStoreNotInUse with no active date.
        Dim status = If(startActive, "Active", "InStoreNotInUse")
        Dim activeDate As Date? = If(startActive, acquisitionDate, CType(Nothing, Date?))
        Dim assetId As Long = 0
        ' Called with ID 0 and an empty code. The saved asset's ID is expected back in assetId,
        ' and a zero there throws after any error message has been checked.
        Dim error1 = SaveAsset(0, "", assetName, fixedAssetTypeId, 0, status, acquisitionDate, activeDate,
                               usefulLifeMonths, salvageValue, 0, assetTreeId, accumDepTreeId, depExpenseTreeId,
                               gainTreeId, lossTreeId, inventoryTreeId, 0, storeId, "", itemId, unitId, note, assetId)
        If error1.Trim <> "" Then result.Success = False : result.ErrorMessage = error1 : Return result
        Dim userId = FendaTraedAssetService.ToLong(User)
        If assetId = 0 Then Throw New InvalidOperationException("لم يتم استرجاع رقم الأصل المحفوظ.")
        ' Records the acquisition movement with the journal's QaidID and document identifiers and
        ' the stock document's FatoraID and sheet.
        Dim error2 = AddMovement(assetId, "AcquireFromInventory", acquisitionDate, amount, 0, amount, 0, quantity,
                                 result.QaidID, stockFatoraId, stockSheetId, storeId, itemId, unitId, 0, True, note,
                                 result.DocumentType, result.DocumentID)
        If error2.Trim <> "" Then result.Success = False : result.ErrorMessage = error2 : Return result
        error2 = FendaTraedAssetUnitOfWork.Execute("UPDATE TblFixedAsset SET OriginalCost=" & amount.ToString(Globalization.CultureInfo.InvariantCulture) & " WHERE FixedAssetID=" & assetId)
        If error2.Trim <> "" Then result.Success = False : result.ErrorMessage = error2 : Return result
        Dim dateText = FendaTraedAssetService.SqlDate(Date.Today)
        Dim timeText = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' The link row uses MovementID 0, puts the stock FatoraID in both LinkIDNumber and
        ' FatoraID, and stores the sheet ID as DocumentType.
        error2 = FendaTraedAssetUnitOfWork.Execute("INSERT INTO TblFixedAssetLink(FixedAssetID, MovementID, LinkType, LinkTable, LinkIDNumber, QaidID, QaidDocumentType, QaidDocumentID, FatoraID, DocumentType, LinkNote, SaveUser, SaveDate, SaveTime, Del) VALUES(" _
        & assetId & ", 0, N'AcquireFromInventory', N'TblFatora', " & stockFatoraId & ", " & result.QaidID & ", " & result.DocumentType & ", " & result.DocumentID & ", " _
        & stockFatoraId & ", " & stockSheetId & ", " & FendaTraedAssetService.SqlText(note) & ", " & userId & ", " & dateText & ", '" & timeText & "', 0)")
        If error2.Trim <> "" Then result.Success = False : result.ErrorMessage = error2 : Return result
        Return result
    End Function

    ''' <summary>
    ''' Moves an existing asset into store stock at its carrying value. It writes an incoming type
    ''' 16 stock document, clears cost and accumulated depreciation from the asset accounts, then
    ''' records the movement and a link row.
    ''' </summary>
    Public Function TransferAssetToInventory(assetId As Long, itemId As Long, storeId As Long, quantity As Decimal,
                                             transferDate As Date, Optional note As String = "") As FendaTraedAssetPostResult
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            Return FendaTraedAssetUnitOfWork.RunPost(Function() TransferAssetToInventory(assetId, itemId, storeId, quantity, transferDate, note))
        End If
        EnsureFixedAssetSchema(True)
        Dim result As New FendaTraedAssetPostResult With {.Success = False}
        If assetId = 0 OrElse itemId = 0 OrElse quantity <= 0 Then result.ErrorMessage = "الرجاء اختيار الأصل والصنف والكمية." : Return result
        ' An asset with an unapproved movement, or one already transferred, sold or disposed, is
        ' rejected before anything is written.
        If HasUnapprovedMovement(assetId) Then result.ErrorMessage = "يوجد حركة غير معتمدة على الأصل." : Return result
        Dim row = GetAssetRow(assetId)
        If row Is Nothing Then result.ErrorMessage = "الأصل غير موجود." : Return result
        Dim status = Convert.ToString(row("AssetStatus"))
        If status = "TransferredToInventory" OrElse status = "Sold" OrElse status = "Disposed" Then
            result.ErrorMessage = "الأصل محول إلى المخزون أو مباع أو مستبعد مسبقاً." : Return result
        End If
        ' Carrying value is capitalized cost minus disposed cost minus accumulated depreciation,
        ' rounded to 3 places and floored at zero. For example, 1200 − 200 − 700 gives 300.
        Dim openingCost = FendaTraedAssetService.ToDecimalSafe(row("CapitalizedCost")) - FendaTraedAssetService.ToDecimalSafe(row("DisposedCost"))
        Dim accumulated = FendaTraedAssetService.ToDecimalSafe(row("AccumulatedDepreciation"))
        Dim carrying = Math.Round(openingCost - accumulated, 3)
        If carrying < 0 Then carrying = 0D
        Dim assetTreeId = FendaTraedAssetService.ToLong(row("AssetTreeID"))
        Dim accumDepTreeId = FendaTraedAssetService.ToLong(row("AccumDepTreeID"))
        Dim inventoryTreeId = FendaTraedAssetService.ToLong(row("InventoryTreeID"))
        Dim treeCostId = FendaTraedAssetService.ToLong(row("TreeCostID"))
        If assetTreeId = 0 OrElse accumDepTreeId = 0 OrElse inventoryTreeId = 0 Then
            result.ErrorMessage = "حسابات الأصل/مجمع الإهلاك/المخزون غير مكتملة." : Return result
        End If
        ' The unit cost is the carrying value per unit, rounded to 3 places. For example, 300 over
        ' 7 units gives 42.857.
        Dim unitCost As Decimal = If(quantity = 0, carrying, Math.Round(carrying / quantity, 3))
        Dim stockFatoraId As Long = 0, stockSheetId As Long = 0
        ' Passing carrying as exactAmount makes the document total 300 rather than 42.857 × 7 =
        ' 299.999. A carrying value of zero still passes, because only negative amounts are
        ' refused.
        Dim stockError = CreateStockDocument(16, transferDate, itemId, storeId, quantity, unitCost, "تحويل أصل ثابت إلى مخزون للبيع",
                                            stockFatoraId, stockSheetId, carrying)
        If stockError.Trim <> "" Then result.ErrorMessage = stockError : Return result
        ' Debits inventory by the carrying value and accumulated depreciation by its balance, and
        ' credits the asset account with the opening cost. Either debit is skipped when it is
        ' zero. In the example, 300 + 700 in debits meet the 1000 credit.
        Dim lines As New List(Of FendaTraedAssetJournalLine)
        If carrying > 0 Then lines.Add(New FendaTraedAssetJournalLine With {.TreeID = inventoryTreeId, .TreeCostID = treeCostId, .Debit = carrying, .Credit = 0, .Note = note})
        If accumulated > 0 Then lines.Add(New FendaTraedAssetJournalLine With {.TreeID = accumDepTreeId, .TreeCostID = treeCostId, .Debit = accumulated, .Credit = 0, .Note = note})
        lines.Add(New FendaTraedAssetJournalLine With {.TreeID = assetTreeId, .TreeCostID = treeCostId, .Debit = 0, .Credit = openingCost, .Note = note})
        result = PostJournal(lines, transferDate, "تحويل أصل ثابت إلى مخزون للبيع: " & Convert.ToString(row("AssetName")), 0, 0, True)
        If Not result.Success Then Return result
        ' GetItemInfo is called again to get UnitID; it throws if the item no longer qualifies.
        Dim unitId = FendaTraedAssetService.ToLong(GetItemInfo(itemId)("UnitID"))
        ' Records the movement with the opening cost, accumulated depreciation and carrying value,
        ' along with the journal and stock document references and the asset's cost centre.
        Dim error1 = AddMovement(assetId, "TransferToInventory", transferDate, openingCost, accumulated, carrying, 0,
                                 quantity, result.QaidID, stockFatoraId, stockSheetId, storeId, itemId, unitId,
                                 treeCostId, True, note, result.DocumentType, result.DocumentID)
        If error1.Trim <> "" Then result.Success = False : result.ErrorMessage = error1 : Return result
        Dim userId = FendaTraedAssetService.ToLong(User)
        Dim dateText = FendaTraedAssetService.SqlDate(Date.Today)
        Dim timeText = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' Mirrors the acquisition link row, with the link type TransferToInventory and MovementID
        ' 0.
        error1 = FendaTraedAssetUnitOfWork.Execute("INSERT INTO TblFixedAssetLink(FixedAssetID, MovementID, LinkType, LinkTable, LinkIDNumber, QaidID, QaidDocumentType, QaidDocumentID, FatoraID, DocumentType, LinkNote, SaveUser, SaveDate, SaveTime, Del) VALUES(" _
            & assetId & ", 0, N'TransferToInventory', N'TblFatora', " & stockFatoraId & ", " & result.QaidID & ", " & result.DocumentType & ", " & result.DocumentID & ", " _
            & stockFatoraId & ", " & stockSheetId & ", " & FendaTraedAssetService.SqlText(note) & ", " & userId & ", " & dateText & ", '" & timeText & "', 0)")
        If error1.Trim <> "" Then result.Success = False : result.ErrorMessage = error1 : Return result
        Return result
    End Function
End Module
