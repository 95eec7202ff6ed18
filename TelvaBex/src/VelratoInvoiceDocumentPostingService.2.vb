' Checks that posted invoice documents can safely be demoted to drafts or have their inventory
' recounted, then does that work inside serializable SQL Server transactions. One set of shared
' helpers compares the client's draft request with the stored header, expenses and manufacturing
' batch, and throws concurrency errors when unsaved edits are found. The public entry points read
' the header, check the caller's snapshot, change the document and journal state, rebuild stock
' and item cost for the affected items and stores, refresh account balances, and then capture a
' new snapshot before committing. Any failure rolls the transaction back and rethrows the original
' exception.
Imports System.Data.SqlClient

Public Partial NotInheritable Class SilaInvoiceDocumentPostingService

    ''' <summary>
    ''' Requires exactly ten matching rows: one for each listed trigger/table pair, where the
    ''' trigger is an enabled, object-level AFTER trigger in the dbo schema. A missing, disabled or
    ''' INSTEAD OF trigger lowers the count below ten, so no financial work happens until the
    ''' database is updated.
    ''' </summary>
    Private Shared Sub AssertEffectiveNativeProtection(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction)
        If Convert.ToInt32(Scalar(con, tx,
            "SELECT COUNT(*) " & _
            "FROM sys.triggers t " & _
            "JOIN (VALUES" & _
            "(N'trg_VelratoEffective_Fatora',N'TblFatora')," & _
            "(N'trg_VelratoEffective_Stock',N'TblFatoraHaraka')," & _
            "(N'trg_VelratoEffective_JournalHeader',N'TblQaidNo')," & _
            "(N'trg_VelratoEffective_JournalLines',N'TblQaid')," & _
            "(N'trg_VelratoEffective_CostLeg',N'TblInvoiceJournalCostLeg')," & _
            "(N'trg_VelratoEffective_Identity',N'TblInventoryEffectiveMovementLink')," & _
            "(N'trg_VelratoEffective_Revision',N'TblManufacturingSourceRevision')," & _
            "(N'trg_VelratoEffective_RevisionRow',N'TblManufacturingSourceRevisionRow')," & _
            "(N'trg_VelratoEffective_CountSession',N'TblItemJardMemo')," & _
            "(N'trg_VelratoEffective_CountLine',N'TblItemJardMemoLine')" & _
            ")v(n,p) ON t.name=v.n AND t.parent_id=OBJECT_ID(N'dbo.'+v.p) " & _
            "WHERE t.parent_class=1 AND t.is_disabled=0 AND t.is_instead_of_trigger=0 " & _
            "AND OBJECT_SCHEMA_NAME(t.object_id)=N'dbo'")) <> 10 Then
            Throw New InvalidOperationException(
                "حماية حركات التصحيح والجرد التاريخي تحتاج تحديث قاعدة البيانات قبل أي أثر مالي؛ " & _
                "بقيت المسودة كاملة.")
        End If
    End Sub

    ''' <summary>
    ''' Returns False whenever either side is DBNull, including when both are. Callers that treat
    ''' null-to-null as equal must skip that case before calling.
    ''' </summary>
    Private Shared Function SavedInvoiceDateEquals(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal column As String,
        ByVal stored As Object,
        ByVal proposed As Object) As Boolean
        If stored Is DBNull.Value OrElse proposed Is DBNull.Value Then
            Return False
        End If
        ' The stored value must already be a DateTime; the proposed value may be a string, which
        ' is parsed with the current culture.
        Dim savedDateTime As DateTime = CType(stored, DateTime)
        Dim proposedDateTime As DateTime =
            Convert.ToDateTime(proposed, System.Globalization.CultureInfo.CurrentCulture)
        If savedDateTime = proposedDateTime Then
            Return True
        End If
        ' When the full timestamps differ, the values still match if sys.columns reports the
        ' TblFatora column with system_type_id 40 and both fall on the same calendar day. For
        ' example, 5 May 10:00 and 5 May 00:00 match for such a column and fail for any other.
        Return Convert.ToInt32(Scalar(con, tx,
            "SELECT COUNT(*) FROM sys.columns " & _
            "WHERE object_id=OBJECT_ID(N'dbo.TblFatora') AND name=@column " & _
            "AND system_type_id=40", "@column", column)) = 1 AndAlso
            savedDateTime.Date = proposedDateTime.Date
    End Function

    ''' <summary>
    ''' Checks that every document field, expense line and manufacturing setting in the request
    ''' equals what is stored, so a review is never assigned over unsaved edits. The batch check
    ''' runs first, so batch mismatches surface as InvalidOperationException before any
    ''' DBConcurrencyException from this method.
    ''' </summary>
    Private Shared Sub AssertReviewDraftSaved(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal header As DataRow,
        ByVal request As SilaInvoicePostingRequest)
        AssertApprovedBatchUnchanged(con, tx, header, request)
        ' Workflow, lock, print and audit columns change without a user edit, so they are excluded
        ' from the comparison.
        Dim nonDocumentColumns As New HashSet(Of String)(
            {"DocumentWait", "Del", "FatoraBusy", "FatoraPrinted", "EditUser",
             "EditDate", "EditTime", "SaveDate", "SaveTime"},
            StringComparer.OrdinalIgnoreCase)
        For Each pair In request.HeaderValues
            ' Request keys that have no matching header column are ignored rather than treated as
            ' mismatches.
            If nonDocumentColumns.Contains(pair.Key) OrElse
                Not header.Table.Columns.Contains(pair.Key) Then Continue For
            Dim currentValue As Object = header(pair.Key)
            Dim proposedValue As Object = If(pair.Value, DBNull.Value)
            ' Both null counts as equal here, because SavedInvoiceDateEquals and the TimeSpan
            ' branch would otherwise report a mismatch.
            If currentValue Is DBNull.Value AndAlso proposedValue Is DBNull.Value Then Continue For
            Dim type As Type = header.Table.Columns(pair.Key).DataType
            Dim matches As Boolean
            If type Is GetType(String) Then
                matches = String.Equals(
                    Convert.ToString(currentValue, System.Globalization.CultureInfo.CurrentCulture),
                    Convert.ToString(proposedValue, System.Globalization.CultureInfo.CurrentCulture),
                    StringComparison.Ordinal)
            ElseIf type Is GetType(DateTime) Then
                matches = SavedInvoiceDateEquals(
                    con, tx, pair.Key, currentValue, proposedValue)
            ElseIf type Is GetType(TimeSpan) Then
                ' A TimeSpan field with a null on only one side never matches. A proposed string
                ' such as "08:30:00" is parsed with the current culture.
                matches = currentValue IsNot DBNull.Value AndAlso
                    proposedValue IsNot DBNull.Value AndAlso
                    CType(currentValue, TimeSpan) =
                        If(TypeOf proposedValue Is TimeSpan,
                           CType(proposedValue, TimeSpan),
                           TimeSpan.Parse(
                               Convert.ToString(proposedValue),
                               System.Globalization.CultureInfo.CurrentCulture))
            ElseIf type Is GetType(Byte()) Then
                matches = TypeOf currentValue Is Byte() AndAlso
                    TypeOf proposedValue Is Byte() AndAlso
                    CType(currentValue, Byte()).SequenceEqual(CType(proposedValue, Byte()))
            Else
                ' Every other type, numbers and booleans included, is compared as Decimal with
                ' DBNull read as 0, so a stored null and a proposed 0 count as equal.
                matches = Convert.ToDecimal(
                    If(currentValue Is DBNull.Value, 0D, currentValue),
                    System.Globalization.CultureInfo.CurrentCulture) =
                    Convert.ToDecimal(
                        If(proposedValue Is DBNull.Value, 0D, proposedValue),
                        System.Globalization.CultureInfo.CurrentCulture)
            End If
            If Not matches Then
                Throw New DBConcurrencyException(
                    "احفظ جميع تعديلات المسودة وأعد المعاينة قبل تكليف المراجعة؛ " & _
                    "لم تُفقد التعديلات غير المحفوظة.")
            End If
        Next

        ' A Nothing expense collection skips the expense check entirely, while an empty collection
        ' requires that no expense lines are stored.
        If request.Expenses IsNot Nothing Then
            Dim storedExpenses As List(Of VelratoInvoiceExpenseLine) =
                VelratoInvoiceExpenseService.LoadLines(
                    con, tx, request.FatoraID, request.SheetID)
            Dim proposedExpenses As List(Of VelratoInvoiceExpenseLine) =
                request.Expenses.ToList()
            ' Matching counts, combined with the per-line lookup below, catch added, removed and
            ' changed lines.
            If storedExpenses.Count <> proposedExpenses.Count Then
                Throw New DBConcurrencyException(
                    "احفظ مصاريف المسودة قبل تكليف المراجعة.")
            End If
            For Each proposed In proposedExpenses
                ' SingleOrDefault throws if two stored lines share an ExpenseID, and returns
                ' Nothing for an ID that has not been saved yet.
                Dim stored As VelratoInvoiceExpenseLine =
                    storedExpenses.SingleOrDefault(
                        Function(item As VelratoInvoiceExpenseLine) _
                            item.ExpenseID = proposed.ExpenseID)
                If stored Is Nothing OrElse
                    stored.TreeID <> proposed.TreeID OrElse
                    stored.CurrID <> proposed.CurrID OrElse
                    stored.CurrSarf <> proposed.CurrSarf OrElse
                    stored.CurrCredit <> proposed.CurrCredit OrElse
                    stored.SortOrder <> proposed.SortOrder OrElse
                    stored.SourceProductID <> proposed.SourceProductID OrElse
                    Not Object.Equals(stored.TemplateExpenseID, proposed.TemplateExpenseID) OrElse
                    If(stored.Note, "") <> If(proposed.Note, "") Then
                    Throw New DBConcurrencyException(
                        "احفظ جميع مصاريف المسودة وأعد المعاينة قبل تكليف المراجعة.")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Compares the stored manufacturing batch and key header fields with the request. The error
    ''' message depends on whether the document is still waiting: waiting drafts ask for a save and
    ''' a new preview, and approved documents ask for the approval to be undone first.
    ''' </summary>
    Private Shared Sub AssertApprovedBatchUnchanged(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal header As DataRow,
        ByVal request As SilaInvoicePostingRequest)
        Dim savedBatch As VelratoManufacturingBatchDocument =
            SilaManufacturingBatchService.Load(
                con, tx, request.FatoraID, request.SheetID, True)
        Dim waiting As Boolean =
            Number(header, "DocumentWait") = 1D
        Dim mismatchMessage As String =
            If(waiting,
               "احفظ تعديلات التصنيع في المسودة وأعد معاينة أثر التكلفة قبل الاعتماد.",
               "ألغِ اعتماد التصنيع قبل تعديل منتجاته أو توزيع تكلفته.")
        ' Batch-level settings are checked before the per-output loop, so a different output count
        ' fails early.
        If savedBatch.Outputs.Count <> request.ManufacturingOutputs.Count OrElse
           savedBatch.AllocationMode <> request.AllocationMode OrElse
           Not Object.Equals(savedBatch.DiscountPercent,
                            request.ManufacturingDiscountPercent) OrElse
           savedBatch.WorkOrderLoading <> request.WorkOrderLoading Then
            Throw New InvalidOperationException(mismatchMessage)
        End If

        For Each proposed In request.ManufacturingOutputs
            Dim saved As SilaManufacturingBatchOutput =
                savedBatch.Outputs.SingleOrDefault(
                    Function(item As SilaManufacturingBatchOutput) _
                        item.OutputLineID = proposed.OutputLineID
                )
            ' OverheadPercent counts only in percentage allocation mode. The manual overhead
            ' amount, the relative-value flag and the estimated unit price are compared in every
            ' mode because of how the parentheses group.
            If saved Is Nothing OrElse
               saved.ItemID <> proposed.ItemID OrElse
               saved.Quantity <> proposed.Quantity OrElse
               saved.UnitID <> proposed.UnitID OrElse
               saved.UnitFactor <> proposed.UnitFactor OrElse
               saved.StoreID <> proposed.StoreID OrElse
               saved.CostCenterID <> proposed.CostCenterID OrElse
               Not Object.Equals(saved.SlahiaDate, proposed.SlahiaDate) OrElse
               ((request.AllocationMode =
                    SilaInvoiceExpenseAllocationMode.ByPercentage AndAlso
                 saved.OverheadPercent <> proposed.OverheadPercent) OrElse
                (Not Object.Equals(
                    saved.ManualOverheadAmount,
                    proposed.ManualOverheadAmount) OrElse
                 saved.UseRelativeValueAllocation <>
                 proposed.UseRelativeValueAllocation OrElse
                 Not Nullable.Equals(saved.EstimatedUnitPrice,
                    proposed.EstimatedUnitPrice))) Then
                Throw New InvalidOperationException(mismatchMessage)
            End If
        Next

        ' These header fields drive costing. Dates are compared by calendar day only, and
        ' everything else is compared as Decimal with null read as 0.
        For Each name In {"DocumentDate", "CurrID", "CurrSarf", "StoreID",
                          "TreeID", "TreeCostID", "GarmetraAmalID",
                          "GarmetraAmalHarakaType", "CurrFatoraAlkhasm"}
            If request.HeaderValues.ContainsKey(name) AndAlso
                header.Table.Columns.Contains(name) Then
                Dim currentValue As Object =
                    If(header.IsNull(name), Nothing, header(name))
                Dim proposedRaw As Object = request.HeaderValues(name)
                Dim proposedValue As Object =
                    If(proposedRaw Is Nothing OrElse proposedRaw Is DBNull.Value,
                       Nothing, proposedRaw)
                If currentValue IsNot Nothing AndAlso
                   TypeOf currentValue Is DateTime Then
                    If Convert.ToDateTime(
                        proposedValue,
                        System.Globalization.CultureInfo.CurrentCulture).Date <>
                        CType(currentValue, DateTime).Date Then _
                        Throw New InvalidOperationException(mismatchMessage)
                ElseIf Convert.ToDecimal(
                    If(currentValue, CObj(0D)),
                    System.Globalization.CultureInfo.CurrentCulture) <>
                    Convert.ToDecimal(
                        If(proposedValue, CObj(0D)),
                        System.Globalization.CultureInfo.CurrentCulture) Then
                    Throw New InvalidOperationException(mismatchMessage)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves an approved sale or return document (form types 1 and 3) back to waiting state, unless
    ''' its journal can be shown to be still balanced for the same snapshot. In that case the
    ''' approved state is kept and committed unchanged.
    ''' </summary>
    Public Shared Function SuspendFailedLegacyPosting(ByVal connectionString As String,
                                                      ByVal invoice As Long,
                                                      ByVal sheet As Long,
                                                      ByVal formType As Integer,
                                                      ByVal qaid As Long,
                                                      ByVal expectedSnapshot As String,
                                                      ByVal costAsLastPurchase As Boolean,
                                                      ByVal baseCurrencyID As Long,
                                                      Optional ByVal previousApprovedSnapshot As String = Nothing) _
                                                      As VelratoInvoicePostingResult
        Select Case formType
            Case 1, 3
                If String.IsNullOrWhiteSpace(expectedSnapshot) Then _
                    Throw New ArgumentException("قراءة المستند السابقة مطلوبة لإعادة تعليقه.")
                Dim result As New VelratoInvoicePostingResult With {.QaidID = qaid, .BecameDraft = True}
                Using con As New SqlConnection(connectionString)
                    con.Open()
                    Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                        Try
                            Dim header As DataRow =
                                ReadHeader(con, tx, invoice, sheet, formType, False, True)
                            ' The header must still point to the journal the caller knows.
                            ' Otherwise another process has reposted the document.
                            If Convert.ToInt64(Number(header, "QaidID")) <> qaid Then _
                                Throw New DBConcurrencyException(
                                    "تغير ارتباط قيد الفاتورة؛ أعد تحميلها.")
                            AssertSnapshot(con, tx, invoice, sheet, formType, expectedSnapshot)
                            ' UPDLOCK and HOLDLOCK keep the journal header row locked for the rest
                            ' of the transaction. Exactly one live row that is not deleted and not
                            ' QaidDon must belong to this document.
                            If Convert.ToInt32(Scalar(con, tx,
                                "SELECT COUNT(*) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) " &
                                "WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet " &
                                "AND ISNULL(Del,0)=0 AND ISNULL(QaidDon,0)=0",
                                "@qaid", qaid, "@invoice", invoice, "@sheet", sheet)) <> 1 Then _
                                Throw New DBConcurrencyException(
                                    "تغيرت ملكية القيد أو أصبح مقفلًا؛ أعد تحميل المستند للمراجعة.")
                            ' Keeps the approved state only when the header is approved, the
                            ' caller's previous approved snapshot equals the current one, and the
                            ' live lines balance. The query returns 0 if any currency has a
                            ' non-zero net in its own amounts; otherwise it needs at least two
                            ' lines, a zero base net, and a zero net of currency amounts times
                            ' rate. Example: 100 debit and 100 credit in one currency at rate 1.5
                            ' gives 150 − 150 = 0, which returns 1.
                            If Number(header, "DocumentWait") = 0D AndAlso
                                Not String.IsNullOrWhiteSpace(previousApprovedSnapshot) AndAlso
                                String.Equals(previousApprovedSnapshot, expectedSnapshot,
                                              StringComparison.Ordinal) AndAlso
                                Convert.ToInt32(Scalar(con, tx,
                                    "IF EXISTS(SELECT CurrID FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND " &
                                    "DocumentID=@invoice AND DocumentType=@sheet AND ISNULL(DocumentWait,1)=0 AND ISNULL(Del,0)=0 " &
                                    "GROUP BY CurrID HAVING SUM(ISNULL(Currma,0)-ISNULL(Currda,0))<>0) " &
                                    "SELECT 0 ELSE SELECT CASE WHEN COUNT(*)>=2 AND ISNULL(SUM(ISNULL(ma,0)-ISNULL(da,0)),0)=0 AND " &
                                    "ISNULL(SUM(CAST((ISNULL(Currma,0)-ISNULL(Currda,0))*ISNULL(CurrSarf,0) AS decimal(28,8))),0)=0 " &
                                    "THEN 1 ELSE 0 END FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND DocumentID=@invoice " &
                                    "AND DocumentType=@sheet AND ISNULL(DocumentWait,1)=0 AND ISNULL(Del,0)=0",
                                    "@qaid", qaid, "@invoice", invoice, "@sheet", sheet)) = 1 Then
                                ' This path makes no writes and returns the original snapshot, so
                                ' the client's view stays valid.
                                result.BecameDraft = False : result.PreservedApprovedState = True
                                result.AccountID = Convert.ToInt64(Number(header, "TreeID"))
                                result.AccountCurrencyID = Convert.ToInt64(Number(header, "CurrID"))
                                result.AccountBalance = SilaInventoryAtomicOperations.ReadAccountBalance(
                                    result.AccountID, result.AccountCurrencyID, baseCurrencyID, con, tx)
                                result.DocumentSnapshot = expectedSnapshot
                                tx.Commit() : Return result
                            End If
                            Dim changes As New Dictionary(Of String, Object) From {{"DocumentWait", 1}}
                            ' BecameDraft is False when the document was already waiting, so the
                            ' call can be repeated safely. Payment fields are cleared only on the
                            ' actual transition.
                            result.BecameDraft = Number(header, "DocumentWait") <> 1D
                            If Number(header, "DocumentWait") <> 1D Then
                                For Each legacyPaymentFlag In New String() {
                                    "CurrFatoraAlmadfo", "CurrFatoraAlmadfoCard",
                                    "CurrFatoraAlbaqy", "FatoraAlmadfo",
                                    "FatoraAlmadfoCard", "FatoraAlbaqy"}
                                    ' Payment columns are zeroed only when the schema has them.
                                    If header.Table.Columns.Contains(legacyPaymentFlag) Then _
                                        changes(legacyPaymentFlag) = 0D
                                Next
                            End If
                            UpdateValues(con, tx, "TblFatora", "FatoraID", invoice,
                                         "DocumentType", sheet, changes)
                            ' Both the journal lines and the journal header are marked waiting, so
                            ' the header flag and the journal flag stay in step.
                            Execute(con, tx, "UPDATE dbo.TblQaid SET DocumentWait=1 " &
                                    "WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet; " &
                                    "UPDATE dbo.TblQaidNo SET DocumentWait=1 WHERE QaidID=@qaid " &
                                    "AND DocumentID=@invoice AND DocumentType=@sheet;",
                                    "@qaid", qaid, "@invoice", invoice, "@sheet", sheet)
                            ' The scope covers every item/store pair on the document's movement
                            ' lines plus every store already holding those items, so balances
                            ' elsewhere are rebuilt too.
                            Dim costScope As List(Of Long) =
                                SilaInventoryAtomicOperations.RefreshStockScope(
                                    Query(con, tx,
                                         "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka " &
                                         "WHERE FatoraID=@invoice AND DocumentType=@sheet UNION " &
                                         "SELECT ItemID,StoreID FROM dbo.TblStoreItem " &
                                         "WHERE ItemID IN(SELECT ItemID FROM dbo.TblFatoraHaraka " &
                                         "WHERE FatoraID=@invoice AND DocumentType=@sheet)",
                                         "@invoice", invoice, "@sheet", sheet),
                                    con, tx, False, invoice, sheet, False, False)
                            Dim costResults As Dictionary(Of Long, SilaItemCostRefreshResult) =
                                SilaItemCostService.RefreshItems(con, tx, costScope, costAsLastPurchase)
                            ' Results are checked in ascending item ID order, so the reported
                            ' error comes from the lowest failing item. An item missing from the
                            ' results raises KeyNotFoundException.
                            For Each itemID In costScope.OrderBy(Function(value) value)
                                Dim costResult As SilaItemCostRefreshResult = costResults(itemID)
                                If Not costResult.Success Then Throw New InvalidOperationException(costResult.ErrorMessage)
                            Next
                            ' Every account on the journal is refreshed after the state change.
                            ' Rows with a zero or negative TreeID are skipped.
                            For Each row As DataRow In Query(con, tx,
                                "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE QaidID=@qaid " &
                                "AND DocumentID=@invoice AND DocumentType=@sheet", "@qaid", qaid,
                                "@invoice", invoice, "@sheet", sheet).Select("", "TreeID")
                                If Number(row, "TreeID") > 0D Then _
                                    SilaInventoryAtomicOperations.RefreshAccount(
                                        CLng(row("TreeID")), con, tx)
                            Next
                            result.AccountID = Convert.ToInt64(Number(header, "TreeID"))
                            result.AccountCurrencyID = Convert.ToInt64(Number(header, "CurrID"))
                            result.AccountBalance = SilaInventoryAtomicOperations.ReadAccountBalance(
                                result.AccountID, result.AccountCurrencyID, baseCurrencyID, con, tx)
                            ' The snapshot is captured after all changes and before the commit, so
                            ' it describes exactly the committed state.
                            result.DocumentSnapshot = CaptureSnapshot(
                                con, tx, invoice, sheet, formType, True) : tx.Commit()
                        Catch
                            Try
                                ' A rollback failure is swallowed so that the original exception
                                ' is the one rethrown.
                                tx.Rollback()
                            Catch
                            End Try
                            Throw
                        End Try
                    End Using
                End Using
                Return result
            Case Else
                Throw New ArgumentException("نوع المستند لا يخص مسار البيع.")
        End Select
    End Function

    ''' <summary>
    ''' Recounts stock and cost for the document's items using the non-waiting movement scope.
    ''' </summary>
    Public Shared Function RefreshLegacyInventory(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal formType As Integer,
        ByVal costAsLastPurchase As Boolean,
        ByVal baseCurrencyID As Long,
        ByVal expectedSnapshot As String,
        Optional ByVal selectedItem As Long = 0L,
        Optional ByVal selectedStore As Long = 0L) As VelratoInvoicePostingResult
        Return RefreshLegacyInventoryCore(connectionString, invoice, sheet,
            formType, costAsLastPurchase, baseCurrencyID, expectedSnapshot,
            selectedItem, selectedStore, False)
    End Function

    ''' <summary>
    ''' Same as RefreshLegacyInventory, but passes includeWaiting = True so that waiting movements
    ''' are included in the stock scope.
    ''' </summary>
    Public Shared Function RefreshLegacyWaitingInventory(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal formType As Integer,
        ByVal costAsLastPurchase As Boolean,
        ByVal baseCurrencyID As Long,
        ByVal expectedSnapshot As String,
        Optional ByVal selectedItem As Long = 0L,
        Optional ByVal selectedStore As Long = 0L) As VelratoInvoicePostingResult
        Return RefreshLegacyInventoryCore(connectionString, invoice, sheet,
            formType, costAsLastPurchase, baseCurrencyID, expectedSnapshot,
            selectedItem, selectedStore, True)
    End Function

    Private Shared Function RefreshLegacyInventoryCore(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal formType As Integer,
        ByVal costAsLastPurchase As Boolean,
        ByVal baseCurrencyID As Long,
        ByVal expectedSnapshot As String,
        ByVal selectedItem As Long,
        ByVal selectedStore As Long,
        ByVal includeWaiting As Boolean) As VelratoInvoicePostingResult
        ' Only form types 1, 2, 3, 4, 6, 10, 14, 15 and 16 are accepted; any other value throws
        ' before a connection is opened.
        If formType <> 1 AndAlso formType <> 2 AndAlso formType <> 3 AndAlso formType <> 4 AndAlso
           formType <> 6 AndAlso formType <> 10 AndAlso formType <> 14 AndAlso formType <> 15 AndAlso formType <> 16 Then _
            Throw New ArgumentException("نوع المستند لا يدعم إعادة ترصيد الفاتورة.")
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim header As DataRow = ReadHeader(con, tx, invoice, sheet, formType, True, True)
                    ' The snapshot check is optional here: an empty or whitespace expectedSnapshot
                    ' skips it.
                    If Not String.IsNullOrWhiteSpace(expectedSnapshot) Then
                        AssertSnapshot(con, tx, invoice, sheet, formType, expectedSnapshot)
                    End If
                    ' The scope combines movement pairs, all stores of the movement items and all
                    ' stores of selectedItem. The explicit @item/@store pair is added only when
                    ' both are greater than 0, so the default of 0 adds nothing.
                    Dim itemScope As List(Of Long) =
                        SilaInventoryAtomicOperations.RefreshStockScope(
                            Query(con, tx,
                                  "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka " &
                                  "WHERE FatoraID=@invoice AND DocumentType=@sheet UNION " &
                                  "SELECT ItemID,StoreID FROM dbo.TblStoreItem WHERE ItemID=@item UNION " &
                                  "SELECT si.ItemID,si.StoreID FROM dbo.TblStoreItem si WHERE si.ItemID " &
                                  "IN(SELECT ItemID FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice " &
                                  "AND DocumentType=@sheet) UNION SELECT @item,@store " &
                                  "WHERE @item>0 AND @store>0",
                                  "@invoice", invoice, "@sheet", sheet,
                                  "@item", selectedItem, "@store", selectedStore),
                            con, tx, False, invoice, sheet, includeWaiting, False)
                    Dim costResults As Dictionary(Of Long, SilaItemCostRefreshResult) =
                        SilaItemCostService.RefreshItems(con, tx, itemScope, costAsLastPurchase)
                    For Each itemID In itemScope.OrderBy(Function(value) value)
                        Dim result As SilaItemCostRefreshResult = costResults(itemID)
                        If Not result.Success Then Throw New InvalidOperationException(result.ErrorMessage)
                    Next
                    Dim final As New VelratoInvoicePostingResult With {
                        .QaidID = Convert.ToInt64(Number(header, "QaidID")),
                        .AccountID = Convert.ToInt64(Number(header, "TreeID")),
                        .AccountCurrencyID = Convert.ToInt64(Number(header, "CurrID")),
                        .DocumentSnapshot = CaptureSnapshot(con, tx, invoice, sheet, formType, True)}
                    final.AccountBalance = SilaInventoryAtomicOperations.ReadAccountBalance(
                        final.AccountID, final.AccountCurrencyID, baseCurrencyID, con, tx)
                    ' The commit happens before the notification, so a notification failure can
                    ' never undo the recount.
                    tx.Commit()
                    ' Form type 14 is not reported to the backdated replay. For the others, errors
                    ' are ignored and a negative user number is passed as 0.
                    If formType <> 14 Then
                        Try
                            SilaBackdatedCostReplay.NotifySaved(
                                connectionString, invoice, sheet,
                                Math.Max(0L, VelratoWorkspaceAuthorizationService.CurrentUserNumber()))
                        Catch
                        End Try
                    End If
                    Return final
                Catch
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Moves the single production output line of a waiting manufacturing memo (form type 14) to
    ''' another store, then rebuilds stock for the old store and the new one.
    ''' </summary>
    Public Shared Sub ChangeOutputWarehouse(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal store As Long,
        Optional ByVal beforeCommit As Action = Nothing,
        Optional ByVal requireStoreAccount As Boolean = True,
        Optional ByVal expectedSnapshot As String = Nothing)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Dim header As DataRow = ReadHeader(con, tx, invoice, sheet, 14, False, True)
                ' The output store can only change while the memo is waiting; an approved memo
                ' must be unapproved first.
                If Number(header, "DocumentWait") <> 1D Then _
                    Throw New InvalidOperationException("ألغِ اعتماد مذكرة التصنيع قبل تغيير مخزن الإنتاج.")
                AssertSnapshot(con, tx, invoice, sheet, 14, expectedSnapshot)
                ' With requireStoreAccount set, StoreAccount handles validation. Otherwise the
                ' store only has to exist.
                If requireStoreAccount Then
                    StoreAccount(con, tx, store)
                ElseIf Convert.ToInt32(Scalar(con, tx,
                    "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@store", "@store", store)) <> 1 Then
                    Throw New InvalidOperationException("المخزن غير موجود.")
                End If
                ' The output line is locked until commit. Zero or several IsEntajRow lines throw,
                ' because the target line would be ambiguous.
                Dim lines As DataTable = Query(con, tx,
                    "SELECT IDNumber,ItemID,StoreID FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) " &
                    "WHERE FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1",
                    "@invoice", invoice, "@sheet", sheet)
                If lines.Rows.Count <> 1 Then _
                    Throw New InvalidOperationException("حركة المنتج النهائي غير محددة.")
                Execute(con, tx, "UPDATE dbo.TblFatoraHaraka SET StoreID=@store " &
                        "WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1",
                        "@store", store, "@line", lines.Rows(0)("IDNumber"),
                        "@invoice", invoice, "@sheet", sheet)
                ' The DataTable still holds the store read before the update, so the first refresh
                ' rebuilds the old store and the second rebuilds the new one only when they
                ' differ.
                Dim itemID As Long = CLng(lines.Rows(0)("ItemID"))
                SilaInventoryAtomicOperations.RefreshStock(itemID,
                    CLng(lines.Rows(0)("StoreID")), con, tx, True)
                If store <> CLng(lines.Rows(0)("StoreID")) Then _
                    SilaInventoryAtomicOperations.RefreshStock(itemID, store, con, tx, True)
                ' The callback runs inside the open transaction. If it throws, Commit is never
                ' reached and disposing the transaction rolls the changes back.
                If beforeCommit IsNot Nothing Then beforeCommit()
                tx.Commit()
            End Using
        End Using
    End Sub
End Class
