' Posts journal lines for an invoice into TblQaid, splits stock amounts across store ledger
' accounts, checks that the finished journal balances, and wraps the shared SQL plumbing.
' AddStockJournal picks per-account shares and calls AddJournal for each one. Form type 14 takes
' its shares from the stored material cost of each store; other forms take them from
' StockJournalShares. StockAccountSharesByWeight is a separate proportional splitter. All commands
' run on the caller's connection and transaction, so every insert joins one unit of work. Amounts
' are rounded to three decimals through Money, and ValidateJournal is meant to run after every
' line has been added.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
#Region "Journals"
    ''' <summary>
    ''' Writes one journal line in document currency. The base amount is authoritativeBase when
    ''' given, otherwise amount*rate, rounded. For example, amount 100 at rate 3.75 as a debit gives
    ''' Currma 100 and ma 375, with Currda and da 0. A credit puts the same values in Currda and da.
    ''' Passing authoritativeBase lets callers fix the base exactly, so split lines add up to a
    ''' stored cost.
    ''' </summary>
    Private Shared Sub AddJournal(con As SqlConnection, tx As SqlTransaction, qaid As Long, request As SilaInvoicePostingRequest, account As Long, center As Long, currency As Long, rate As Decimal, amount As Decimal, debit As Boolean, note As String, Optional authoritativeBase As Decimal? = Nothing, Optional trackWorkOrder As Boolean = False, Optional costRole As Integer = 0, Optional costStore As Long = 0, Optional costOutput As Long = 0)
        amount = Money(amount)
        ' A line with zero currency amount is still written when a non-zero base is supplied,
        ' because that base is kept even though its currency value rounds to zero.
        If amount = 0D AndAlso authoritativeBase.GetValueOrDefault() = 0D Then Return
        If amount < 0D OrElse account <= 0 Then Throw New InvalidOperationException("حساب أو مبلغ القيد غير صالح.")
        ' The account must match exactly one non-deleted tree row; a missing or duplicated account
        ' aborts the posting.
        If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", account)) <> 1 Then Throw New InvalidOperationException("حساب القيد غير موجود.")
        Execute(con, tx, "INSERT dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,CurrID,CurrSarf,Currma,Currda,ma,da,DocumentWait,Del,Note,GarmetraAmalID,GarmetraAmalHarakaType) " &
                "VALUES(@qaid,@sheet,@invoice,@tree,@center,@currency,@rate,@currma,@currda,@ma,@da,0,0,@note,@order,@ordertype)",
                "@qaid", qaid, "@sheet", request.SheetID, "@invoice", request.FatoraID, "@tree", account, "@center", center, "@currency", currency,
                "@rate", rate, "@currma", If(debit, amount, 0D), "@currda", If(debit, 0D, amount), "@ma", If(debit, Money(If(authoritativeBase.HasValue, authoritativeBase.Value, amount * rate)), 0D), "@da", If(debit, 0D, Money(If(authoritativeBase.HasValue, authoritativeBase.Value, amount * rate))), "@note", If(note, ""),
                "@order", If(trackWorkOrder, request.WorkOrderID, 0L), "@ordertype", If(trackWorkOrder, request.WorkOrderMovementType, 0))
        ' Only callers that pass a positive costRole get a cost-leg row.
        If costRole <= 0 Then Return
        ' Links the line just inserted through MAX(IDNumber) filtered by qaid, invoice and sheet,
        ' so it depends on that line having the highest IDNumber there. The insert is skipped if
        ' the table is absent, and store or output values of 0 are stored as NULL.
        Execute(con, tx,
            "IF OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg',N'U') IS NOT NULL " &
            "INSERT dbo.TblInvoiceJournalCostLeg(JournalLineID,QaidID,FatoraID,DocumentType,Role,StoreID,OutputLineID) " &
            "SELECT MAX(IDNumber),@qaid,@invoice,@sheet,@role,NULLIF(@store,0),NULLIF(@output,0) FROM dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet",
            "@qaid", qaid, "@invoice", request.FatoraID, "@sheet", request.SheetID, "@role", costRole, "@store", costStore, "@output", costOutput)
    End Sub
    Private Shared Sub AddStockJournal(con As SqlConnection, tx As SqlTransaction, qaid As Long, request As SilaInvoicePostingRequest, center As Long, currency As Long, rate As Decimal, total As Decimal, debit As Boolean, note As String)
        If total = 0D Then Return
        ' Form type 14 uses the InventoryCostTotal already saved on each non-output line, summed
        ' per store, instead of reallocating the total.
        If request.FormType = 14 Then
            Dim rows = Query(con, tx, "SELECT h.*,0 AS ItemType FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.IsEntajRow,0)<>1 ORDER BY h.IDNumber", "@invoice", request.FatoraID, "@sheet", request.SheetID)
            Dim materialBases As New SortedDictionary(Of Long, Decimal)
            Dim assigned As Decimal
            For Each row As DataRow In rows.Rows
                Dim store = CLng(Number(row, "StoreID")), materialCost = Number(row, "InventoryCostTotal")
                ' A negative line cost is rejected before it can offset other lines inside a store
                ' bucket.
                If materialCost < 0D Then Throw New InvalidOperationException("تكلفة حركة الخامات غير صحيحة.")
                If Not materialBases.ContainsKey(store) Then materialBases(store) = 0D
                materialBases(store) += materialCost
                assigned += materialCost
            Next
            ' The raw sum of line costs must equal the rounded total exactly; any difference
            ' throws instead of posting a partial or rebalanced entry.
            If assigned <> Money(total) Then Throw New InvalidOperationException("تكلفة الخامات المحفوظة لا تطابق صافي المذكرة؛ تراجعت العملية بالكامل.")
            For Each bucket In materialBases
                ' The stored cost goes in as the authoritative base, and the currency amount is
                ' derived from it. For example, store 7 with cost 375 at rate 3.75 posts 100 in
                ' currency and exactly 375 in base. Cost role 5 applies only when
                ' ManufacturingOutputs is set.
                If bucket.Value <> 0D Then AddJournal(con, tx, qaid, request, StoreAccount(con, tx, bucket.Key), center, currency, rate, Money(bucket.Value / rate), debit, note, bucket.Value, costRole:=If(request.ManufacturingOutputs Is Nothing, 0, 5), costStore:=bucket.Key)
            Next
            Return
        End If
        ' Other form types post one line per account share, and each share carries its own base
        ' amount so rounding stays inside StockJournalShares.
        For Each row In StockJournalShares(con, tx, request.FatoraID, request.SheetID, request.FormType, rate, total)
            AddJournal(con, tx, qaid, request, row.TreeID, center, currency, rate, row.CurrAmount, debit, note, row.BaseAmount)
        Next
    End Sub
    ''' <summary>
    ''' Splits totalBase over ledger accounts in proportion to a per-line weight. The weight is
    ''' either the line Sum or the inventory cost, falling back to ItemCost*Kmia. A line with no
    ''' store uses the header store, and a store with no tree account falls back to the header
    ''' store's account, then to 0.
    ''' </summary>
    Friend Shared Function StockAccountSharesByWeight(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, headerStore As Long, useLineSum As Boolean, totalBase As Decimal, rate As Decimal) As List(Of VelratoStockAccountShare)
        ' A non-positive rate is treated as 1 so the currency division cannot fail.
        If rate <= 0D Then rate = 1D
        Dim rows = Query(con, tx, "SELECT ISNULL(NULLIF(h.StoreID,0),@headerStore) AS LineStore,ISNULL(COALESCE(s.StoreTreeID,hs.StoreTreeID),0) AS TreeID," &
                         If(useLineSum, "ISNULL(h.[Sum],0)", "COALESCE(h.InventoryCostTotal,ISNULL(h.ItemCost,0)*ISNULL(h.Kmia,0))") &
                         " AS W FROM dbo.TblFatoraHaraka h LEFT JOIN dbo.TblStore s ON s.StoreID=NULLIF(h.StoreID,0) LEFT JOIN dbo.TblStore hs ON hs.StoreID=@headerStore " &
                         "WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.HideRow,0)=0 AND ISNULL(h.IsEntajRow,0)<>1",
                         "@headerStore", headerStore, "@invoice", invoice, "@sheet", sheet)
        Dim weights As New SortedDictionary(Of Long, Decimal), stores As New Dictionary(Of Long, HashSet(Of Long))
        Dim totalWeight As Decimal
        For Each row As DataRow In rows.Rows
            Dim tree = CLng(Number(row, "TreeID")), store = CLng(Number(row, "LineStore"))
            If Not weights.ContainsKey(tree) Then weights(tree) = 0D : stores(tree) = New HashSet(Of Long)
            weights(tree) += Number(row, "W")
            stores(tree).Add(store)
            totalWeight += Number(row, "W")
        Next
        ' No rows, zero total weight, a single account or a zero base all collapse into one share.
        ' That share gets the sole account found, or else the header store's account.
        If rows.Rows.Count = 0 OrElse totalWeight = 0D OrElse weights.Count = 1 OrElse Money(totalBase) = 0D Then
            Dim treeID = If(weights.Count = 1, 0L, HeaderStoreAccount(con, tx, headerStore))
            Dim storeID As Long = 0
            If weights.Count = 1 Then
                For Each key In weights.Keys
                    treeID = key
                    ' StoreID is filled only when the account's lines come from exactly one store;
                    ' otherwise it stays 0.
                    If stores(key).Count = 1 Then
                        For Each storeKey In stores(key) : storeID = storeKey : Next
                    End If
                Next
            End If
            Return New List(Of VelratoStockAccountShare) From {New VelratoStockAccountShare With {.TreeID = treeID, .StoreID = storeID, .BaseAmount = Money(totalBase), .CurrAmount = Money(totalBase / rate)}}
        End If
        Dim shares As New List(Of VelratoStockAccountShare)
        Dim largest As VelratoStockAccountShare = Nothing
        Dim largestTree As Long
        Dim largestWeight = Decimal.MinValue
        For Each pair In weights
            ' Shares are proportional and rounded separately. For example, totalBase 10 over three
            ' equal weights gives 3.333 each, which leaves 0.001 unassigned.
            Dim share As New VelratoStockAccountShare With {.TreeID = pair.Key, .BaseAmount = Money(totalBase * pair.Value / totalWeight)}
            If stores(pair.Key).Count = 1 Then
                For Each storeKey In stores(pair.Key) : share.StoreID = storeKey : Next
            End If
            shares.Add(share)
            ' With a strict >, ties go to the first key, which is the smallest tree ID because the
            ' dictionary is sorted.
            If pair.Value > largestWeight Then largestWeight = pair.Value : largestTree = pair.Key
        Next
        ' The rounding remainder goes to the largest share, so the bases sum exactly to
        ' Money(totalBase). In the example above, one share becomes 3.334.
        Dim baseRemainder = Money(totalBase)
        For Each share In shares
            baseRemainder -= share.BaseAmount
            If share.TreeID = largestTree Then largest = share
        Next
        If largest IsNot Nothing Then largest.BaseAmount += baseRemainder
        ' Currency amounts are derived from each adjusted base, and their own remainder also lands
        ' on the largest share, so they sum to Money(totalBase/rate).
        Dim currRemainder = Money(totalBase / rate)
        For Each share In shares
            share.CurrAmount = Money(share.BaseAmount / rate)
            currRemainder -= share.CurrAmount
        Next
        If largest IsNot Nothing Then largest.CurrAmount += currRemainder
        Return shares
    End Function
    ''' <summary>
    ''' This convenience overload opens its own connection and runs without a transaction.
    ''' </summary>
    Friend Shared Function StockAccountSharesByWeight(connectionString As String, invoice As Long, sheet As Long, headerStore As Long, useLineSum As Boolean, totalBase As Decimal, rate As Decimal) As List(Of VelratoStockAccountShare)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return StockAccountSharesByWeight(con, Nothing, invoice, sheet, headerStore, useLineSum, totalBase, rate)
        End Using
    End Function
    ''' <summary>
    ''' Returns 0 for a non-positive store ID or a missing or NULL StoreTreeID.
    ''' </summary>
    Private Shared Function HeaderStoreAccount(con As SqlConnection, tx As SqlTransaction, headerStore As Long) As Long
        If headerStore <= 0 Then Return 0
        Dim value = Scalar(con, tx, "SELECT StoreTreeID FROM dbo.TblStore WHERE StoreID=@id", "@id", headerStore)
        Return If(value Is Nothing OrElse value Is DBNull.Value, 0L, Convert.ToInt64(value))
    End Function
    ''' <summary>
    ''' Splits the stock total by line value through the expense allocator, then regroups the result
    ''' from stores into ledger accounts.
    ''' </summary>
    Friend Shared Function StockJournalShares(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, formType As Integer, rate As Decimal, total As Decimal) As List(Of VelratoStockAccountShare)
        If rate <= 0D Then rate = 1D
        total = Money(total)
        Dim rows = Query(con, tx, "SELECT h.*,0 AS ItemType FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.IsEntajRow,0)<>1 ORDER BY h.IDNumber", "@invoice", invoice, "@sheet", sheet)
        rows.Columns.Add("AllocationWeight", GetType(Decimal))
        For Each row As DataRow In rows.Rows
            Dim unitFactor = Number(row, "UnitKmia")
            ' A zero or missing unit factor would divide by zero in the weight, so it is rejected.
            If unitFactor <= 0D Then Throw New InvalidOperationException("معامل وحدة حركة المخزون غير صحيح.")
            Dim lineRate = Number(row, "CurrSarf")
            ' The header rate is written into this in-memory row only, so the allocator sees a
            ' usable rate; nothing is saved back.
            If lineRate <= 0D Then lineRate = rate : row("CurrSarf") = rate
            ' The weight is value in base terms per unit factor. For example, CurrSar 10 at line
            ' rate 3.75, Kmia 6 and UnitKmia 2 gives 112.5; without CurrSar it is
            ' Sar*Kmia/UnitKmia.
            row("AllocationWeight") = If(row.IsNull("CurrSar"), Number(row, "Sar") * Number(row, "Kmia") / unitFactor, Number(row, "CurrSar") * lineRate * Number(row, "Kmia") / unitFactor)
        Next
        ' ExpenseAllocated3 from the allocator holds each line's part of total, and those parts
        ' are summed per store below.
        Dim allocated = VelratoInvoiceExpenseService.PreviewAllocation(rows, total, SilaInvoiceExpenseAllocationMode.ByValue, True)
        Dim storeAmounts As New SortedDictionary(Of Long, Decimal)
        For Each row As DataRow In allocated.Rows
            Dim store = CLng(Number(row, "StoreID"))
            If Not storeAmounts.ContainsKey(store) Then storeAmounts(store) = 0D
            storeAmounts(store) += Number(row, "ExpenseAllocated3")
        Next
        Dim accountAmounts As New SortedDictionary(Of Long, Decimal), accountStores As New Dictionary(Of Long, HashSet(Of Long))
        ' Stores with nothing allocated are dropped, and stores that share one ledger account
        ' merge into a single amount.
        For Each pair In storeAmounts
            If pair.Value = 0D Then Continue For
            Dim account = StoreAccount(con, tx, pair.Key)
            If Not accountAmounts.ContainsKey(account) Then accountAmounts(account) = 0D : accountStores(account) = New HashSet(Of Long)
            accountAmounts(account) += pair.Value
            accountStores(account).Add(pair.Key)
        Next
        Dim shares As New List(Of VelratoStockAccountShare)
        Dim largest As VelratoStockAccountShare = Nothing
        Dim largestAmount = Decimal.MinValue
        For Each pair In accountAmounts
            If pair.Value = 0D Then Continue For
            ' The base amount is taken as the allocator produced it; only the currency side is
            ' rebalanced below.
            Dim share As New VelratoStockAccountShare With {.TreeID = pair.Key, .BaseAmount = pair.Value}
            If accountStores(pair.Key).Count = 1 Then
                For Each storeKey In accountStores(pair.Key) : share.StoreID = storeKey : Next
            End If
            shares.Add(share)
            If pair.Value > largestAmount Then largestAmount = pair.Value : largest = share
        Next
        ' Each account's currency amount is its base divided by the rate. The rounding remainder
        ' goes to the share with the largest base, so the currency lines total Money(total/rate).
        Dim currRemainder = Money(total / rate)
        For Each share In shares
            share.CurrAmount = Money(share.BaseAmount / rate)
            currRemainder -= share.CurrAmount
        Next
        If largest IsNot Nothing Then largest.CurrAmount += currRemainder
        Return shares
    End Function
    ''' <summary>
    ''' Sums base debits and credits over the journal's live, non-waiting lines. An empty journal,
    ''' or any difference between the two sums, throws.
    ''' </summary>
    Public Shared Sub ValidateJournal(con As SqlConnection, tx As SqlTransaction, qaid As Long)
        Dim totals = Query(con, tx, "SELECT COUNT(*) LineCount,ISNULL(SUM(ma),0) Debit,ISNULL(SUM(da),0) Credit FROM dbo.TblQaid WHERE QaidID=@id AND ISNULL(Del,0)<>1 AND DocumentWait=0", "@id", qaid)
        If Number(totals.Rows(0), "LineCount") = 0D OrElse Number(totals.Rows(0), "Debit") <> Number(totals.Rows(0), "Credit") Then Throw New InvalidOperationException("القيد المالي غير متوازن؛ تراجعت العملية بالكامل.")
    End Sub
#End Region
    Private Shared Function ContainsStock(rows As DataTable, item As Long, store As Long) As Boolean
        ' IDs are formatted with the invariant culture so the DataTable filter expression always
        ' receives plain digits.
        Return rows.Select($"ItemID={item.ToString(CultureInfo.InvariantCulture)} AND StoreID={store.ToString(CultureInfo.InvariantCulture)}").Length > 0
    End Function
    ''' <summary>
    ''' A missing column or a NULL value reads as 0, so callers cannot tell "absent" apart from
    ''' "zero".
    ''' </summary>
    Private Shared Function Number(row As DataRow, name As String) As Decimal
        Return If(row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name), Convert.ToDecimal(row(name), CultureInfo.InvariantCulture), 0D)
    End Function
    ''' <summary>
    ''' A missing column or a NULL value reads as an empty string.
    ''' </summary>
    Private Shared Function Text(row As DataRow, name As String) As String
        Return If(row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name), Convert.ToString(row(name), CultureInfo.CurrentCulture), "")
    End Function
    ''' <summary>
    ''' Rounds to three decimals with midpoints away from zero. For example, 1.2345 becomes 1.235
    ''' and -1.2345 becomes -1.235.
    ''' </summary>
    Private Shared Function Money(value As Decimal) As Decimal
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function
    ''' <summary>
    ''' Values alternate between parameter name and value, so the array length must be even. Nothing
    ''' is sent as DBNull, and decimals are pinned to precision 28 and scale 6 instead of being
    ''' inferred from each value.
    ''' </summary>
    Private Shared Function Command(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values As Object()) As SqlCommand
        Dim cmd As New SqlCommand(sql, con, tx) With {.CommandTimeout = 120}
        For i = 0 To values.Length - 1 Step 2
            Dim parameter = cmd.Parameters.AddWithValue(CStr(values(i)), If(values(i + 1), DBNull.Value))
            If TypeOf values(i + 1) Is Decimal Then parameter.Precision = 28 : parameter.Scale = 6
        Next
        Return cmd
    End Function
    Private Shared Function Query(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values As Object()) As DataTable
        Dim table As New DataTable
        ' The adapter uses the command as built, so the fill runs inside the caller's transaction.
        Using cmd = Command(con, tx, sql, values), adapter As New SqlDataAdapter(cmd) : adapter.Fill(table) : End Using
        Return table
    End Function
    Private Shared Function Scalar(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values As Object()) As Object
        Using cmd = Command(con, tx, sql, values) : Return cmd.ExecuteScalar : End Using
    End Function
    Private Shared Sub Execute(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values As Object())
        Using cmd = Command(con, tx, sql, values) : cmd.ExecuteNonQuery() : End Using
    End Sub
    ''' <summary>
    ''' Builds a parameterised UPDATE from a column-to-value map. Key and owner columns are skipped,
    ''' and identifiers are bracket-quoted with any ] doubled. The row must match both id and owner,
    ''' and exactly one row must change, or SQL error 51000 is raised. An empty map does nothing.
    ''' </summary>
    Private Shared Sub UpdateValues(con As SqlConnection, tx As SqlTransaction, table As String, key As String, id As Long, ownerKey As String, owner As Long, values As IDictionary(Of String, Object))
        Dim assignments As New List(Of String), args As New List(Of Object)
        For Each pair In values
            If pair.Key = key OrElse pair.Key = ownerKey Then Continue For
            Dim parameter = "@p" & assignments.Count.ToString(CultureInfo.InvariantCulture)
            assignments.Add("[" & pair.Key.Replace("]", "]]") & "]=" & parameter)
            args.Add(parameter) : args.Add(pair.Value)
        Next
        If assignments.Count = 0 Then Return
        args.Add("@id") : args.Add(id) : args.Add("@owner") : args.Add(owner)
        Execute(con, tx, "UPDATE dbo.[" & table.Replace("]", "]]") & "] SET " & String.Join(",", assignments) & " WHERE [" & key.Replace("]", "]]") & "]=@id AND [" & ownerKey.Replace("]", "]]") & "]=@owner; IF @@ROWCOUNT<>1 THROW 51000,N'تغير المستند أثناء الحفظ.',1;", args.ToArray())
    End Sub
    ''' <summary>
    ''' Checks that the current actor may view an effect-withdrawal preview. The preview's invoice
    ''' must have exactly one accepted correction book. Every source movement is reloaded under
    ''' HOLDLOCK, which holds its locks until the transaction ends. The whole set is then checked
    ''' against the correction permission for that book.
    ''' </summary>
    Friend Shared Sub AuthorizeEffectiveWithdrawalPreviewWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, preview As VelratoInventoryValuationPreview)
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse authority.Actor <= 0 Then Throw New UnauthorizedAccessException("تعذر التقاط سياق عرض سحب الأثر.")
        Dim header = ReadHeader(con, tx, invoice, sheet, 14, True, True)
        Dim correctionLinks = Query(con, tx, "SELECT DISTINCT NativeDocumentType FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1", "@id", invoice, "@sheet", sheet)
        If correctionLinks.Rows.Count <> 1 Then Throw New InvalidOperationException("يلزم اختيار دفتر دورة التصحيح المحفوظة قبل عرض سحب أثرها.")
        Dim correctionBook = Query(con, tx, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@id", "@id", correctionLinks.Rows(0)(0))
        ' TOP(0) yields an empty table with the movement schema, so rows from different sources
        ' can be imported into it.
        Dim sourceRows = Query(con, tx, "SELECT TOP(0) * FROM dbo.TblFatoraHaraka")
        For Each row As DataRow In preview.EffectiveChanges.Rows
            ' A negative MovementID stands for a zero-count movement and is rebuilt from the
            ' template service using the positive ID. Other IDs are reread, filtered by their
            ' source invoice and sheet.
            Dim movement = If(CLng(row("MovementID")) < 0,
                SilaItemJardMemoService.BuildZeroCountMovementTemplate(con, tx, -CLng(row("MovementID"))),
                Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet", "@id", row("MovementID"), "@invoice", row("SourceFatoraID"), "@sheet", row("SourceDocumentType")))
            ' Anything other than exactly one row means the source changed since the preview was
            ' built, so a concurrency exception is raised.
            If movement.Rows.Count <> 1 Then Throw New DBConcurrencyException("تغير أحد مصادر معاينة سحب الأثر.")
            sourceRows.ImportRow(movement.Rows(0))
        Next
        If correctionBook.Rows.Count <> 1 OrElse Not authority.AllowsManufacturingCorrection(con, tx, header, correctionBook.Rows(0), sourceRows, Nothing, "Source", False) Then Throw New UnauthorizedAccessException("لا تتوفر صلاحية عرض جميع مصادر سحب الأثر ودفتره الحالي.")
    End Sub
End Class
