' Posts a counted quantity for one item in one store, and optionally one expiry date, as an
' adjustment document. It validates the request, sheet, item, dates and balances, derives a book
' quantity, and lets VelratoInventoryCountCalculator compare it with the physical quantity. It
' then writes a TblFatora header, a TblFatoraHaraka movement row when an adjustment is needed and,
' when configured, a two-line journal in TblQaidNo/TblQaid. Both Post overloads funnel into
' PostWithinTransaction; the standalone one owns a serializable transaction and runs post-commit
' follow-ups that cannot undo the saved data. Editing reuses an existing FatoraID by deleting its
' old rows first, and DeletePosting removes a document after balance and later-movement checks.
' After writing, cached balances are rebuilt from movement sums and item costs are refreshed where
' history changed.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Static-only service: all state lives in the database and in the shared TelvaBexModule globals
''' read by the helpers at the bottom, so callers never hold an instance.
''' </summary>
Public NotInheritable Class SilaItemJardPostingService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Standalone entry point: opens its own connection and serializable transaction, commits or
    ''' rolls back as one unit, then runs best-effort follow-ups outside the transaction. Exceptions
    ''' from validation or posting reach the caller unchanged, after rollback.
    ''' </summary>
    Public Shared Function Post(request As SilaItemJardPostRequest) As SilaItemJardPostResult
        ' Request validation runs before EnsureSchema and before any connection is opened, so a
        ' malformed request costs no database work.
        ValidateRequest(request)
        SilaItemJardMemoService.EnsureSchema()

        Dim result As New SilaItemJardPostResult()
        Dim oldTreeIds As New List(Of Long)()

        Using con As New SqlConnection(ConnectionString())
            con.Open()
            ' Serializable isolation, combined with the UPDLOCK,HOLDLOCK hints on the reads below,
            ' keeps the balances checked here from changing in other sessions before this
            ' transaction writes and commits.
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim bookDiffers As Boolean
                    ' branchBook is Nothing here, so the full-count path is never taken and the
                    ' bookDiffers output is not read afterwards; oldTreeIds collects the accounts
                    ' of a replaced journal for the refresh after commit.
                    PostWithinTransaction(con, tx, request, Nothing, bookDiffers, result, oldTreeIds)
                    tx.Commit()
                Catch
                    Try
                        ' A failing rollback is swallowed so that the bare Throw below rethrows
                        ' the original posting error, not the rollback error.
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        ' Everything from here on runs after commit. Its failures are swallowed or turned into a
        ' warning, because the document is already saved and must not be reported as lost.
        If result.FatoraID > 0 Then
            Try
                ' The current user number is clamped at zero with Math.Max before being handed to
                ' the backdated cost replay.
                SilaBackdatedCostReplay.NotifySaved(ConnectionString(), result.FatoraID, request.SheetID, Math.Max(0L, VelratoWorkspaceAuthorizationService.CurrentUserNumber()))
            Catch
            End Try
        End If

        If result.QaidID > 0 Then
            Try
                ' Recomputes the balances of the accounts used by the new journal. A failure only
                ' sets WarningMessage, so the caller still gets a successful result with FatoraID
                ' and QaidID filled in.
                SetTreeMelsavelByQaidSync(result.QaidID)
            Catch
                result.WarningMessage = "تم حفظ الجرد والقيد، لكن تعذر تحديث رصيد الحساب آلياً."
            End Try
        End If
        ' Accounts from the journal that an edit replaced are refreshed too, because the new
        ' journal may no longer touch them and their stored balances would otherwise keep the
        ' deleted amounts.
        For Each treeId In oldTreeIds
            Try
                SetTreeMelsavel(treeId)
            Catch
            End Try
        Next

        Return result
    End Function

    ''' <summary>محرك جرد الصنف داخل معاملة خارجية موحدة (للجرد الشامل).</summary>
    Public Shared Function Post(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, branchBook As Decimal?, ByRef bookDiffers As Boolean) As SilaItemJardPostResult
        ValidateRequest(request)
        Dim result As New SilaItemJardPostResult()
        Dim oldTreeIds As New List(Of Long)()
        ' Reset first, because PostWithinTransaction only ever sets the flag to True and a caller
        ' may reuse the same variable across several items.
        bookDiffers = False
        ' Passing a branchBook value switches the book quantity to the as-of-date movement sum and
        ' skips the cached-versus-movement mismatch check.
        PostWithinTransaction(con, tx, request, branchBook, bookDiffers, result, oldTreeIds)
        Return result
    End Function

    ''' <summary>
    ''' Core posting sequence, always run inside the caller's transaction. The order matters: lock
    ''' and validate sheet, item and dates; derive the book quantity; calculate; write the header,
    ''' movement and journal; rebuild cached balances; refresh costs. Any exception leaves the
    ''' rollback to the caller.
    ''' </summary>
    Private Shared Sub PostWithinTransaction(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, branchBook As Decimal?, ByRef bookDiffers As Boolean, result As SilaItemJardPostResult, oldTreeIds As List(Of Long))
        ' Loading the sheet takes an update lock on its row, so concurrent postings to the same
        ' sheet queue behind this one until it commits.
        Dim sheet As DataRow = LoadSheet(con, tx, request.SheetID)
        ValidateSheetAndScope(con, tx, request, sheet)

        Dim item As DataRow = LoadItem(con, tx, request)
        ValidateItem(request, item)
        ' Expiry-tracked items must have their whole store balance spread over expiry dates before
        ' any count is accepted.
        If DataLong(item, "ItemHasSlahia") = 1 Then ValidateExpiryAllocation(con, tx, request.ItemID, request.StoreID, request.ItemName)
        ValidateItemAllowedForSheet(con, tx, request.SheetID, request.ItemID)

        ' An unset CountDate equals Nothing, which for DateTime is DateTime.MinValue, and falls
        ' back to today. In both cases the time part is dropped, so all later date comparisons are
        ' day-based.
        Dim countDate As DateTime = If(request.CountDate <> Nothing, request.CountDate, DateTime.Now).Date
        ' Only a date strictly before today counts as backdated; a count dated today uses the live
        ' cached balance below.
        Dim backdated As Boolean = countDate < DateTime.Now.Date
        ValidateCountDateOpenPeriod(con, tx, countDate)
        ' Cached balance from TblSlahiaDate when an expiry date is given, otherwise from
        ' TblStoreItem; the movement balance is recomputed from TblFatoraHaraka. Both reads lock
        ' the rows they touch.
        Dim currentStockBalance As Decimal = LoadCachedBalance(con, tx, request.ItemID, request.StoreID, request.SlahiaDate)
        Dim currentMovementBase As Decimal = LoadMovementBalance(con, tx, request.ItemID, request.StoreID, request.SlahiaDate)

        ' An expiry-tracked item may be counted without an expiry date only when both the cached
        ' balance and the counted base quantity are zero. Example: 2 counted units with UnitFactor
        ' 12 give 24 base units, so the request is rejected.
        If DataLong(item, "ItemHasSlahia") = 1 AndAlso Not request.SlahiaDate.HasValue Then
            If Math.Abs(currentStockBalance) > 0.0001D OrElse Math.Abs(request.PhysicalQuantity * request.UnitFactor) > 0.0001D Then
                Throw New Exception("الصنف مربوط بالصلاحية؛ حدد تاريخ الصلاحية قبل حفظ الجرد.")
            End If
        End If
        ' The cached-versus-movement check is skipped for full counts (branchBook given) and for
        ' backdated counts. Those paths derive the book quantity from movements, so a drifted
        ' cache does not affect their result.
        If Not branchBook.HasValue AndAlso Math.Abs(currentStockBalance - currentMovementBase) > 0.0001D AndAlso Not backdated Then
            Throw New Exception("رصيد الصنف في المخزن لا يطابق سجل الحركات. عالج فرق الرصيد قبل حفظ الجرد.")
        End If

        Dim affected As New List(Of AffectedStockRow)()
        Dim bookQuantity As Decimal
        ' The book quantity comes from one of four sources: an edit recomputes it without its own
        ' old movement, a full count and a backdated count use the movement sum up to the count
        ' date, and a count for today uses the cached balance.
        If request.ExistingFatoraID > 0 Then
            LoadOldPostingContext(con, tx, request, countDate, bookQuantity, affected, oldTreeIds, result)
        ElseIf branchBook.HasValue Then
            ' الجرد الشامل: كمية الدفتر حسب الفرع عند تاريخ الجرد.
            bookQuantity = LoadMovementBalanceAsOf(con, tx, request.ItemID, request.StoreID, request.SlahiaDate, countDate, 0L, 0L)
            ' For full counts a mismatch with the caller's branch figure only raises bookDiffers;
            ' it never stops the posting.
            If Math.Abs(bookQuantity - branchBook.Value) > 0.0001D Then bookDiffers = True
        ElseIf backdated Then
            ' جرد بتاريخ سابق: كمية الدفتر محسوبة عند ذلك التاريخ.
            bookQuantity = LoadMovementBalanceAsOf(con, tx, request.ItemID, request.StoreID, request.SlahiaDate, countDate, 0L, 0L)
            ' Optimistic concurrency: ExpectedBookQuantity is what the screen read. Any change
            ' larger than 0.0001 since then aborts the post, so the user re-reads the item before
            ' the difference is recalculated.
            If Math.Abs(bookQuantity - request.ExpectedBookQuantity) > 0.0001D Then Throw New Exception("تغير رصيد الصنف عند تاريخ الجرد بعد قراءة بيانات الجرد. أعد تحميل الصنف ثم راجع الكمية الفعلية.")
        Else
            bookQuantity = currentStockBalance
            If Math.Abs(currentStockBalance - request.ExpectedBookQuantity) > 0.0001D Then Throw New Exception("تغير رصيد الصنف بعد قراءة بيانات الجرد. أعد تحميل الصنف ثم راجع الكمية الفعلية.")
        End If

        ' The calculator turns book quantity, counted quantity, unit factor and base cost into the
        ' difference, surplus/shortage split, adjustment value and NeedsAdjustment flag used by
        ' every write below.
        result.Calculation = VelratoInventoryCountCalculator.Calculate(bookQuantity, request.PhysicalQuantity, request.UnitFactor, request.BaseItemCost)
        ' Re-checked on the calculator's output because that BaseItemCost is the figure actually
        ' written to the movement row and journal.
        If result.Calculation.BaseItemCost <= 0D Then Throw New Exception("تكلفة الوحدة الأساسية يجب أن تكون أكبر من صفر قبل حفظ الجرد.")
        ' Classification rights and schema are checked only for new documents; edits keep the
        ' level already stored on the header.
        If request.ExistingFatoraID = 0L Then DemandNewClassification(con, tx, request)

        If request.ExistingFatoraID > 0 Then
            ' An edit keeps its TblFatora header and FatoraID but drops the old movement and
            ' journal rows, so the re-posting below starts from a clean slate.
            DeleteOldPosting(con, tx, request.ExistingFatoraID, request.SheetID)
            result.FatoraID = request.ExistingFatoraID
        Else
            ' The number table name from the request must pass the character check and then match
            ' the TblFatoraJardNo or TblFatoraJardNo_<digits> pattern and exist as a user table
            ' before anything is inserted into it.
            Dim numberTable As String = SafeTableName(request.TblNoName)
            If Not IsValidNumberTable(con, tx, numberTable) Then Throw New Exception("جدول أرقام دفتر الجرد غير صالح.")
            ' Inserting a row that holds only SaveUser produces the new FatoraID through the
            ' table's generated FatoraID column, read back via InsertRow's OUTPUT clause.
            result.FatoraID = CLng(ToDecimal(InsertRow(con, tx, numberTable, New Dictionary(Of String, Object) From {{"SaveUser", CurrentUserNo()}}, "FatoraID")))
            result.DocumentNo = NextDocumentNo(con, tx, request.SheetID, result.FatoraID)
        End If
        ' Covers an edit whose stored DocumentNo was blank; the FatoraID in invariant digits
        ' becomes the document number.
        If result.DocumentNo = "" Then result.DocumentNo = result.FatoraID.ToString(CultureInfo.InvariantCulture)
        SaveHeader(con, tx, request, result, countDate)
        ' A zero difference still saves the header, but no movement row and no journal, so the
        ' count is recorded without changing any balance.
        If result.Calculation.NeedsAdjustment Then SaveMovement(con, tx, request, result)
        If result.Calculation.NeedsAdjustment AndAlso ShouldCreateQaid(con, tx, sheet) Then
            result.QaidID = SaveQaid(con, tx, request, result, sheet, countDate)
        End If
        ' QaidID stays 0 when no journal was created. The edit branch of SaveHeader has already
        ' reset it, so a stale journal ID never survives on the header.
        Execute(con, tx, "UPDATE dbo.TblFatora SET QaidID=@qaid_id WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id", New SqlParameter("@qaid_id", SqlDbType.BigInt) With {.Value = result.QaidID}, New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = result.FatoraID}, New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = request.SheetID})

        ' Stock rows touched by the old posting are rebuilt first. LoadOldPostingContext requires
        ' them to match the request's item, store and expiry date, so the same totals are rebuilt
        ' twice.
        For Each row In affected
            UpdateStockBalances(con, tx, row.ItemID, row.StoreID, row.SlahiaDate)
        Next
        UpdateStockBalances(con, tx, request.ItemID, request.StoreID, request.SlahiaDate)

        ' Refresh item cost after the final quantity state is written; backdated or edited postings can change the current cost.
        If backdated OrElse request.ExistingFatoraID > 0 Then
            ' When dbo.TblProgSetting is missing the CASE yields NULL, so costSetting stays 0 and
            ' RefreshItem receives False.
            Dim costSetting As Decimal = 0D
            Dim costObj As Object = Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblProgSetting') IS NULL THEN NULL ELSE (SELECT TOP(1) ISNULL(CostAsSarShra,0) FROM dbo.TblProgSetting) END")
            If costObj IsNot Nothing AndAlso costObj IsNot DBNull.Value Then costSetting = Convert.ToDecimal(costObj, CultureInfo.InvariantCulture)

            ' A HashSet makes each distinct item's cost refresh run once, even when the old and
            ' new postings name the same item.
            Dim itemIdsToRefresh As New HashSet(Of Long)
            For Each row In affected
                itemIdsToRefresh.Add(row.ItemID)
            Next
            itemIdsToRefresh.Add(request.ItemID)

            For Each refreshItemId In itemIdsToRefresh
                Dim costRefreshResult As SilaItemCostRefreshResult = SilaItemCostService.RefreshItem(con, tx, refreshItemId, costSetting <> 0D)
                If Not costRefreshResult.Success Then
                    ' Throwing here rolls back the whole posting through the caller, so quantities
                    ' are never committed with a stale cost.
                    Throw New Exception("تعذر تحديث تكلفة الصنف بعد حفظ الجرد: " & costRefreshResult.ErrorMessage)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Read-only check for a screen, using its own connection with no transaction. It returns False
    ''' when the ids are not positive, the header is missing or deleted, or the document does not
    ''' have exactly one movement row. Otherwise impact holds the document's net quantity effect,
    ''' and the result tells whether stock has moved since.
    ''' </summary>
    Public Shared Function TryReadLaterMovementImpact(fatoraId As Long, sheetId As Long, ByRef impact As Decimal) As Boolean
        impact = 0D
        If fatoraId <= 0 OrElse sheetId <= 0 Then Return False
        Using con As New SqlConnection(ConnectionString())
            con.Open()
            Dim header = Query(con, Nothing, "
SELECT TOP(1) DocumentDate,ISNULL(SaveTime,'') SaveTime
FROM dbo.TblFatora
WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id AND ISNULL(Del,0)<>1",
                New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
            If header.Rows.Count <> 1 Then Return False
            Dim rows = Query(con, Nothing, "
SELECT ItemID,StoreID,SlahiaDate,ISNULL(KmiaJard,0) KmiaJard,ISNULL(KmiaShra,0) KmiaShra,ISNULL(KmiaPay,0) KmiaPay
FROM dbo.TblFatoraHaraka
WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id",
                New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
            If rows.Rows.Count <> 1 Then Return False
            Dim row As DataRow = rows.Rows(0)
            ' Net effect is surplus minus shortage. Example: KmiaShra 0 and KmiaPay 3 give impact
            ' −3.
            impact = DataDecimal(row, "KmiaShra") - DataDecimal(row, "KmiaPay")
            Dim itemId As Long = DataLong(row, "ItemID")
            Dim storeId As Long = DataLong(row, "StoreID")
            Dim slahia As Date? = Nothing
            If row("SlahiaDate") IsNot DBNull.Value Then slahia = CDate(row("SlahiaDate")).Date
            ' KmiaJard holds the counted base quantity. If the cached balance no longer equals it,
            ' something has changed the stock since the count, and True is returned without
            ' looking at dates.
            If Math.Abs(LoadCachedBalance(con, Nothing, itemId, storeId, slahia) - DataDecimal(row, "KmiaJard")) > 0.0001D Then Return True
            ' Same-day movements count as later only when their SaveTime is later; a blank
            ' SaveTime compares as midnight inside HasLaterMovement.
            Return HasLaterMovement(con, Nothing, itemId, storeId, slahia, fatoraId, sheetId, CDate(header.Rows(0)("DocumentDate")).Date, Convert.ToString(header.Rows(0)("SaveTime"), CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>
    ''' Deletes one count document inside its own serializable transaction: rolls back its movement
    ''' and journal, rebuilds balances, refreshes costs, then refreshes the balances of the affected
    ''' accounts after commit. allowLaterMovement skips both checks that stock has not moved since
    ''' the count.
    ''' </summary>
    Public Shared Sub DeletePosting(fatoraId As Long, sheetId As Long, Optional allowLaterMovement As Boolean = False)
        If fatoraId <= 0 OrElse sheetId <= 0 Then Throw New Exception("حركة الجرد المطلوب حذفها غير محددة.")
        If TelvaBexModule.UserDr IsNot Nothing AndAlso TelvaBexModule.UserDr.Table IsNot Nothing Then
            ' When the user row has no ChDeleteHaraka column the legacy flag defaults to True, and
            ' SilaPermissionEvaluator makes the final decision for the Delete action on
            ' inventory.count.
            Dim canDelete As Boolean = If(TelvaBexModule.UserDr.Table.Columns.Contains("ChDeleteHaraka"), RowLong(TelvaBexModule.UserDr, "ChDeleteHaraka", 0L) = 1, True)
            If Not SilaPermissionEvaluator.CanExecuteResource("inventory.count", "Delete", canDelete) Then Throw New Exception("ليست لديك صلاحية حذف حركة الجرد.")
        End If
        SilaItemJardMemoService.EnsureSchema()
        Dim affected As New List(Of AffectedStockRow)()
        Dim oldTreeIds As New List(Of Long)()
        Using con As New SqlConnection(ConnectionString())
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The header row is locked and re-read inside the transaction, so a concurrent
                    ' delete or edit of the same document waits or finds it gone.
                    Dim header = Query(con, tx, "
SELECT TOP(1) ISNULL(StoreID,0) StoreID,ISNULL(TreeCostID,0) TreeCostID,DocumentDate,SaveTime
FROM dbo.TblFatora WITH (UPDLOCK,HOLDLOCK)
WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id AND ISNULL(Del,0)<>1",
                        New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                        New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    If header.Rows.Count = 0 Then Throw New Exception("حركة الجرد المطلوب حذفها غير موجودة.")
                    Dim stored As DataRow = header.Rows(0)
                    ' Scope is validated against the store and cost centre stored on the document,
                    ' not values the caller supplies, so users cannot delete documents outside
                    ' their own scope.
                    Dim scopeRequest As New SilaItemJardPostRequest() With {.SheetID = sheetId, .StoreID = DataLong(stored, "StoreID"), .TreeCostID = DataLong(stored, "TreeCostID")}
                    Dim sheet = LoadSheet(con, tx, sheetId)
                    ValidateSheetAndScope(con, tx, scopeRequest, sheet)
                    Dim rows = Query(con, tx, "
SELECT ItemID,StoreID,SlahiaDate,ISNULL(KmiaJard,0) KmiaJard
FROM dbo.TblFatoraHaraka WITH (UPDLOCK,HOLDLOCK)
WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id",
                       New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                       New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    ' حذف الجرد الفردي يعني التراجع الكلي عن مستند تسوية جردية واحد، ونظامنا الحالي شاشة الجرد
                    ' الفردي تحتوي على سطر واحد فقط. لذلك لا نقبل حذف ترويسة متعددة السطور كعملية فردية،
                    ' لأن ذلك قد يهيئ شاشة الجرد لتعديل ترويسة بلا سطور أو يحجب الدخول بعد الحذف.
                    If rows.Rows.Count > 1 Then
                        Throw New Exception("لا يمكن حذف المستند من شاشة الجرد الفردي لأنه يحتوي أكثر من سطر حركة.")
                    End If
                    ' With zero movement rows (a count that needed no adjustment) the loop does
                    ' nothing and the header is deleted without any balance checks.
                    For Each row As DataRow In rows.Rows
                        Dim itemId As Long = DataLong(row, "ItemID")
                        Dim storeId As Long = DataLong(row, "StoreID")
                        ' The item row is locked, and for expiry-tracked items the full expiry
                        ' allocation must be consistent before deletion changes it. The item
                        ' number stands in for its name in the message.
                        If ToLong(Scalar(con, tx, "SELECT TOP(1) ISNULL(ItemHasSlahia,0) FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id", New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})) = 1 Then
                            ValidateExpiryAllocation(con, tx, itemId, storeId, $"رقم {itemId.ToString(CultureInfo.InvariantCulture)}")
                        End If
                        Dim slahia As Date? = Nothing
                        If row("SlahiaDate") IsNot DBNull.Value Then slahia = CDate(row("SlahiaDate")).Date
                        Dim cachedBalance As Decimal = LoadCachedBalance(con, tx, itemId, storeId, slahia)
                        Dim movementBalance As Decimal = LoadMovementBalance(con, tx, itemId, storeId, slahia)
                        ' A drifted cache is first repaired once through RefreshStockScope for
                        ' just this item and store. The delete is refused only if the two figures
                        ' still disagree after that.
                        If Math.Abs(cachedBalance - movementBalance) > 0.0001D Then
                            SilaInventoryAtomicOperations.RefreshStockScope(Query(con, tx, "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id AND ItemID=@item_id AND StoreID=@store_id",
                                New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                                New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId},
                                New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId}), con, tx, False, 0L, 0L, False, False)
                            cachedBalance = LoadCachedBalance(con, tx, itemId, storeId, slahia)
                            movementBalance = LoadMovementBalance(con, tx, itemId, storeId, slahia)
                            If Math.Abs(cachedBalance - movementBalance) > 0.0001D Then
                                Throw New Exception("رصيد الصنف لا يطابق سجل الحركات؛ عالج فرق الرصيد قبل حذف الجرد.")
                            End If
                        End If
                        If Not allowLaterMovement Then
                            ' The cached balance must still equal the counted quantity. Any
                            ' difference means another movement has changed stock since, and
                            ' removing this adjustment would rewrite a later balance.
                            If Math.Abs(cachedBalance - DataDecimal(row, "KmiaJard")) > 0.0001D Then
                                Throw New Exception("حدثت حركة مخزنية بعد هذا الجرد؛ لا يمكن حذف مستند تاريخي مؤثر في رصيد لاحق.")
                            End If
                            EnsureNoLaterMovement(con, tx, itemId, storeId, slahia, fatoraId, sheetId, CDate(stored("DocumentDate")).Date, Convert.ToString(stored("SaveTime"), CultureInfo.InvariantCulture))
                        End If
                        affected.Add(New AffectedStockRow() With {.ItemID = itemId, .StoreID = storeId, .SlahiaDate = slahia})
                    Next
                    ' The journal's accounts are captured before DeleteOldPosting removes the
                    ' lines, because they are needed for the refresh after commit.
                    Dim oldTrees = Query(con, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WITH (UPDLOCK,HOLDLOCK) WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id",
                        New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                        New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    For Each row As DataRow In oldTrees.Rows
                        Dim treeId As Long = DataLong(row, "TreeID")
                        If treeId > 0 AndAlso Not oldTreeIds.Contains(treeId) Then oldTreeIds.Add(treeId)
                    Next
                    ' Movement and journal rows go first, then the header, all in the same
                    ' transaction, so a failure leaves none of them half-deleted.
                    DeleteOldPosting(con, tx, fatoraId, sheetId)
                    Execute(con, tx, "DELETE FROM dbo.TblFatora WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id",
                        New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                        New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
                    ' Balances are rebuilt from movements now that this document's rows are gone.
                    ' Example: cached 50 after a −4 shortage posting becomes 54.
                    For Each row In affected
                        UpdateStockBalances(con, tx, row.ItemID, row.StoreID, row.SlahiaDate)
                    Next
                    ' تحديث تكلفة الصنف في جدول الأصناف وسجل تكلفة الصنف بعد تغيير كميته ولو إلى صفر.
                    Dim costSetting As Decimal = 0D
                    ' Unlike the posting path, this read has no OBJECT_ID guard, so it assumes
                    ' dbo.TblProgSetting exists.
                    Dim costObj As Object = Scalar(con, tx, "SELECT TOP(1) ISNULL(CostAsSarShra,0) FROM dbo.TblProgSetting")
                    If costObj IsNot Nothing AndAlso costObj IsNot DBNull.Value Then costSetting = Convert.ToDecimal(costObj, CultureInfo.InvariantCulture)
                    For Each row In affected
                        Dim costRefreshResult As SilaItemCostRefreshResult = SilaItemCostService.RefreshItem(con, tx, row.ItemID, costSetting <> 0D)
                        If Not costRefreshResult.Success Then
                            Throw New Exception("تعذر تحديث تكلفة الصنف بعد حذف الجرد: " & costRefreshResult.ErrorMessage)
                        End If
                    Next
                    tx.Commit()
                Catch
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        ' Account balances are recomputed only after commit; each failure is ignored because the
        ' deletion itself is already durable.
        For Each treeId In oldTreeIds
            Try
                SetTreeMelsavel(treeId)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Cheap request checks that need no open transaction. Only ProgramValue (read from the
    ''' in-memory settings row) and the shift service are consulted.
    ''' </summary>
    Private Shared Sub ValidateRequest(request As SilaItemJardPostRequest)
        If request Is Nothing Then Throw New Exception("بيانات الجرد غير متاحة.")
        If request.SheetID <= 0 Then Throw New Exception("اختر دفتر التسويات الجردية أولاً.")
        If request.StoreID <= 0 Then Throw New Exception("اختر مخزن الجرد أولاً.")
        If request.ItemID <= 0 OrElse request.UnitID <= 0 Then Throw New Exception("اختر الصنف ووحدة الجرد أولاً.")
        If request.UnitFactor <= 0D Then Throw New Exception("معامل تحويل الوحدة غير صالح.")
        If request.PhysicalQuantity < 0D Then Throw New Exception("كمية الجرد الفعلية لا يمكن أن تكون سالبة.")
        If request.BaseItemCost <= 0D Then Throw New Exception("تكلفة الوحدة الأساسية يجب أن تكون أكبر من صفر.")
        ' A cost centre is mandatory only when the EnterTreeCost program setting equals 1.
        If ProgramValue("EnterTreeCost", 0L) = 1L AndAlso request.TreeCostID <= 0 Then Throw New Exception("مركز التكلفة مطلوب في إعدادات النظام.")
        ValidateOperationalShift(request.ShiftID)
    End Sub

    ''' <summary>
    ''' The update lock on the sheet row is held until the transaction ends. Deleted sheets are
    ''' treated as missing.
    ''' </summary>
    Private Shared Function LoadSheet(con As SqlConnection, tx As SqlTransaction, sheetId As Long) As DataRow
        Dim dt = Query(con, tx, "SELECT TOP(1) * FROM dbo.TblSheet WITH (UPDLOCK,HOLDLOCK) WHERE SheetID=@sheet_id AND ISNULL(Del,0)<>1",
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
        If dt.Rows.Count = 0 Then Throw New Exception("دفتر التسويات الجردية غير موجود.")
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Checks that the sheet has DocumentType 7, that the user's group is linked to it, and that
    ''' store and cost centre match both the sheet's fixed values and the user's own restrictions.
    ''' </summary>
    Private Shared Sub ValidateSheetAndScope(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, sheet As DataRow)
        If ToLong(sheet("DocumentType")) <> 7 Then Throw New Exception("الدفتر المحدد ليس دفتر تسويات جردية.")
        Dim userNo As Long = CurrentUserNo()
        ' When CurrentUserNo cannot be read it returns 0, and then the group link check is skipped
        ' entirely.
        If userNo > 0 Then
            Dim allowed = ToLong(Scalar(con, tx, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet gs WHERE gs.SheetID=@sheet_id AND gs.GroupNo=(SELECT TOP(1) GroupNo FROM dbo.TblUser WHERE UserNo=@user_no)) THEN 1 ELSE 0 END",
                New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = request.SheetID},
                New SqlParameter("@user_no", SqlDbType.BigInt) With {.Value = userNo}))
            If allowed <> 1 Then Throw New Exception("ليست لديك صلاحية استخدام دفتر الجرد المحدد.")
        End If
        Dim sheetStore = DataLong(sheet, "FatoraStoreID")
        ' A sheet with FatoraStoreID 0 accepts any store; any positive value pins the store.
        ' FatoraTreeCostID works the same way for the cost centre.
        If sheetStore > 0 AndAlso sheetStore <> request.StoreID Then Throw New Exception("المخزن لا يطابق مخزن الدفتر.")
        Dim sheetTree = DataLong(sheet, "FatoraTreeCostID")
        If sheetTree > 0 AndAlso sheetTree <> request.TreeCostID Then Throw New Exception("مركز التكلفة لا يطابق مركز تكلفة الدفتر.")
        ValidateUserScope(request.StoreID, request.TreeCostID)
    End Sub

    ''' <summary>
    ''' The inner join with TblUnity means a unit that does not belong to the item yields no row, so
    ''' the item is reported as missing. The item row stays locked for the transaction.
    ''' </summary>
    Private Shared Function LoadItem(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest) As DataRow
        Dim dt = Query(con, tx, "
SELECT TOP(1) i.ItemID,ISNULL(i.ItemName,N'') ItemName,ISNULL(i.ItemHasSlahia,0) ItemHasSlahia,
       ISNULL(i.ItemType,0) ItemType,i.ItemCategoryID,
       ISNULL(u.UnitKmia,0) UnitKmia
FROM dbo.TblItem i WITH (UPDLOCK,HOLDLOCK)
INNER JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitID=@unit_id
WHERE i.ItemID=@item_id AND ISNULL(i.Del,0)<>1",
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = request.ItemID},
            New SqlParameter("@unit_id", SqlDbType.BigInt) With {.Value = request.UnitID})
        If dt.Rows.Count = 0 Then Throw New Exception("الصنف أو الوحدة غير موجودين.")
        Return dt.Rows(0)
    End Function

    Private Shared Sub ValidateItem(request As SilaItemJardPostRequest, item As DataRow)
        ' Items with ItemType 1 are rejected outright.
        If DataLong(item, "ItemType") = 1 Then Throw New Exception("لا يمكن جرد صنف خدمي.")
        ' The stored unit factor must still equal the one the screen calculated with, within
        ' 0.0001; otherwise quantities converted on the screen would be wrong.
        If Math.Abs(DataDecimal(item, "UnitKmia") - request.UnitFactor) > 0.0001D Then Throw New Exception("تغير معامل الوحدة؛ أعد اختيار الوحدة.")
        ' Early check based on the screen's ExpectedBookQuantity. PostWithinTransaction repeats it
        ' with the locked cached balance.
        If DataLong(item, "ItemHasSlahia") = 1 AndAlso Not request.SlahiaDate.HasValue AndAlso (Math.Abs(request.ExpectedBookQuantity) > 0.0001D OrElse Math.Abs(request.PhysicalQuantity * request.UnitFactor) > 0.0001D) Then
            Throw New Exception("الصنف مربوط بالصلاحية؛ حدد تاريخ الصلاحية قبل الحفظ.")
        End If
    End Sub

    Private Shared Sub ValidateItemAllowedForSheet(con As SqlConnection, tx As SqlTransaction, sheetId As Long, itemId As Long)
        If Not VelratoItemCategorySheetService.IsItemAllowed(con, tx, sheetId, itemId) Then
            Throw New Exception("الصنف غير مسموح ضمن فئات أصناف دفتر الجرد الحالي.")
        End If
    End Sub

    ''' <summary>
    ''' Prepares an edit. The document must exist, have exactly one movement row, and keep its item,
    ''' store and expiry date. The book quantity is recomputed as of the count date without this
    ''' document's own movement, and the accounts its old journal used are collected.
    ''' </summary>
    Private Shared Sub LoadOldPostingContext(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, countDate As DateTime, ByRef bookQuantity As Decimal, affected As List(Of AffectedStockRow), oldTreeIds As List(Of Long), result As SilaItemJardPostResult)
        Dim h As DataTable = Query(con, tx, "SELECT TOP(1) DocumentNo FROM dbo.TblFatora WITH (UPDLOCK,HOLDLOCK) WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id AND ISNULL(Del,0)<>1",
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = request.ExistingFatoraID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = request.SheetID})
        If h.Rows.Count = 0 Then Throw New Exception("حركة الجرد المطلوب تعديلها غير موجودة.")
        ' The existing document number is kept, so an edit never consumes a new number from the
        ' series.
        result.DocumentNo = Convert.ToString(h.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture).Trim()
        Dim rows As DataTable = Query(con, tx, "SELECT ItemID,StoreID,SlahiaDate,ISNULL(KmiaJard,0) KmiaJard,ISNULL(KmiaShra,0) KmiaShra,ISNULL(KmiaPay,0) KmiaPay FROM dbo.TblFatoraHaraka WITH (UPDLOCK,HOLDLOCK) WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id",
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = request.ExistingFatoraID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = request.SheetID})
        If rows.Rows.Count <> 1 Then Throw New Exception("لا يمكن تعديل حركة الجرد لأنها لا تحتوي سطر تسوية واحداً واضحاً.")
        Dim r As DataRow = rows.Rows(0)
        If ToLong(r("ItemID")) <> request.ItemID OrElse ToLong(r("StoreID")) <> request.StoreID Then Throw New Exception("لا يمكن تغيير صنف أو مخزن حركة جرد معتمدة؛ أنشئ حركة جرد جديدة.")
        If Not SameDate(r("SlahiaDate"), request.SlahiaDate) Then Throw New Exception("لا يمكن تغيير صلاحية حركة جرد معتمدة؛ أنشئ حركة جرد جديدة.")
        ' Excluding the document itself keeps its old adjustment out of the book figure. Example:
        ' other movements sum to 54 while the old shortage was 4; the book quantity is 54, not the
        ' cached 50.
        bookQuantity = LoadMovementBalanceAsOf(con, tx, request.ItemID, request.StoreID, request.SlahiaDate, countDate, request.ExistingFatoraID, request.SheetID)
        affected.Add(New AffectedStockRow() With {.ItemID = request.ItemID, .StoreID = request.StoreID, .SlahiaDate = request.SlahiaDate})
        Dim trees As DataTable = Query(con, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id",
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = request.ExistingFatoraID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = request.SheetID})
        ' Non-positive TreeIDs are skipped and duplicates are ignored, so each account is
        ' refreshed once.
        For Each tr As DataRow In trees.Rows
            Dim treeId As Long = ToLong(tr("TreeID"))
            If treeId > 0 AndAlso Not oldTreeIds.Contains(treeId) Then oldTreeIds.Add(treeId)
        Next
    End Sub

    ''' <summary>
    ''' Wrapper that turns a detected later movement into a deletion error.
    ''' </summary>
    Private Shared Sub EnsureNoLaterMovement(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahia As Date?, fatoraId As Long, sheetId As Long, documentDate As Date, saveTime As String)
        If HasLaterMovement(con, tx, itemId, storeId, slahia, fatoraId, sheetId, documentDate, saveTime) Then
            Throw New Exception("توجد حركة مخزنية لاحقة لهذا الجرد؛ لا يمكن حذف المستند التاريخي.")
        End If
    End Sub

    ''' <summary>
    ''' A movement counts as later when its document date is after the count date, or on the same
    ''' date with a later save time. Unparseable times compare as midnight. The document itself,
    ''' waiting or deleted documents, and excluded sheets are ignored.
    ''' </summary>
    Private Shared Function HasLaterMovement(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahia As Date?, fatoraId As Long, sheetId As Long, documentDate As Date, saveTime As String) As Boolean
        Dim sql As String = "
SELECT COUNT(1)
FROM dbo.TblFatoraHaraka mh
INNER JOIN dbo.TblFatora mf ON mf.FatoraID=mh.FatoraID AND mf.DocumentType=mh.DocumentType
INNER JOIN dbo.TblSheet s ON s.SheetID=mh.DocumentType
WHERE mh.ItemID=@item_id AND mh.StoreID=@store_id AND ISNULL(mf.Del,0)<>1 AND ISNULL(mf.DocumentWait,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18)
  AND NOT(mf.FatoraID=@fatora_id AND mf.DocumentType=@sheet_id)
  AND (mf.DocumentDate>@document_date OR (mf.DocumentDate=@document_date AND ISNULL(TRY_CONVERT(time(0),mf.SaveTime),'00:00:00')>ISNULL(TRY_CONVERT(time(0),@save_time),'00:00:00')))"
        ' Without an expiry date, movements of every expiry date for the item and store are
        ' considered.
        If slahia.HasValue Then sql &= " AND mh.SlahiaDate=@slahia_date"
        Dim params As New List(Of SqlParameter) From {
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId},
            New SqlParameter("@document_date", SqlDbType.Date) With {.Value = documentDate.Date},
            New SqlParameter("@save_time", SqlDbType.NVarChar) With {.Value = If(saveTime, "")}
        }
        If slahia.HasValue Then params.Add(New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = slahia.Value.Date})
        Return ToLong(Scalar(con, tx, sql, params.ToArray())) > 0L
    End Function

    ''' <summary>
    ''' Removes the movement rows, journal lines and journal header tied to the document. The
    ''' TblFatora header itself is left for the caller to update or delete.
    ''' </summary>
    Private Shared Sub DeleteOldPosting(con As SqlConnection, tx As SqlTransaction, fatoraId As Long, sheetId As Long)
        Execute(con, tx, "DELETE FROM dbo.TblFatoraHaraka WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id",
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
        Execute(con, tx, "DELETE FROM dbo.TblQaid WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id",
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
        Execute(con, tx, "DELETE FROM dbo.TblQaidNo WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id",
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId})
    End Sub

    ''' <summary>
    ''' Edits update the existing header in place; new documents insert one with FatoraID and
    ''' DocumentNo already allocated. In both cases the totals equal the adjustment value, with zero
    ''' discount.
    ''' </summary>
    Private Shared Sub SaveHeader(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, result As SilaItemJardPostResult, countDate As DateTime)
        Dim nowValue As DateTime = DateTime.Now
        Dim total As Decimal = result.Calculation.AdjustmentValue
        If request.ExistingFatoraID > 0 Then
            ' The edit also clears QaidID, DocumentWait and Del and stamps
            ' EditUser/EditDate/EditTime; the original save stamps are kept.
            Execute(con, tx, "
UPDATE dbo.TblFatora SET QaidID=0,DocumentNo=@document_no,DocumentDate=@document_date,TreeCostID=@tree_cost_id,
 CurrFatoraTotal=@total,CurrFatoraAlkhasm=0,CurrFatoraAlsafy=@total,FatoraTotal=@total,FatoraAlkhasm=0,FatoraAlsafy=@total,
 DocumentWait=0,StoreID=@store_id,ShiftID=@shift_id,EditUser=@user_no,EditDate=@edit_date,EditTime=@edit_time,Del=0
 WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id", HeaderParameters(request, result, nowValue, total, countDate))
        Else
            Dim values As New Dictionary(Of String, Object) From {
                {"FatoraID", result.FatoraID}, {"QaidID", 0}, {"DocumentType", request.SheetID}, {"DocumentNo", result.DocumentNo},
                {"DocumentDate", countDate.Date}, {"TreeID", 0}, {"TreeCostID", request.TreeCostID},
                {"CurrFatoraTotal", total}, {"CurrFatoraAlkhasm", 0D}, {"CurrFatoraAlsafy", total},
                {"FatoraTotal", total}, {"FatoraAlkhasm", 0D}, {"FatoraAlsafy", total},
                {"DocumentWait", 0}, {"StoreID", request.StoreID}, {"FromStoreID", 0}, {"ToStoreID", 0}, {"ShiftID", request.ShiftID},
                {"SaveUser", CurrentUserNo()}, {"SaveDate", nowValue.Date}, {"SaveTime", nowValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                {"CurrID", CurrencyID()}, {"CurrSarf", 1D}, {"ShippingComID", 0}, {"GarmetraAmalID", request.GarmetraAmalID}, {"FatoraType", 0},
                {"FatoraNote", "جرد مخزون فردي"}, {"Del", 0}
            }
            ' العمود DocumentClassification قد لا يكون مُضافاً في كل الشركات؛ يُحفظ فقط عند طلبه
            Dim cls As Byte = RequestedClassification(request)
            If cls > 0 Then values("DocumentClassification") = cls
            ' An empty output column means nothing is read back. Keys with no matching column in
            ' this database, such as the optional ones, are dropped silently by InsertRow.
            InsertRow(con, tx, "TblFatora", values, "")
        End If
    End Sub

    ' درجة السرية المطلوبة لمستند جرد جديد (صفر عند عدم الطلب أو تعديل مستند قائم)
    Private Shared Function RequestedClassification(request As SilaItemJardPostRequest) As Byte
        ' Returns 0 for edits and for requests with no level, which callers treat as "store
        ' nothing".
        If request.ExistingFatoraID > 0 OrElse Not request.DocumentClassification.HasValue Then Return 0
        Return CByte(SilaDocumentClassification.Parse(CInt(CByte(request.DocumentClassification.Value))))
    End Function

    ''' <summary>
    ''' Requires the labelling feature to be enabled and the user's clearance to be at least the
    ''' requested level. Both header and journal tables must have the column, so the level can be
    ''' written to both.
    ''' </summary>
    Private Shared Sub DemandNewClassification(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest)
        Dim cls As Byte = RequestedClassification(request)
        If cls = 0 Then Return
        If Not SilaDocumentClassification.LabelEnabled() OrElse cls > CByte(SilaDocumentClassification.CurrentClearance()) Then Throw New UnauthorizedAccessException("ليست لديك صلاحية اختيار درجة السرية المطلوبة.")
        If ToLong(Scalar(con, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'DocumentClassification') IS NULL OR COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NULL THEN 0 ELSE 1 END")) <> 1 Then Throw New Exception("تعذر حفظ درجة السرية لأن قاعدة الشركة لم تُحدَّث بعد.")
    End Sub

    ''' <summary>
    ''' A new document takes the requested level. An edit reads the level already on its header, so
    ''' a re-created journal keeps that level.
    ''' </summary>
    Private Shared Function JournalClassification(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, result As SilaItemJardPostResult) As Byte
        If request.ExistingFatoraID = 0 Then Return RequestedClassification(request)
        ' The read goes through sp_executesql because a direct reference to a missing column would
        ' make the whole batch fail to compile, even behind the COL_LENGTH test.
        Return CByte(ToLong(Scalar(con, tx, "IF COL_LENGTH(N'dbo.TblFatora',N'DocumentClassification') IS NULL OR COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NULL SELECT CONVERT(int,0) ELSE EXEC sys.sp_executesql N'SELECT CONVERT(int,ISNULL(MAX(DocumentClassification),0)) FROM dbo.TblFatora WHERE FatoraID=@f AND DocumentType=@s',N'@f bigint,@s bigint',@f=@fatora_id,@s=@sheet_id",
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = result.FatoraID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = request.SheetID})))
    End Function

    ''' <summary>
    ''' Parameters for the edit UPDATE in SaveHeader; the count date goes in as a date and the edit
    ''' time as a time-of-day value.
    ''' </summary>
    Private Shared Function HeaderParameters(request As SilaItemJardPostRequest, result As SilaItemJardPostResult, nowValue As DateTime, totalValue As Decimal, countDate As DateTime) As SqlParameter()
        Return {
            New SqlParameter("@document_no", SqlDbType.NVarChar) With {.Value = result.DocumentNo},
            New SqlParameter("@document_date", SqlDbType.Date) With {.Value = countDate.Date},
            New SqlParameter("@tree_cost_id", SqlDbType.BigInt) With {.Value = request.TreeCostID},
            New SqlParameter("@total", SqlDbType.Decimal) With {.Value = totalValue},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = request.StoreID},
            New SqlParameter("@shift_id", SqlDbType.BigInt) With {.Value = request.ShiftID},
            New SqlParameter("@user_no", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
            New SqlParameter("@edit_date", SqlDbType.Date) With {.Value = nowValue.Date},
            New SqlParameter("@edit_time", SqlDbType.Time) With {.Value = nowValue.TimeOfDay},
            New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = result.FatoraID},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = request.SheetID}
        }
    End Function

    ''' <summary>
    ''' Writes the single adjustment line. KmiaShra (surplus) minus KmiaPay (shortage) is what every
    ''' balance query sums. Kmia holds the absolute difference and KmiaJard the counted base
    ''' quantity that later-movement checks compare against.
    ''' </summary>
    Private Shared Sub SaveMovement(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, result As SilaItemJardPostResult)
        Dim c As VelratoInventoryCountResult = result.Calculation
        InsertRow(con, tx, "TblFatoraHaraka", New Dictionary(Of String, Object) From {
            {"FatoraID", result.FatoraID}, {"DocumentType", request.SheetID}, {"TreeCostID", request.TreeCostID},
            {"ItemID", request.ItemID}, {"ItemName", request.ItemName}, {"UnitID", request.UnitID}, {"UnitKmia", c.UnitFactor},
            {"FatoraKmia", c.AdjustmentUnitQuantity}, {"Kmia", Math.Abs(c.DifferenceBaseQuantity)},
            {"KmiaJard", c.PhysicalBaseQuantity}, {"KmiaShra", c.SurplusQuantity}, {"KmiaPay", c.ShortageQuantity},
            {"CurrSar", c.SelectedUnitCost}, {"Sar", c.SelectedUnitCost}, {"Sum", c.AdjustmentValue}, {"ItemCost", c.BaseItemCost},
            {"Note", c.StatusName}, {"CurrID", CurrencyID()}, {"CurrSarf", 1D}, {"StoreID", request.StoreID}, {"HideRow", 0},
            {"IsEntajRow", 0}, {"JardCalcVersion", 2}, {"JardSourceLineID", 0},
            {"SlahiaDate", If(request.SlahiaDate.HasValue, CType(request.SlahiaDate.Value.Date, Object), DBNull.Value)}
        }, "")
    End Sub

    ''' <summary>
    ''' A journal is created only when the sheet's StopFatoraQaid is not 1 and the TreeJardType
    ''' program setting is 1.
    ''' </summary>
    Private Shared Function ShouldCreateQaid(con As SqlConnection, tx As SqlTransaction, sheet As DataRow) As Boolean
        Return DataLong(sheet, "StopFatoraQaid") <> 1 AndAlso ProgramValue("TreeJardType", 0L) = 1L
    End Function

    ''' <summary>
    ''' Creates the journal header and two balancing lines between the store's account and the
    ''' shortage/surplus account. The side each account takes depends on whether the count found a
    ''' shortage.
    ''' </summary>
    Private Shared Function SaveQaid(con As SqlConnection, tx As SqlTransaction, request As SilaItemJardPostRequest, result As SilaItemJardPostResult, sheet As DataRow, countDate As DateTime) As Long
        ' The shortage/surplus account is resolved in order: the sheet, then the runtime tree row,
        ' then TblTreeStatic. The first positive value wins.
        Dim shortageTree As Long = DataLong(sheet, "TreeID_AjezFaiedStore")
        If shortageTree <= 0 Then shortageTree = RuntimeTreeValue("TreeID_AjezFaiedStore")
        If shortageTree <= 0 Then shortageTree = ToLong(Scalar(con, tx, "SELECT TOP(1) ISNULL(TreeID_AjezFaiedStore,0) FROM dbo.TblTreeStatic"))
        If shortageTree <= 0 Then Throw New Exception("حساب عجز وفائض المخزون غير مضبوط.")

        Dim storeTree As Long = ToLong(Scalar(con, tx, "SELECT TOP(1) ISNULL(StoreTreeID,0) FROM dbo.TblStore WHERE StoreID=@store_id",
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = request.StoreID}))
        If storeTree <= 0 Then Throw New Exception("حساب المخزن غير مضبوط في بطاقة المخزن.")

        Dim nowValue As DateTime = DateTime.Now
        Dim qaidValues As New Dictionary(Of String, Object) From {
            {"DocumentNo", result.DocumentNo}, {"DocumentType", request.SheetID}, {"DocumentID", result.FatoraID},
            {"DocumentDate", countDate.Date}, {"QaidDate", countDate.Date}, {"QaidNote", request.SheetName & " رقم: " & result.DocumentNo},
            {"ShiftID", request.ShiftID}, {"SaveDate", nowValue.Date}, {"SaveTime", nowValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
            {"SaveUser", CurrentUserNo()}, {"DocumentWait", 0}, {"Del", 0}, {"QaidDon", 0}
        }
        Dim cls As Byte = JournalClassification(con, tx, request, result)
        If cls > 0 Then qaidValues("DocumentClassification") = cls
        ' The generated QaidID links both lines to this header and is returned so Post can write
        ' it to TblFatora.
        Dim qaidId As Long = CLng(ToDecimal(InsertRow(con, tx, "TblQaidNo", qaidValues, "QaidID")))

        Dim c As VelratoInventoryCountResult = result.Calculation
        ' For a shortage the shortage account gets the value in ma and the store account in da; a
        ' surplus swaps them. Example: value 120 and a shortage put 120 in ma on the shortage
        ' account and 120 in da on the store account.
        If c.ShortageQuantity > 0D Then
            SaveQaidRow(con, tx, qaidId, request, result, shortageTree, c.AdjustmentValue, 0D, c.StatusName)
            SaveQaidRow(con, tx, qaidId, request, result, storeTree, 0D, c.AdjustmentValue, c.StatusName)
        Else
            SaveQaidRow(con, tx, qaidId, request, result, storeTree, c.AdjustmentValue, 0D, c.StatusName)
            SaveQaidRow(con, tx, qaidId, request, result, shortageTree, 0D, c.AdjustmentValue, c.StatusName)
        End If
        Return qaidId
    End Function

    ''' <summary>
    ''' One journal line. Currency and base amounts are equal because the exchange rate is written
    ''' as 1.
    ''' </summary>
    Private Shared Sub SaveQaidRow(con As SqlConnection, tx As SqlTransaction, qaidId As Long, request As SilaItemJardPostRequest, result As SilaItemJardPostResult, treeId As Long, ma As Decimal, da As Decimal, note As String)
        InsertRow(con, tx, "TblQaid", New Dictionary(Of String, Object) From {
            {"QaidID", qaidId}, {"DocumentType", request.SheetID}, {"DocumentID", result.FatoraID}, {"TreeID", treeId},
            {"TreeCostID", request.TreeCostID}, {"GarmetraAmalID", request.GarmetraAmalID}, {"GarmetraAmalHarakaType", request.GarmetraAmalHarakaType},
            {"Currma", ma}, {"Currda", da}, {"ma", ma}, {"da", da}, {"DocumentWait", 0}, {"Note", note}, {"RecNote", note},
            {"CurrID", CurrencyID()}, {"CurrSarf", 1D}, {"Del", 0}
        }, "")
    End Sub

    ''' <summary>
    ''' Reads the stored balance with locks. With an expiry date it sums the matching TblSlahiaDate
    ''' rows; otherwise it takes StoreMelsavel from the first TblStoreItem row. A missing row yields
    ''' 0.
    ''' </summary>
    Private Shared Function LoadCachedBalance(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahia As Date?) As Decimal
        If slahia.HasValue Then Return ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(ISNULL(SlahiaMelsavel,0)),0) FROM dbo.TblSlahiaDate WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND StoreID=@store_id AND SlahiaDate=@date",
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
            New SqlParameter("@date", SqlDbType.Date) With {.Value = slahia.Value.Date}))
        Return ToDecimal(Scalar(con, tx, "SELECT ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND StoreID=@store_id),0)",
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId}))
    End Function

    ''' <summary>
    ''' Authoritative balance: surplus minus shortage over the movement source from
    ''' SilaInventoryEffectiveMovementProjection. Waiting and deleted documents, sheets with
    ''' StopFatoraHaraka set, and sheets of the listed document types are excluded. Example:
    ''' surpluses 10 and 10 with a shortage of 3 give 17.
    ''' </summary>
    Private Shared Function LoadMovementBalance(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahia As Date?) As Decimal
        Dim sql As String = "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) FROM " & SilaInventoryEffectiveMovementProjection.ReadSource(con, tx) & " h " &
            "INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
            "INNER JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType " &
            "WHERE h.ItemID=@item_id AND h.StoreID=@store_id AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 " &
            "AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18)"
        If slahia.HasValue Then sql &= " AND h.SlahiaDate=@date"
        Dim params As New List(Of SqlParameter)
        params.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
        params.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
        If slahia.HasValue Then params.Add(New SqlParameter("@date", SqlDbType.Date) With {.Value = slahia.Value.Date})
        Return ToDecimal(Scalar(con, tx, sql, params.ToArray()))
    End Function

    ''' <summary>رصيد الفرع حتى تاريخ معين (يشمل حركات ذلك اليوم، ويستبعد حركة جرد معينة).</summary>
    Private Shared Function LoadMovementBalanceAsOf(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahia As Date?, asOfDate As DateTime, excludeFatoraId As Long, excludeSheetId As Long) As Decimal
        Dim sql As String = "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) FROM " & SilaInventoryEffectiveMovementProjection.ReadSource(con, tx) & " h " &
            "INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
            "INNER JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType " &
            "WHERE h.ItemID=@item_id AND h.StoreID=@store_id AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 " &
            "AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) AND CONVERT(date,f.DocumentDate)<=@as_of"
        If excludeFatoraId > 0 Then sql &= " AND NOT(f.FatoraID=@x_id AND f.DocumentType=@x_sheet)"
        If slahia.HasValue Then sql &= " AND h.SlahiaDate=@date"
        Dim params As New List(Of SqlParameter)
        params.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
        params.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
        params.Add(New SqlParameter("@as_of", SqlDbType.Date) With {.Value = asOfDate.Date})
        If excludeFatoraId > 0 Then
            params.Add(New SqlParameter("@x_id", SqlDbType.BigInt) With {.Value = excludeFatoraId})
            params.Add(New SqlParameter("@x_sheet", SqlDbType.BigInt) With {.Value = excludeSheetId})
        End If
        If slahia.HasValue Then params.Add(New SqlParameter("@date", SqlDbType.Date) With {.Value = slahia.Value.Date})
        Return ToDecimal(Scalar(con, tx, sql, params.ToArray()))
    End Function

    ''' <summary>
    ''' Three independent date gates, each skipped when its schema column is missing. The
    ''' fiscal-year database state must not be code 2. The count date must fall after the last
    ''' closed statement period, and not before the open year's start date.
    ''' </summary>
    Private Shared Sub ValidateCountDateOpenPeriod(con As SqlConnection, tx As SqlTransaction, countDate As DateTime)
        If ToLong(Scalar(con, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFiscalYearDatabaseState',N'StateCode') IS NULL THEN 0 ELSE (SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFiscalYearDatabaseState WHERE StateCode=2) THEN 1 ELSE 0 END) END")) = 1 Then
            Throw New Exception("قاعدة السنة المالية مقفلة؛ لا يمكن إضافة مستندات.")
        End If
        If ToLong(Scalar(con, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'TarheelCompleted') IS NULL OR COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'ToDate') IS NULL OR COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'Del') IS NULL THEN 0 ELSE 1 END")) = 1 Then
            Dim closedTo As Object = Scalar(con, tx, "SELECT MAX(ToDate) FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)=0 AND ISNULL(TarheelCompleted,0)=1")
            ' The boundary is inclusive: if the last closed period ends on day D, a count dated D
            ' is rejected and D+1 passes.
            If closedTo IsNot Nothing AndAlso closedTo IsNot DBNull.Value AndAlso countDate <= CDate(closedTo).Date Then
                Throw New Exception("تاريخ الجرد " & countDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " داخل فترة مالية مقفلة تنتهي " & CDate(closedTo).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ". اختر تاريخًا بعد نهاية آخر فترة مرحّلة.")
            End If
        End If
        If ToLong(Scalar(con, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'YearStartDate') IS NULL THEN 0 ELSE 1 END")) = 1 Then
            Dim openingDate As Object = Scalar(con, tx, "SELECT MAX(YearStartDate) FROM dbo.TblProgSetting")
            If openingDate IsNot Nothing AndAlso openingDate IsNot DBNull.Value AndAlso countDate < CDate(openingDate).Date Then
                Throw New Exception("تاريخ الجرد " & countDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " قبل بداية السنة المالية المفتوحة " & CDate(openingDate).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ". اختر تاريخًا داخل السنة المفتوحة.")
            End If
        End If
    End Sub

    ' كمية الدفتر (رصيد الفرع) لصنف/مخزن عند تاريخ معين — لتحديد كمية الدفتر في شاشة الجرد.
    Public Shared Function ReadBookBalanceAtDate(itemId As Long, storeId As Long, slahia As Date?, countDate As DateTime, excludeFatoraId As Long, excludeSheetId As Long) As Decimal
        If itemId <= 0 OrElse storeId <= 0 Then Return 0D
        Using con As New SqlConnection(ConnectionString())
            con.Open()
            Return LoadMovementBalanceAsOf(con, Nothing, itemId, storeId, slahia, countDate, excludeFatoraId, excludeSheetId)
        End Using
    End Function

    ''' <summary>
    ''' Returns Normal for a non-positive FatoraID or when the header column is absent; otherwise it
    ''' parses the highest stored level for that document.
    ''' </summary>
    Public Shared Function ReadClassification(fatoraId As Long, sheetId As Long) As SilaDocumentClassificationLevel
        If fatoraId <= 0 Then Return SilaDocumentClassificationLevel.Normal
        Using con As New SqlConnection(ConnectionString())
            con.Open()
            Return SilaDocumentClassification.Parse(Scalar(con, Nothing, "IF COL_LENGTH(N'dbo.TblFatora',N'DocumentClassification') IS NULL SELECT CONVERT(int,0) ELSE EXEC sys.sp_executesql N'SELECT CONVERT(int,ISNULL(MAX(DocumentClassification),0)) FROM dbo.TblFatora WHERE FatoraID=@f AND DocumentType=@s',N'@f bigint,@s bigint',@f=@fatora_id,@s=@sheet_id",
                New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId}))
        End Using
    End Function

    ' هل توجد حركة للصنف بعد تاريخ الجرد، مع استبعاد حركة الجرد نفسها.
    Public Shared Function HasMovementAfterDate(itemId As Long, storeId As Long, slahia As Date?, countDate As DateTime, excludeFatoraId As Long, excludeSheetId As Long) As Boolean
        If itemId <= 0 OrElse storeId <= 0 Then Return False
        Using con As New SqlConnection(ConnectionString())
            con.Open()
            Dim sql As String = "
SELECT COUNT(1)
FROM dbo.TblFatoraHaraka mh
INNER JOIN dbo.TblFatora mf ON mf.FatoraID=mh.FatoraID AND mf.DocumentType=mh.DocumentType
INNER JOIN dbo.TblSheet s ON s.SheetID=mh.DocumentType
WHERE mh.ItemID=@item_id AND mh.StoreID=@store_id AND ISNULL(mf.Del,0)<>1 AND ISNULL(mf.DocumentWait,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18)
  AND NOT(mf.FatoraID=@x_id AND mf.DocumentType=@x_sheet)
  AND CONVERT(date,mf.DocumentDate)>@as_of"
            If slahia.HasValue Then sql &= " AND mh.SlahiaDate=@date"
            Dim params As New List(Of SqlParameter) From {
                New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
                New SqlParameter("@x_id", SqlDbType.BigInt) With {.Value = excludeFatoraId},
                New SqlParameter("@x_sheet", SqlDbType.BigInt) With {.Value = excludeSheetId},
                New SqlParameter("@as_of", SqlDbType.Date) With {.Value = countDate.Date}
            }
            If slahia.HasValue Then params.Add(New SqlParameter("@date", SqlDbType.Date) With {.Value = slahia.Value.Date})
            Return ToLong(Scalar(con, Nothing, sql, params.ToArray())) > 0L
        End Using
    End Function

    ''' <summary>
    ''' For expiry-tracked items, four totals must agree within 0.0001: the cached store balance,
    ''' the movement balance, the sum of stored per-date balances, and the movement sum over rows
    ''' that carry a date.
    ''' </summary>
    Private Shared Sub ValidateExpiryAllocation(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, itemName As String)
        Dim bal = LoadCachedBalance(con, tx, itemId, storeId, Nothing)
        Dim base = LoadMovementBalance(con, tx, itemId, storeId, Nothing)
        If Math.Abs(bal - base) > 0.0001D Then Throw New Exception("رصيد الصنف " & itemName & " في المخزن لا يطابق سجل الحركات؛ عالج فرق الرصيد قبل الجرد.")
        Dim allocated = ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(ISNULL(SlahiaMelsavel,0)),0) FROM dbo.TblSlahiaDate WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND StoreID=@store_id",
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId}))
        Dim expired = ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) FROM " & SilaInventoryEffectiveMovementProjection.ReadSource(con, tx) & " h INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType INNER JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType WHERE h.ItemID=@item_id AND h.StoreID=@store_id AND h.SlahiaDate IS NOT NULL AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18)",
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId}))
        ' A movement balance above the dated movements means some stock has no expiry date.
        ' Example: balance 30 with dated movements 25 leaves 5 undated, so the count is refused.
        If Math.Abs(base - expired) > 0.0001D Then Throw New Exception("الصنف " & itemName & " مربوط بالصلاحية وتوجد له كمية غير موزعة على تواريخ صلاحية.")
        If Math.Abs(allocated - expired) > 0.0001D OrElse Math.Abs(bal - allocated) > 0.0001D Then Throw New Exception("مجموع أرصدة صلاحيات الصنف " & itemName & " لا يطابق رصيد المخزن أو سجل الحركات.")
    End Sub

    ''' <summary>
    ''' Rebuilds the cached totals from movements: the item-wide total in TblItem, the store row in
    ''' TblStoreItem and, when a date is given, the TblSlahiaDate row. Delete-then-insert leaves
    ''' exactly one row per key.
    ''' </summary>
    Private Shared Sub UpdateStockBalances(con As SqlConnection, tx As SqlTransaction, itemId As Long, storeId As Long, slahia As Date?)
        Dim itemTotal As Decimal = LoadMovementBalanceAllStores(con, tx, itemId)
        Execute(con, tx, "UPDATE dbo.TblItem SET ItemMelsavel=@balance WHERE ItemID=@item_id",
            New SqlParameter("@balance", SqlDbType.Decimal) With {.Value = itemTotal},
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
        Dim storeTotal As Decimal = LoadMovementBalance(con, tx, itemId, storeId, Nothing)
        Execute(con, tx, "DELETE FROM dbo.TblStoreItem WHERE ItemID=@item_id AND StoreID=@store_id",
            New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
        InsertRow(con, tx, "TblStoreItem", New Dictionary(Of String, Object) From {
            {"ItemID", itemId}, {"StoreID", storeId}, {"StoreMelsavel", storeTotal}
        }, "")
        If slahia.HasValue Then
            Dim expiryTotal As Decimal = LoadMovementBalance(con, tx, itemId, storeId, slahia)
            Execute(con, tx, "DELETE FROM dbo.TblSlahiaDate WHERE ItemID=@item_id AND StoreID=@store_id AND SlahiaDate=@date",
                New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
                New SqlParameter("@date", SqlDbType.Date) With {.Value = slahia.Value.Date})
            InsertRow(con, tx, "TblSlahiaDate", New Dictionary(Of String, Object) From {
                {"ItemID", itemId}, {"StoreID", storeId}, {"SlahiaDate", slahia.Value.Date}, {"SlahiaMelsavel", expiryTotal}
            }, "")
        End If
    End Sub

    ''' <summary>
    ''' Item balance across all stores, with the same document and sheet filters as the per-store
    ''' sum.
    ''' </summary>
    Private Shared Function LoadMovementBalanceAllStores(con As SqlConnection, tx As SqlTransaction, itemId As Long) As Decimal
        Dim sql As String = "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) FROM " & SilaInventoryEffectiveMovementProjection.ReadSource(con, tx) & " h " &
            "INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
            "INNER JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType " &
            "WHERE h.ItemID=@item_id AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 " &
            "AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18)"
        Return ToDecimal(Scalar(con, tx, sql, New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId}))
    End Function

    ''' <summary>
    ''' Skipped when no user row is loaded. A user pinned to a store (StoreID &gt; 0 with
    ''' ChangeStore 0) may only use that store; the cost centre works the same way. Missing Change*
    ''' columns default to 1, which allows any value.
    ''' </summary>
    Private Shared Sub ValidateUserScope(storeId As Long, treeCostId As Long)
        If TelvaBexModule.UserDr Is Nothing OrElse TelvaBexModule.UserDr.Table Is Nothing Then Return
        If RowLong(TelvaBexModule.UserDr, "StoreID", 0) > 0 AndAlso RowLong(TelvaBexModule.UserDr, "ChangeStore", 1) = 0 AndAlso RowLong(TelvaBexModule.UserDr, "StoreID", 0) <> storeId Then Throw New Exception("المخزن خارج صلاحية المستخدم.")
        If RowLong(TelvaBexModule.UserDr, "TreeCostID", 0) > 0 AndAlso RowLong(TelvaBexModule.UserDr, "ChangeTreeCost", 1) = 0 AndAlso RowLong(TelvaBexModule.UserDr, "TreeCostID", 0) <> treeCostId Then Throw New Exception("مركز التكلفة خارج صلاحية المستخدم.")
    End Sub

    ''' <summary>
    ''' Applies only to users flagged as shift employees. They must pass the currently open shift's
    ''' ID and have joined that shift.
    ''' </summary>
    Private Shared Sub ValidateOperationalShift(shiftId As Long)
        If Not SilaShiftService.IsCurrentUserShiftEmployee() Then Return
        Dim openShift = SilaShiftService.GetOpenShiftID(-1L)
        If openShift <= 0 OrElse shiftId <> openShift OrElse Not SilaShiftService.IsCurrentUserJoinedOpenShift(openShift, -1L) Then
            Throw New Exception("يجب أن تكون داخل وردية مفتوحة وصالحة قبل حفظ التسوية الجردية.")
        End If
    End Sub

    ''' <summary>
    ''' Builds a parameterised INSERT from only those keys that exist as columns, so optional fields
    ''' are dropped on databases without them. Nothing becomes DBNull, and column names are
    ''' bracket-escaped.
    ''' </summary>
    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As IDictionary(Of String, Object), outputColumn As String) As Object
        Dim cols As HashSet(Of String) = LoadColumns(con, tx, tableName)
        Dim fields As New List(Of String)
        Dim params As New List(Of String)
        Dim sqlParams As New List(Of SqlParameter)
        Dim index As Integer = 0
        For Each item As KeyValuePair(Of String, Object) In values
            If cols.Contains(item.Key) Then
                fields.Add("[" & item.Key.Replace("]", "]]") & "]")
                Dim name = "@p" & index.ToString(CultureInfo.InvariantCulture)
                params.Add(name)
                sqlParams.Add(New SqlParameter(name, If(item.Value Is Nothing, DBNull.Value, item.Value)))
                index += 1
            End If
        Next
        ' Throws when no key matches a column, which covers a missing table whose column set comes
        ' back empty.
        If fields.Count = 0 Then Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName & ".")
        Dim returnGeneratedId As Boolean = outputColumn <> "" AndAlso cols.Contains(outputColumn)
        ' OUTPUT INTO a table variable returns the generated ID even when the target table has
        ' triggers, which a bare OUTPUT clause does not allow.
        Dim sql As String = If(returnGeneratedId, "DECLARE @silaInsertedIds TABLE([ID] bigint); ", "") & "INSERT INTO [" & SafeTableName(tableName) & "](" & String.Join(",", fields.ToArray()) & ") "
        If returnGeneratedId Then sql &= "OUTPUT INSERTED.[" & outputColumn.Replace("]", "]]") & "] INTO @silaInsertedIds([ID]) "
        sql &= "VALUES(" & String.Join(",", params.ToArray()) & ");"
        If returnGeneratedId Then sql &= " SELECT [ID] FROM @silaInsertedIds;"
        Using cmd As New SqlCommand(sql, con, tx)
            cmd.Parameters.AddRange(sqlParams.ToArray())
            If returnGeneratedId Then Return cmd.ExecuteScalar()
            cmd.ExecuteNonQuery()
        End Using
        ' Returns Nothing when no ID was requested or the column is absent; callers converting it
        ' with ToDecimal then get 0.
        Return Nothing
    End Function

    ''' <summary>
    ''' Column lookup matches by TABLE_NAME only, in any schema, and compares names without regard
    ''' to case.
    ''' </summary>
    Private Shared Function LoadColumns(con As SqlConnection, tx As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim cols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@name", SqlDbType.NVarChar) With {.Value = SafeTableName(tableName)})
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    cols.Add(Convert.ToString(dr(0), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        Return cols
    End Function

    ''' <summary>
    ''' Shared query helper; tx may be Nothing for reads outside a transaction, and a DataTable is
    ''' always returned, possibly empty.
    ''' </summary>
    Private Shared Function Query(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Dim dt As New DataTable()
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    Private Shared Function Scalar(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Object
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub Execute(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter)
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Document number for a new posting, tried from the numbering series first.
    ''' </summary>
    Private Shared Function NextDocumentNo(con As SqlConnection, tx As SqlTransaction, sheetId As Long, fallbackId As Long) As String
        ' رقم العملية التالي وفق إعدادات سلسلة الأرقام؛ القيمة الاحتياطية تتبع طريقة الترقيم
        ' السابقة عند عدم وجود سلسلة أرقام للدفتر.
        Dim numbered As String = VelratoDocumentNumbering.TryAllocate(con, tx, sheetId, Nothing)
        If numbered IsNot Nothing Then Return numbered
        ' تجاوز الأرقام المعلَّمة في السلسلة ثم الحساب بعد آخر رقم مستند
        Dim lastNo As String = Convert.ToString(Scalar(con, tx, "SELECT TOP(1) DocumentNo FROM dbo.TblFatora WITH (UPDLOCK,HOLDLOCK) WHERE DocumentType=@sheet_id ORDER BY FatoraID DESC",
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId}), CultureInfo.InvariantCulture).Trim()
        lastNo = VelratoDocumentNumbering.LastSkippingMarked(con, tx, sheetId, lastNo, 0L)
        ' Increments the last run of digits while keeping its width and the surrounding text.
        ' Example: "INV-0099" gives "INV-0100" and "A9" gives "A10". Without digits the new
        ' FatoraID is used.
        Dim m As Match = Regex.Match(lastNo, "(\d+)(?!.*\d)")
        Dim value As Long
        If m.Success AndAlso Long.TryParse(m.Value, value) Then
            Return lastNo.Substring(0, m.Index) & (value + 1L).ToString(New String("0"c, m.Length), CultureInfo.InvariantCulture) & lastNo.Substring(m.Index + m.Length)
        End If
        Return fallbackId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The name must match TblFatoraJardNo or TblFatoraJardNo_&lt;digits&gt;, ignoring case, and
    ''' exist as a user table in dbo.
    ''' </summary>
    Private Shared Function IsValidNumberTable(con As SqlConnection, tx As SqlTransaction, tableName As String) As Boolean
        If Regex.IsMatch(tableName, "^TblFatoraJardNo(?:_[0-9]+)?$", RegexOptions.IgnoreCase) Then
            Return ToLong(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(@name,'U') IS NULL THEN 0 ELSE 1 END",
                New SqlParameter("@name", SqlDbType.NVarChar) With {.Value = "dbo." & tableName})) = 1L
        End If
        Return False
    End Function

    ''' <summary>
    ''' Strips brackets and accepts only ASCII letters, digits and underscore. Anything else,
    ''' including a null or blank value, throws.
    ''' </summary>
    Private Shared Function SafeTableName(value As String) As String
        Dim name As String = If(value, "").Trim().Replace("[", "").Replace("]", "")
        If Not Regex.IsMatch(name, "^[A-Za-z0-9_]+$") Then Throw New Exception("اسم جدول غير صالح.")
        Return name
    End Function

    ''' <summary>
    ''' Each call opens a new connection with the shared connection's string, so transactions here
    ''' never share the shared object's own connection.
    ''' </summary>
    Private Shared Function ConnectionString() As String
        If TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing Then Throw New Exception("الاتصال بقاعدة البيانات غير متاح.")
        Return TelvaBexModule.OBJ.SQLconn.ConnectionString
    End Function

    ''' <summary>
    ''' Falls back when the settings row or column is missing, or when reading it throws.
    ''' </summary>
    Private Shared Function ProgramValue(name As String, fallback As Long) As Long
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains(name) Then Return ToLong(ProgDr(name))
        Catch
        End Try
        Return fallback
    End Function

    Private Shared Function RuntimeTreeValue(name As String) As Long
        Try
            If TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains(name) Then Return ToLong(TreeDr(name))
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Falls back to currency 1 if the settings row is missing or the value cannot be read.
    ''' </summary>
    Private Shared Function CurrencyID() As Long
        Try
            Return ToLong(ProgDr("CurrID"))
        Catch
            Return 1L
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 when the user value cannot be converted. That skips the sheet group check and
    ''' makes 0 the saved user number.
    ''' </summary>
    Private Shared Function CurrentUserNo() As Long
        Try
            Return CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
        Catch
            Return 0L
        End Try
    End Function

    ''' <summary>
    ''' Missing columns read as 0; DBNull also becomes 0 through ToDecimal.
    ''' </summary>
    Private Shared Function DataLong(row As DataRow, name As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) Then Return 0L
        Return ToLong(row(name))
    End Function

    Private Shared Function DataDecimal(row As DataRow, name As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) Then Return 0D
        Return ToDecimal(row(name))
    End Function

    ''' <summary>
    ''' Unlike DataLong, the caller chooses the fallback for missing columns and DBNull, which lets
    ''' scope checks default to permissive values.
    ''' </summary>
    Private Shared Function RowLong(row As DataRow, name As String, fallback As Long) As Long
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(name) OrElse row(name) Is DBNull.Value Then Return fallback
        Return ToLong(row(name))
    End Function

    ''' <summary>
    ''' Truncates toward zero: 7.9 becomes 7 and −7.9 becomes −7.
    ''' </summary>
    Private Shared Function ToLong(value As Object) As Long
        Return CLng(Math.Truncate(ToDecimal(value)))
    End Function

    ''' <summary>
    ''' Tries invariant culture first, then the current culture. NumberStyles.Any accepts thousands
    ''' separators and currency symbols, and anything unparseable returns 0 instead of throwing.
    ''' </summary>
    Private Shared Function ToDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Dim result As Decimal
        If Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, result) Then Return result
        If Decimal.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, result) Then Return result
        Return 0D
    End Function

    ''' <summary>
    ''' A stored null matches only a request without a date; otherwise both dates are compared
    ''' without their time parts.
    ''' </summary>
    Private Shared Function SameDate(value As Object, expected As Date?) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return Not expected.HasValue
        Return expected.HasValue AndAlso CDate(value).Date = expected.Value.Date
    End Function

    ''' <summary>
    ''' One item/store/expiry combination whose cached balances must be rebuilt after its movements
    ''' change.
    ''' </summary>
    Private Class AffectedStockRow
        Public Property ItemID As Long
        Public Property StoreID As Long
        Public Property SlahiaDate As Date?
    End Class
End Class
