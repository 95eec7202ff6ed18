' Posts and cancels the journal entry that accrues technicians' wages for a marble invoice, always
' inside the caller's open transaction and after taking the invoice posting lock.
' SynchronizeAccrual reads the invoice, its wage operation lines and any cut lines, checks each
' against the invoice rows, and sums amounts per technician account in invoice currency and base
' currency. A TblMarbleAccrual row links the invoice to its journal header, book and document
' number, and stores a fingerprint. When the fingerprint and journal still match, nothing is
' rewritten; otherwise the journal lines are rebuilt and the wages are saved back. Cancelling
' soft-deletes the journal and marks the accrual deleted, but keeps its journal identity so a
' later sync reuses the same header.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>يرحل مصنعيات الفنيين من المقاسات بعملة الفاتورة ثم يحسبها بدقة عملية واحدة بعملة الأساس.</summary>
    Public Function SynchronizeAccrual(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, baseCurrencyID As Long) As SilaMarbleAccrualResult
        ' Every read and write below depends on the posting lock taken here, so it must stay
        ' first.
        RequireTransaction(con, tx) : AssertContext() : SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        Dim inv = ReadInvoice(con, tx, invoice, sheet, True)
        ' Only invoice form types 1 and 3 are handled; any other type returns an empty result and
        ' leaves existing accruals untouched.
        If N(inv, "DocumentFormType") <> 1 AndAlso N(inv, "DocumentFormType") <> 3 Then Return New SilaMarbleAccrualResult()
        RequireDocumentPermission(inv, "Approve")
        If Not B(inv, "HasMarbleDetails") Then Throw New InvalidOperationException("الفاتورة غير مرتبطة بمقاسات الرخام.")
        ' A waiting (nonzero DocumentWait) invoice must carry no accrual, so any existing one is
        ' cancelled instead of posted.
        If N(inv, "DocumentWait") <> 0D Then
            CancelAccrualCore(con, tx, invoice, sheet) : Return New SilaMarbleAccrualResult()
        End If
        Dim currency = L(inv, "CurrID"), rate = N(inv, "CurrSarf")
        If currency <= 0 OrElse rate <= 0D OrElse baseCurrencyID <= 0 Then Throw New InvalidOperationException("عملة الفاتورة أو سعر الصرف غير صالح.")
        Dim operations = ReadAccrualOperations(con, tx, invoice, sheet)
        ' The join in ReadAccrualOperations drops lines whose group is deleted or whose invoice
        ' row is missing or hidden, so a count mismatch against the live operation rows means
        ' links were broken elsewhere, and posting stops.
        If CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblMarbleOperation WHERE FatoraID=@invoice AND DocumentType=@sheet AND Del=0", "@invoice", invoice, "@sheet", sheet)) <> operations.Rows.Count Then Throw New DBConcurrencyException("سطر مصنعية حُذف خارج محرر الرخام؛ راجع ارتباط المقاسات قبل الاعتماد.")
        Dim cutLines As DataTable = Nothing
        ' cutLines stays Nothing when the cut schema is absent or no cut is active, which later
        ' skips cut accumulation, fingerprinting of cuts and persistence.
        If CutWageSchemaReady(con, tx) Then
            Dim activeCutCount = CountActiveCuts(con, tx, invoice, sheet)
            If activeCutCount > 0 Then
                cutLines = ReadAccrualCuts(con, tx, invoice, sheet)
                If activeCutCount <> cutLines.Rows.Count Then Throw New DBConcurrencyException("سطر القص ارتبط بخام حُذف خارج محرر الرخام؛ راجع ارتباط المقاسات قبل الاعتماد.")
            End If
        End If
        ' With nothing to accrue, any earlier journal is cancelled rather than left stale.
        If operations.Rows.Count = 0 AndAlso cutLines Is Nothing Then CancelAccrualCore(con, tx, invoice, sheet) : Return New SilaMarbleAccrualResult()
        ' Uses the first global settings row (ProgGroupNo null or 0, lowest IDNumber) and locks it
        ' for the transaction.
        Dim progRow = Query(con, tx, "SELECT TOP(1) MarbleExpenseTreeID,MarbleJournalSheetID FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber").Rows(0)
        Dim expenseTree = L(progRow, "MarbleExpenseTreeID")
        If expenseTree <= 0 Then Throw New InvalidOperationException("حدد حساب مصروف المصنعيات من زر «إعدادات الرخام» في شريط الفواتير قبل اعتماد فاتورة الرخام.")
        ValidateAccount(con, tx, expenseTree)
        Dim accrualRows = Query(con, tx, "SELECT * FROM dbo.TblMarbleAccrual WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
        Dim accrual = If(accrualRows.Rows.Count = 0, Nothing, accrualRows.Rows(0))
        Dim configuredJournal = L(progRow, "MarbleJournalSheetID")
        ' Once a journal exists, it stays in the book recorded on the accrual; only a first
        ' posting uses the configured book.
        Dim journalSheet = If(accrual IsNot Nothing AndAlso L(accrual, "QaidID") > 0, L(accrual, "JournalSheetID"), configuredJournal)
        ' Example: posted in book 5 with settings now pointing to book 7 throws; settings at 0
        ' keep book 5.
        If configuredJournal > 0 AndAlso accrual IsNot Nothing AndAlso L(accrual, "QaidID") > 0 AndAlso journalSheet <> configuredJournal Then Throw New InvalidOperationException("دفتر استحقاق هذه الفاتورة يختلف عن الإعداد الحالي؛ لا يمكن نقل القيد تلقائيًا.")
        ' With no book requested, ResolveJournalBook accepts only a single eligible book, and its
        ' SheetID replaces the requested value.
        Dim book = ResolveJournalBook(con, tx, journalSheet) : journalSheet = L(book, "SheetID")
        ' Keyed by technician account; the sorted order fixes the order in which credit lines are
        ' inserted.
        Dim accruals As New SortedDictionary(Of Long, Decimal), costs As New SortedDictionary(Of Long, Decimal), totalCurrency As Decimal, totalBase As Decimal
        ' Form type 3 negates every wage, which flips debit and credit sides in
        ' AddWorkerJournalLine.
        Dim polarity = If(N(inv, "DocumentFormType") = 3, -1D, 1D)
        For Each row As DataRow In operations.Rows
            ' Exact equality is required, so a line saved under a different rate blocks posting
            ' until reloaded.
            If L(row, "ActualCurrencyID") <> currency OrElse N(row, "ActualExchangeRate") <> rate Then Throw New DBConcurrencyException("عملة سطر المصنعية لا تطابق الفاتورة؛ أعد تحميلها قبل الاعتماد.")
            ValidatePersistedOperation(row) : Dim worker = L(row, "TechnicianTreeID")
            If worker = expenseTree Then Throw New InvalidOperationException("حساب الفني لا يكون حساب مصروف المصنعية نفسه.")
            ValidateAccount(con, tx, worker)
            ' The allocated base sales minus discount is converted back to invoice currency:
            ' SalesBase 300, DiscountBase 30, rate 3.75 gives 72.
            Dim net = (N(row, "SalesBase") - N(row, "DiscountBase")) / rate : Dim wageType = CType(Convert.ToInt32(N(row, "WageKind")), SilaMarbleRateKind)
            ' The currency amount is checked with the invoice rate so that its base equivalent
            ' also stays within the journal money bound.
            Dim amount = VelratoMarbleMath.CalculateWageAmounts(wageType, N(row, "WageRate"), N(row, "WageQuantity"), net, rate, polarity) : Dim currencyAmount = amount.CurrencyAmount : ValidateJournalMoney(currencyAmount, rate) : Dim baseAmount = amount.BaseAmount
            If Not accruals.ContainsKey(worker) Then accruals.Add(worker, 0D) : costs.Add(worker, 0D)
            ' The computed net and wages are written onto the in-memory rows and saved to
            ' TblMarbleOperation only after the journal is verified.
            accruals(worker) += currencyAmount : costs(worker) += baseAmount : totalCurrency += currencyAmount : totalBase += baseAmount : row("NetServiceCurrency") = net : row("WageCurrency") = currencyAmount : row("WageBase") = baseAmount
        Next
        ' Cut wages are added into the same per-technician maps and totals, with the expense
        ' account passed in for comparison.
        If cutLines IsNot Nothing Then AccumulateCutWages(con, tx, cutLines, currency, rate, polarity, expenseTree, accruals, costs, totalCurrency, totalBase)
        ValidateJournalMoney(totalCurrency, 1D) : ValidateJournalMoney(totalBase, 1D)
        Dim fingerprint = AccrualFingerprint(operations, inv, expenseTree, journalSheet, cutLines)
        Dim qaidID = If(accrual Is Nothing, 0L, L(accrual, "QaidID")), repeated As New SilaMarbleAccrualResult() With {.QaidID = qaidID, .TotalBase = totalBase, .TotalCurrency = totalCurrency}
        ' A posted, undeleted accrual whose fingerprint matches the current inputs is a repeat
        ' approval; the journal is only verified, not rewritten.
        If accrual IsNot Nothing AndAlso B(accrual, "Posted") AndAlso N(accrual, "Del") = 0D AndAlso Not accrual.IsNull("Fingerprint") AndAlso fingerprint.SequenceEqual(CType(accrual("Fingerprint"), Byte())) Then
            ValidateJournalOwnership(con, tx, accrual)
            ' A matching fingerprint with a non-matching journal means the entry was edited
            ' elsewhere, so it is reported instead of overwritten.
            If JournalMatches(con, tx, qaidID, accruals, costs, expenseTree, currency, rate, totalCurrency, totalBase) Then repeated.WasUnchanged = True : Return repeated
            Throw New DBConcurrencyException("قيد مصنعية الفني لا يطابق الاستحقاق المحفوظ؛ راجعه قبل إعادة الاعتماد.")
        End If
        Dim accrualID = If(accrual Is Nothing, CLng(Scalar(con, tx, "INSERT dbo.TblMarbleAccrual(FatoraID,DocumentType,SaveUser,SaveDate,SaveTime,Del) VALUES(@invoice,@sheet,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0); SELECT CONVERT(bigint,SCOPE_IDENTITY());", "@invoice", invoice, "@sheet", sheet, "@user", _actorID)), L(accrual, "AccrualID"))
        Dim touchedTrees As New HashSet(Of Long)
        Dim document As Long
        ' A journal that already exists keeps its QaidID and document number; its lines are
        ' replaced, and the accounts they used are kept so those balances are refreshed even if
        ' dropped.
        If qaidID > 0 Then
            ValidateJournalOwnership(con, tx, accrual) : document = L(accrual, "JournalDocumentID")
            For Each oldTree As DataRow In Query(con, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid", "@qaid", qaidID).Rows : touchedTrees.Add(L(oldTree, "TreeID")) : Next
            Execute(con, tx, "DELETE dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@document AND DocumentType=@book", "@qaid", qaidID, "@document", document, "@book", journalSheet)
        Else
            ' A first posting draws a new number from the book's numbering table and creates the
            ' header.
            document = AllocateJournalNumber(con, tx, T(book, "TblNoName"))
            qaidID = CLng(Scalar(con, tx, "INSERT dbo.TblQaidNo(DocumentType,DocumentID,DocumentDate,DocumentNo,QaidNote,DocumentWait,SaveUser,SaveDate,SaveTime,Del,QaidDon,ShiftID) VALUES(@book,@document,@date,@no,@note,0,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0,0,@shift); SELECT CONVERT(bigint,SCOPE_IDENTITY());", "@book", journalSheet, "@document", document, "@date", inv("DocumentDate"), "@no", document.ToString(Globalization.CultureInfo.InvariantCulture), "@note", "استحقاق مصنعيات الرخام - فاتورة " & T(inv, "DocumentNo"), "@user", _actorID, "@shift", L(inv, "ShiftID")))
        End If
        ' Applied to both branches: revives a soft-deleted header and refreshes date, note and
        ' shift from the invoice.
        Execute(con, tx, "UPDATE dbo.TblQaidNo SET DocumentDate=@date,DocumentWait=0,Del=0,QaidNote=@note,ShiftID=@shift,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE QaidID=@qaid AND DocumentID=@document AND DocumentType=@book", "@date", inv("DocumentDate"), "@note", "استحقاق مصنعيات الرخام - فاتورة " & T(inv, "DocumentNo"), "@shift", L(inv, "ShiftID"), "@user", _actorID, "@qaid", qaidID, "@document", document, "@book", journalSheet)
        Dim note = "مصنعية رخام - فاتورة " & T(inv, "DocumentNo")
        ' The expense line carries the totals and each technician line the opposite side, so the
        ' entry balances: wages 50 and 30 give an 80 expense debit and credits of 50 and 30.
        AddWorkerJournalLine(con, tx, qaidID, journalSheet, document, expenseTree, L(inv, "TreeCostID"), currency, rate, totalCurrency, totalBase, True, note)
        For Each workerKey In accruals.Keys : AddWorkerJournalLine(con, tx, qaidID, journalSheet, document, workerKey, L(inv, "TreeCostID"), currency, rate, accruals(workerKey), costs(workerKey), False, note) : Next
        ' Re-reads the saved lines and compares them with the computed maps, catching lines that
        ' were skipped or rejected.
        If Not JournalMatches(con, tx, qaidID, accruals, costs, expenseTree, currency, rate, totalCurrency, totalBase) Then Throw New InvalidOperationException("قيد مصنعية الفني غير متوازن أو لم يحفظ بالكامل.")
        For Each row As DataRow In operations.Rows
            Execute(con, tx, "UPDATE dbo.TblMarbleOperation SET NetServiceCurrency=@net,WageCurrency=@wage,WageBase=@base WHERE OperationID=@operation AND FatoraID=@invoice AND DocumentType=@sheet AND Del=0", "@net", N(row, "NetServiceCurrency"), "@wage", N(row, "WageCurrency"), "@base", N(row, "WageBase"), "@operation", row("OperationID"), "@invoice", invoice, "@sheet", sheet)
        Next
        If cutLines IsNot Nothing Then PersistCutWages(con, tx, cutLines, invoice, sheet)
        Execute(con, tx, "UPDATE dbo.TblMarbleAccrual SET QaidID=@qaid,JournalSheetID=@book,JournalDocumentID=@document,Fingerprint=@hash,Posted=1,Del=0,TotalCurrency=@currencyTotal,TotalBase=@baseTotal,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE AccrualID=@accrual AND FatoraID=@invoice AND DocumentType=@sheet", "@qaid", qaidID, "@book", journalSheet, "@document", document, "@hash", fingerprint, "@currencyTotal", totalCurrency, "@baseTotal", totalBase, "@user", _actorID, "@accrual", accrualID, "@invoice", invoice, "@sheet", sheet)
        touchedTrees.Add(expenseTree)
        For Each treeKey In accruals.Keys : touchedTrees.Add(treeKey) : Next
        ' Each account is refreshed once, in ascending order, covering both old and new lines.
        For Each treeKey In touchedTrees.OrderBy(Function(value) value) : SilaInventoryAtomicOperations.RefreshAccount(treeKey, con, tx) : Next
        AssertContext() : repeated.QaidID = qaidID : Return repeated
    End Function

    ''' <summary>يفك ناتج اعتماد المصنعيات من قيود الفاتورة والفنيين بترتيب واحد ويضبط كل رصيد مرة واحدة.</summary>
    Public Sub CancelAccrual(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long)
        RequireTransaction(con, tx) : AssertContext() : SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' Locks the invoice row and accepts only form types 1 and 3 in allowed books, so other
        ' documents report as not found.
        Dim invoices = Query(con, tx, "SELECT f.*,s.DocumentType AS DocumentFormType FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType IN(1,3) " & FendaTraedAssetPostingService.AllowedBookFilter("s.SheetID"), "@invoice", invoice, "@sheet", sheet)
        If invoices.Rows.Count <> 1 Then Throw New InvalidOperationException("فاتورة الرخام غير موجودة.")
        ' A soft-deleted invoice needs Delete permission to cancel; a live one needs Edit.
        RequireDocumentPermission(invoices.Rows(0), If(N(invoices.Rows(0), "Del") = 1D, "Delete", "Edit"))
        CancelAccrualCore(con, tx, invoice, sheet) : AssertContext()
    End Sub

    Private Sub CancelAccrualCore(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long)
        Dim rows = Query(con, tx, "SELECT * FROM dbo.TblMarbleAccrual WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
        ' An invoice never posted has no accrual row, so there is nothing to undo.
        If rows.Rows.Count = 0 Then Return
        Dim accrual = rows.Rows(0), qaidID = L(accrual, "QaidID")
        If qaidID > 0 Then
            ValidateJournalOwnership(con, tx, accrual)
            ' Accounts are read before the lines are soft-deleted so each affected balance can be
            ' refreshed afterwards.
            Dim trees = Query(con, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid ORDER BY TreeID", "@qaid", qaidID)
            Execute(con, tx, "UPDATE dbo.TblQaid SET Del=1,DocumentWait=1 WHERE QaidID=@qaid AND DocumentType=@book AND DocumentID=@document; UPDATE dbo.TblQaidNo SET Del=1,DocumentWait=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) WHERE QaidID=@qaid AND DocumentType=@book AND DocumentID=@document", "@qaid", qaidID, "@book", L(accrual, "JournalSheetID"), "@document", L(accrual, "JournalDocumentID"), "@user", _actorID)
            For Each treeRow As DataRow In trees.Rows : SilaInventoryAtomicOperations.RefreshAccount(L(treeRow, "TreeID"), con, tx) : Next
        End If
        ' QaidID and the journal ids are kept, so a later sync reuses this header; clearing the
        ' fingerprint and Posted prevents the unchanged shortcut.
        Execute(con, tx, "UPDATE dbo.TblMarbleAccrual SET Posted=0,Del=1,Fingerprint=NULL,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE FatoraID=@invoice AND DocumentType=@sheet", "@user", _actorID, "@invoice", invoice, "@sheet", sheet)
    End Sub

    Private Shared Function ReadAccrualOperations(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As DataTable
        ' Joins each live operation to its live group, the invoice line it bills and that line's
        ' allocated base sales and discount, ordered by invoice line.
        Return Query(con, tx, "SELECT o.*,g.LengthCm,g.WidthCm,g.PieceCount,g.Version,h.FatoraKmia AS ActualQuantity,h.CurrSar AS ActualPrice,h.[Sum] AS ActualSum,h.ItemID AS ActualItemID,h.CurrID AS ActualCurrencyID,h.CurrSarf AS ActualExchangeRate,h.ItemCost AS ActualItemCost,allocation.SalesBase,allocation.DiscountBase FROM dbo.TblMarbleOperation o WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblMarbleGroup g WITH(HOLDLOCK) ON g.GroupID=o.GroupID AND g.FatoraID=o.FatoraID AND g.DocumentType=o.DocumentType AND g.Del=0 JOIN dbo.TblFatora f ON f.FatoraID=o.FatoraID AND f.DocumentType=o.DocumentType JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.IDNumber=o.InvoiceLineID AND h.FatoraID=o.FatoraID AND h.DocumentType=o.DocumentType AND ISNULL(h.HideRow,0)<>1 " & VelratoInvoiceProfitCalculationService.BuildLineAllocationApply("f", "h", "allocation") & " WHERE o.FatoraID=@invoice AND o.DocumentType=@sheet AND o.Del=0 ORDER BY o.InvoiceLineID", "@invoice", invoice, "@sheet", sheet)
    End Function
    Private Shared Sub ValidatePersistedOperation(row As DataRow)
        ' The billed line must still be a zero-cost row of the service item with the saved
        ' quantity and price and a sum equal to Money3 of their product, e.g. 2.5 × 40 must sum to
        ' 100.
        If L(row, "TechnicianTreeID") <= 0 OrElse N(row, "WageRate") < 0D OrElse N(row, "ActualItemCost") <> 0D OrElse L(row, "ActualItemID") <> L(row, "ServiceItemID") OrElse N(row, "ActualQuantity") <> N(row, "SalesQuantity") OrElse N(row, "ActualPrice") <> N(row, "SellingPrice") OrElse N(row, "ActualSum") <> Money3(N(row, "SalesQuantity") * N(row, "SellingPrice")) Then Throw New DBConcurrencyException("تغير سطر المصنعية خارج محرر المقاسات؛ راجعه قبل الاعتماد.")
    End Sub
    Private Shared Function ResolveJournalBook(con As SqlConnection, tx As SqlTransaction, requested As Long) As DataRow
        ' Only undeleted books of type 11 with a numbering table qualify; without a requested book
        ' the SheetID filter is dropped, so exactly one eligible book must exist.
        Dim dt = Query(con, tx, "SELECT s.SheetID,s.TblNoName FROM dbo.TblSheet s WITH(HOLDLOCK) WHERE s.DocumentType=11 AND ISNULL(s.Del,0)<>1 AND ISNULL(s.TblNoName,N'')<>N'' " & If(requested > 0, "AND s.SheetID=@book ", "") & FendaTraedAssetPostingService.AllowedBookFilter("s.SheetID"), "@book", requested)
        If dt.Rows.Count <> 1 Then Throw New InvalidOperationException("اختر دفتر قيد استحقاق الفنيين من زر «إعدادات الرخام» في شريط الفواتير.")
        Return dt.Rows(0)
    End Function
    Private Shared Function AllocateJournalNumber(con As SqlConnection, tx As SqlTransaction, tableName As String) As Long
        ' The name is concatenated into SQL below, so only letters, digits and underscores are
        ' accepted.
        If String.IsNullOrWhiteSpace(tableName) OrElse tableName.Any(Function(ch) Not Char.IsLetterOrDigit(ch) AndAlso ch <> "_"c) Then Throw New InvalidOperationException("جدول تسلسل دفتر القيد غير صالح.")
        If Scalar(con, tx, "SELECT OBJECT_ID(@table,N'U')", "@table", "dbo." & tableName) Is DBNull.Value Then Throw New InvalidOperationException("جدول تسلسل دفتر القيد غير موجود؛ جهز الدفتر من مساره الحالي.")
        ' The numbering row's identity becomes the journal document number.
        Return CLng(Scalar(con, tx, "INSERT dbo.[" & tableName & "](SaveUser) VALUES(@user); SELECT CONVERT(bigint,SCOPE_IDENTITY());", "@user", VelratoWorkspaceAuthorizationService.CurrentUserNumber()))
    End Function
    Private Shared Sub ValidateAccount(con As SqlConnection, tx As SqlTransaction, treeID As Long)
        ' The account must exist, be undeleted and have no live child account.
        If treeID <= 0 OrElse CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblTree t WITH(HOLDLOCK) WHERE t.TreeID=@tree AND ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1)", "@tree", treeID)) <> 1 Then Throw New InvalidOperationException("اختر حسابًا فرعيًا صالحًا لمصروف المصنعية والفني.")
    End Sub
    Private Shared Sub ValidateJournalOwnership(con As SqlConnection, tx As SqlTransaction, accrual As DataRow)
        If accrual Is Nothing OrElse L(accrual, "QaidID") <= 0 Then Throw New InvalidOperationException("قيد المصنعية غير محدد.")
        Dim no = Query(con, tx, "SELECT * FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid", "@qaid", L(accrual, "QaidID"))
        ' The header must be unique, still in the recorded book and document, and have QaidDon 0.
        If no.Rows.Count <> 1 OrElse L(no.Rows(0), "DocumentType") <> L(accrual, "JournalSheetID") OrElse L(no.Rows(0), "DocumentID") <> L(accrual, "JournalDocumentID") OrElse N(no.Rows(0), "QaidDon") <> 0D Then Throw New InvalidOperationException("قيد مصنعية الفني مفقود أو مقفل أو مرتبط بمستند آخر.")
        ' A journal sharing the invoice's own book would mix with the invoice's entries.
        If L(accrual, "JournalSheetID") = L(accrual, "DocumentType") Then Throw New InvalidOperationException("هوية قيد الفني تتداخل مع قيد الفاتورة.")
        ' Any line under this QaidID belonging to another book or document blocks rewriting or
        ' cancelling.
        If CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND (DocumentType<>@book OR DocumentID<>@document)", "@qaid", L(accrual, "QaidID"), "@book", L(accrual, "JournalSheetID"), "@document", L(accrual, "JournalDocumentID"))) <> 0 Then Throw New InvalidOperationException("سطور قيد الفني لا تطابق مصدر الاستحقاق.")
    End Sub
    Private Shared Sub AddWorkerJournalLine(con As SqlConnection, tx As SqlTransaction, qaidID As Long, book As Long, document As Long, tree As Long, center As Long, currency As Long, rate As Decimal, amount As Decimal, baseAmount As Decimal, debit As Boolean, note As String)
        ' Zero lines are not inserted, so a technician whose wages net to zero leaves no line.
        If amount = 0D AndAlso baseAmount = 0D Then Return
        ValidateJournalMoney(amount, 1D) : ValidateJournalMoney(baseAmount, 1D)
        ' A negative amount moves to the other side: -20 on a debit line is saved as a credit of
        ' 20.
        Dim currencySigned = If(debit, amount, -amount), baseSigned = If(debit, baseAmount, -baseAmount)
        Execute(con, tx, "INSERT dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,Currma,Currda,ma,da,DocumentWait,Note,CurrID,CurrSarf,Del) VALUES(@qaid,@book,@document,@tree,@center,@currDebit,@currCredit,@baseDebit,@baseCredit,0,@note,@currency,@rate,0)", "@qaid", qaidID, "@book", book, "@document", document, "@tree", tree, "@center", center, "@currDebit", Math.Max(currencySigned, 0D), "@currCredit", Math.Max(-currencySigned, 0D), "@baseDebit", Math.Max(baseSigned, 0D), "@baseCredit", Math.Max(-baseSigned, 0D), "@note", note, "@currency", currency, "@rate", rate)
    End Sub
    Private Shared Sub ValidateJournalMoney(amount As Decimal, rate As Decimal)
        ' Rejects a non-positive rate, or an amount whose absolute value, or that value times
        ' rate, exceeds 922337203685477.5807; totals are checked with rate 1.
        If rate <= 0D OrElse Math.Abs(amount) > 922337203685477.5807D OrElse Math.Abs(amount) > 922337203685477.5807D / rate Then Throw New ArgumentException("مبلغ استحقاق الفني يتجاوز الحدود المسموحة للقيد المالي.")
    End Sub

End Class
