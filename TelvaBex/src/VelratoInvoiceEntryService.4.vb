' Rewrites a pending web invoice inside a caller-owned SQL transaction, checks the saved figures
' against totals the web client asserted, and posts invoices. ReplaceWebInvoice locks the invoice
' row and rewrites its head, lines, commissions and expenses. It then calls
' CompareWebAssertedTotals, which reads the head back and rebuilds the journal with the same
' BuildApprovalQaidLines and AppendWebCommissionLegs steps that PostWebInvoice uses, so it
' compares per-account nets against what posting would write. Any difference is stored on the
' result and cancels the post. PostWebInvoice clears the pending flag, writes journal rows under a
' reused or new journal number, and refreshes stock and item costs.
Imports System.Data
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports TelvaBex.VelratoDBProvider

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Returns Nothing when every asserted figure matches. Otherwise it returns the difference
    ''' strings and also stores them on result.TotalsDiffer. It reads rows already saved in the
    ''' transaction, so every save must finish before it is called. headOnly limits the check to the
    ''' five head figures.
    ''' </summary>
    Private Shared Function CompareWebAssertedTotals(
        c As SqlConnection,
        tx As SqlTransaction,
        result As VelratoInvoiceEntrySaveResult,
        actor As Integer,
        cashBoxId As Integer,
        asserted As SilaWebRequests.SilaWebAssertedTotals,
        approvalPending As Boolean,
        tolerant As Boolean,
        Optional headOnly As Boolean = False) As List(Of String)
        Dim differences As New List(Of String)()

        ' The asserted head (read back through the shared SELECT) is always checked.
        CompareAssertedHead(c, tx, result, asserted, differences, approvalPending)

        ' The asserted journal covers the modes that post a journal. When
        ' tolerant, a failure to build the journal skips its comparison.
        If asserted.JournalStated AndAlso Not headOnly Then
            ' Declared before the Try so that a tolerated failure leaves both variables defined
            ' for the checks below.
            Dim leaving As SilaInvoiceEntryService.SilaInvoiceApprovalContext = Nothing
            Dim journal As List(Of SilaInvoiceEntryService.SilaInvoiceQaidLine) = Nothing
            Try
                leaving = LoadWebInvoicePostingContext(c, tx, result, cashBoxId)
                ' When no journal should be created, the list stays empty, so every nonzero
                ' asserted leg outside the exempt cost/stock accounts is reported as a difference.
                journal = New List(Of SilaInvoiceEntryService.SilaInvoiceQaidLine)()
                If ShouldCreateInvoiceQaid(leaving) Then
                    journal = BuildApprovalQaidLines(leaving)
                    AppendWebCommissionLegs(c, tx, leaving, journal, actor)
                End If
            Catch ex As Exception When tolerant AndAlso
                Not TypeOf ex Is SqlException AndAlso
                    TryCast(ex, SilaWebRejection) Is Nothing
                ' This applies only when tolerant. Any failure other than a SqlException or
                ' SilaWebRejection drops the journal comparison. Those two always propagate,
                ' and every failure propagates when not tolerant.
                journal = Nothing
            End Try

            ' Expense legs are merged only for TreeJardType 1 in modes 2 and 4. The AndAlso chain
            ' tests journal first, so after a tolerated failure leaving is never dereferenced.
            Dim expenseNet As Dictionary(Of Integer, Decimal) =
                If(journal IsNot Nothing AndAlso ShouldCreateInvoiceQaid(leaving) AndAlso
                   leaving.TreeJardType = 1 AndAlso
                   (leaving.MainFormType = 2 OrElse leaving.MainFormType = 4),
                   ExpenseLegNet(c, tx, result, leaving), Nothing)

            If journal IsNot Nothing Then
                CompareAssertedJournal(result, leaving, journal, asserted, differences, expenseNet)
            End If
        End If

        ' Nothing, not an empty list, signals agreement; ReplaceWebInvoice tests for IsNot
        ' Nothing.
        If differences.Count = 0 Then Return Nothing

        result.TotalsDiffer = differences
        Return differences
    End Function

    ''' <summary>
    ''' Builds the set of accounts the journal comparison ignores on both sides: the cost-of-sale
    ''' and store accounts, plus the stock-share accounts for the modes that have them.
    ''' </summary>
    Private Shared Function WebCostStockAccounts(ctx As SilaInvoiceApprovalContext) As HashSet(Of Integer)
        Dim accounts As New HashSet(Of Integer)()

        ' Only TreeJardType 1 has exempt accounts; any other type compares every account.
        If ctx.TreeJardType <> 1 Then Return accounts

        Select Case ctx.MainFormType
            Case 1, 3
                ' A mode 1 or 3 invoice flagged FatoraMasrof exempts nothing and skips the share
                ' accounts as well.
                If ctx.FatoraMasrof Then Return accounts
                accounts.Add(ctx.TreeID_CostSale)
                accounts.Add(ctx.StoreTreeID)
            Case 2, 4, 6, 15, 16
                accounts.Add(ctx.StoreTreeID)
            ' Mode 10 returns straight away, so stock shares are not added and the zero entry is
            ' not removed for this mode.
            Case 10
                accounts.Add(ctx.FromStoreTreeID)
                accounts.Add(ctx.ToStoreTreeID)
                Return accounts
            Case Else
                Return accounts
        End Select

        ' Share accounts are added to whatever the mode added, and duplicates collapse in the
        ' HashSet.
        If ctx.StockShares IsNot Nothing Then
            For Each share As VelratoStockAccountShare In ctx.StockShares
                accounts.Add(CInt(share.TreeID))
            Next
        End If
        ' Removes the placeholder 0 left by an unset account field, so account 0 stays compared.
        accounts.Remove(0)
        Return accounts
    End Function

    Private Shared Sub CompareAssertedHead(
        c As SqlConnection,
        tx As SqlTransaction,
        result As VelratoInvoiceEntrySaveResult,
        asserted As SilaWebRequests.SilaWebAssertedTotals,
        differences As List(Of String),
        approvalPending As Boolean)

        ' Paid combines the cash and card columns, so a single asserted paid figure covers both.
        Dim row = ExecuteDataTable(c,
                                   tx,
                                   "SELECT ISNULL(CurrFatoraTotal,0) Total," &
                                   "ISNULL(CurrFatoraAlkhasm,0) Discount," &
                                   "ISNULL(CurrFatoraAlsafy,0) Net," &
                                   "ISNULL(CurrFatoraAlmadfo,0)+ISNULL(CurrFatoraAlmadfoCard,0) Paid," &
                                   "ISNULL(CurrFatoraAlbaqy,0) Remaining " &
                                   "FROM TblFatora WHERE FatoraID=@f AND DocumentType=@s",
                                   New SqlParameter("@f", result.FatoraID),
                                   New SqlParameter("@s", result.DocumentType))
        ' A missing or duplicated head row adds no difference at all; only a single row is
        ' compared.
        If row.Rows.Count <> 1 Then Exit Sub

        ' While approval is pending, nothing counts as paid, so the expected remaining equals the
        ' net. For example, with a net of 500 and 200 recorded as paid, the asserted values must
        ' be 0 and 500.
        Dim paid As Decimal =
            If(approvalPending,
               0D,
               ToDecimal(row.Rows(0)("Paid")))
        Dim remaining As Decimal =
            If(approvalPending, ToDecimal(row.Rows(0)("Net")), ToDecimal(row.Rows(0)("Remaining")))

        CompareAssertedFigure(differences,
                              "total",
                              asserted.Total,
                              ToDecimal(row.Rows(0)("Total")))
        CompareAssertedFigure(differences,
                              "discount",
                              asserted.Discount,
                              ToDecimal(row.Rows(0)("Discount")))
        CompareAssertedFigure(differences,
                              "net",
                              asserted.Net,
                              ToDecimal(row.Rows(0)("Net")))
        CompareAssertedFigure(differences, "paid", asserted.Paid, paid)
        CompareAssertedFigure(differences, "remaining", asserted.Remaining, remaining)
    End Sub

    ''' <summary>
    ''' Sums the positive credits of each expense account from TblFatoraExpense. These sums are
    ''' merged into the rebuilt journal so it matches what the client asserts for expense legs.
    ''' </summary>
    Private Shared Function ExpenseLegNet(
        c As SqlConnection,
        tx As SqlTransaction,
        result As VelratoInvoiceEntrySaveResult,
        ctx As SilaInvoiceApprovalContext) As Dictionary(Of Integer, Decimal)

        Dim legs As New Dictionary(Of Integer, Decimal)()
        ' If the expense table does not exist, the query returns zero rows with the same columns,
        ' and the method returns an empty dictionary.
        Dim rows = ExecuteDataTable(c,
                                    tx,
                                    "IF OBJECT_ID(N'dbo.TblFatoraExpense', N'U') IS NULL " &
                                    "SELECT TOP(0) CAST(0 AS int) TreeID, CAST(0 AS decimal(18,3)) Credit " &
                                    "ELSE SELECT TreeID, SUM(ISNULL(CurrCredit,0)) Credit FROM dbo.TblFatoraExpense " &
                                    "WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(CurrCredit,0)>0 GROUP BY TreeID",
                                    New SqlParameter("@f", result.FatoraID),
                                    New SqlParameter("@s", result.DocumentType))
        ' Mode 4 books an expense as a positive leg; the other mode as a negative one.
        Dim debit As Boolean = (ctx.MainFormType = 4)
        ' GROUP BY yields one row per TreeID, so the assignment below never overwrites a value for
        ' the same account.
        For Each row As DataRow In rows.Rows
            Dim account As Integer = ReadInt(row, "TreeID")
            If account = 0 Then Continue For
            ' Rounded to three decimals, the same precision used for the journal lines it is added
            ' to.
            Dim amount As Decimal = Decimal.Round(ToDecimal(row("Credit")), 3)
            legs(account) = If(debit, amount, -amount)
        Next
        Return legs
    End Function

    Private Shared Sub CompareAssertedJournal(
        result As VelratoInvoiceEntrySaveResult,
        ctx As SilaInvoiceApprovalContext,
        lines As List(Of SilaInvoiceQaidLine),
        asserted As SilaWebRequests.SilaWebAssertedTotals,
        differences As List(Of String),
        Optional expenseNet As Dictionary(Of Integer, Decimal) = Nothing)

        ' The invariant culture keeps the difference strings free of locale separators.
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Dim stockAccounts As HashSet(Of Integer) = WebCostStockAccounts(ctx)
        ' Holds the net per account as CurrMa minus CurrDa, with each line rounded to three
        ' decimals before it is summed.
        Dim engine As New Dictionary(Of Integer, Decimal)()
        ' A cost effect netting to zero is omitted.
        For Each line As SilaInvoiceQaidLine In lines
            Dim sum As Decimal = 0D
            engine.TryGetValue(line.TreeID, sum)
            engine(line.TreeID) = sum + Decimal.Round(line.CurrMa, 3) - Decimal.Round(line.CurrDa, 3)
        Next
        ' Records the nonzero net of each exempt account in ascending account order. For example,
        ' store account 1203 with a net of -150.5 becomes "1203=-150.5". These values are
        ' informational only and are never compared.
        Dim costStock As New List(Of String)()
        For Each accountId As Integer In stockAccounts.OrderBy(Function(value) value)
            Dim net As Decimal = 0D
            If engine.TryGetValue(accountId, net) AndAlso net <> 0D Then _
                costStock.Add(accountId.ToString(inv) & "=" & net.ToString("+0.###;-0.###", inv))
        Next
        result.CostStockLegs = If(costStock.Count > 0, costStock, Nothing)

        ' Expense legs are added after CostStockLegs is recorded, so those reported legs never
        ' include expenses.
        If expenseNet IsNot Nothing Then
            For Each entry In expenseNet
                Dim total As Decimal = 0D
                engine.TryGetValue(entry.Key, total)
                engine(entry.Key) = total + entry.Value
            Next
        End If

        ' A SortedDictionary keeps the reported differences in account order. Several asserted
        ' legs for one account are summed into a single expected net.
        Dim expected As New SortedDictionary(Of Integer, Decimal)()
        For Each assertedLeg As SilaWebRequests.SilaWebAssertedLeg In asserted.JournalNet
            Dim sum As Decimal = 0D
            expected.TryGetValue(assertedLeg.AccountId, sum)
            expected(assertedLeg.AccountId) = sum + assertedLeg.Net
        Next

        ' Cost and stock accounts stay exempt on both sides, as
        ' WebCostStockAccounts defines them.
        For Each leg As KeyValuePair(Of Integer, Decimal) In expected
            If stockAccounts.Contains(leg.Key) Then Continue For
            Dim own As Decimal = 0D
            engine.TryGetValue(leg.Key, own)
            ' The difference is the asserted value minus the rebuilt one, after rounding both to
            ' three decimals. For example, asserted -199.99 against rebuilt -200 gives
            ' "journal[4100]=+0.01".
            If Math.Abs(Decimal.Round(own, 3) - Decimal.Round(leg.Value, 3)) > 0.005D Then
                differences.Add(
                    "journal[" & leg.Key.ToString(inv) & "]=" &
                    (Decimal.Round(leg.Value, 3) - Decimal.Round(own, 3)).ToString("+0.###;-0.###", inv))
            End If
            ' Removing each compared account leaves only accounts the client never asserted for
            ' the second loop.
            engine.Remove(leg.Key)
        Next
        ' An unasserted account with a nonzero net is reported as the negation of that net,
        ' because the asserted value is taken as zero. For example, a rebuilt 25 becomes "=-25".
        For Each leg As KeyValuePair(Of Integer, Decimal) In engine.OrderBy(Function(pair) pair.Key)
            If stockAccounts.Contains(leg.Key) Then Continue For
            If Math.Abs(Decimal.Round(leg.Value, 3)) > 0.005D Then _
                differences.Add(
                    "journal[" & leg.Key.ToString(inv) & "]=" &
                    (-Decimal.Round(leg.Value, 3)).ToString("+0.###;-0.###", inv))
        Next
    End Sub

    ''' <summary>
    ''' Compares one head figure and adds "name=±delta" when the two values differ by more than half
    ''' a thousandth after rounding to three decimals. An asserted Nothing means the client did not
    ''' state that figure.
    ''' </summary>
    Private Shared Sub CompareAssertedFigure(differences As List(Of String), name As String, asserted As Decimal?, engine As Decimal)
        If asserted Is Nothing Then Exit Sub
        ' Asserted 100.01 against a saved 100 gives "total=+0.01". Asserted 100.004 against 100
        ' rounds to a gap of 0.004 and is accepted.
        If Math.Abs(Decimal.Round(asserted.Value, 3) - Decimal.Round(engine, 3)) > 0.005D Then _
            differences.Add(name & "=" & (Decimal.Round(asserted.Value, 3) - Decimal.Round(engine, 3)).ToString("+0.###;-0.###", System.Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Posts a saved invoice: it clears DocumentWait, writes or removes its journal, syncs waste
    ''' for modes 1 and 3, then refreshes stock and item costs. Any failed cost refresh throws, so
    ''' the caller's transaction should not commit.
    ''' </summary>
    Private Shared Sub PostWebInvoice(c As SqlConnection, tx As SqlTransaction, result As VelratoInvoiceEntrySaveResult, actor As Integer, cashBoxId As Integer)
        ' The posting lock is taken before the context is loaded, so the figures read below cannot
        ' be changed by another poster mid-way.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
        Dim leaving As SilaInvoiceApprovalContext = LoadWebInvoicePostingContext(c, tx, result, cashBoxId)
        ExecuteNonQuery(c,
                        tx,
                        "UPDATE TblFatora SET DocumentWait=0 WHERE FatoraID=@f AND DocumentType=@s",
                        New SqlParameter("@f", result.FatoraID),
                        New SqlParameter("@s", result.DocumentType))

        If ShouldCreateInvoiceQaid(leaving) Then
            ' The invoice's existing journal number is kept when it still belongs to this
            ' document; otherwise EnsureApprovalQaidNo supplies one.
            result.QaidID = If(ReuseWebQaidNo(c, tx, leaving, actor, Date.Now), leaving.QaidID, EnsureApprovalQaidNo(c, tx, leaving, actor, Date.Now))
            Dim lines As List(Of SilaInvoiceQaidLine) = BuildApprovalQaidLines(leaving)
            AppendWebCommissionLegs(c, tx, leaving, lines, actor)
            ' The lines are built exactly as CompareWebAssertedTotals rebuilds them, then
            ' validated before any row is inserted.
            ValidateQaidLines(lines)
            For Each line As SilaInvoiceQaidLine In lines
                InsertInvoiceQaidRow(
                    c,
                    tx,
                    result.QaidID,
                    leaving.SheetId,
                    leaving.FatoraID,
                    line.TreeID,
                    leaving.TreeCostID,
                    line.Ma,
                    line.Da,
                    line.CurrMa,
                    line.CurrDa,
                    leaving.CurrID,
                    leaving.CurrSarf,
                    line.Note)
            Next
            SilaInventoryAtomicOperations.RefreshJournal(result.QaidID, c, tx)
        ElseIf leaving.OrderLinkedPermit OrElse leaving.AwaitingPricingReceipt Then
            ' Invoices linked to an order permit or awaiting a pricing receipt get no journal
            ' here. Mode 15 stamps the issue cost first, any earlier journal is removed, and the
            ' result reports QaidID 0.
            If leaving.MainFormType = 15 Then SilaOrderPermitPosting.StampIssueCost(c, tx, leaving.SheetId, leaving.FatoraID)
            SilaOrderPermitPosting.RemoveJournal(c, tx, leaving.SheetId, leaving.FatoraID, leaving.QaidID)
            result.QaidID = 0
        End If

        If leaving.MainFormType = 1 OrElse leaving.MainFormType = 3 Then
            SilaMarbleWaste.SynchronizeWithin(c, tx, leaving.FatoraID, leaving.SheetId, actor)
        End If

        ' Stock is refreshed for each distinct item and store pair on the invoice's lines; the
        ' touched item IDs it returns drive the cost refresh.
        Dim touchedItems = SilaInventoryAtomicOperations.RefreshStockScope(
            ExecuteDataTable(c,
                             tx,
                             "SELECT DISTINCT ItemID,StoreID FROM TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s",
                             New SqlParameter("@f", result.FatoraID),
                             New SqlParameter("@s", result.DocumentType)),
            c,
            tx,
            False,
            result.FatoraID,
            result.DocumentType,
            False,
            False)
        ' A nonzero CostAsSarShra setting switches the item cost refresh to average cost.
        Dim averageCost = LoadProgramSettingInt(c, tx, "CostAsSarShra", 0) <> 0
        Dim refreshed = SilaItemCostService.RefreshItems(c, tx, touchedItems, averageCost)
        ' The items are checked in ascending ID order, so the exception reports the lowest failing
        ' item's message.
        For Each itemId As Long In touchedItems.OrderBy(Function(value) value)
            Dim refresh = refreshed(itemId)
            If Not refresh.Success Then Throw New InvalidOperationException(refresh.ErrorMessage)
        Next
    End Sub

    ''' <summary>
    ''' Reuses the context's journal number only if exactly one TblQaidNo row ties it to this
    ''' document and sheet. That row is then rewritten with the current document date, note and save
    ''' stamp. Returning False lets the caller allocate a number instead.
    ''' </summary>
    Private Shared Function ReuseWebQaidNo(c As SqlConnection, tx As SqlTransaction, ctx As SilaInvoiceApprovalContext, actor As Integer, nowValue As Date) As Boolean
        If ctx.QaidID <= 0 Then Return False
        ' UPDLOCK,HOLDLOCK keeps the matched row locked until the transaction ends, so it cannot
        ' change between this count and the UPDATE below.
        If ReadInt(ExecuteDataTable(c,
                                    tx,
                                    "SELECT COUNT(*) N FROM TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND DocumentID=@f AND DocumentType=@s",
                                    New SqlParameter("@q", ctx.QaidID),
                                    New SqlParameter("@f", ctx.FatoraID),
                                    New SqlParameter("@s", ctx.SheetId)).Rows(0), "N") <> 1 Then Return False

        ' The document date is written both as DocumentDate and as QaidDate, and the note joins
        ' the sheet name with the invoice ID.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"DocumentNo", If(ctx.DocumentNo, "")},
                {"DocumentDate", ctx.DocumentDate.Date},
                {"QaidDate", ctx.DocumentDate.Date},
                {"QaidNote", ctx.SheetName & " رقم: " & ctx.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)},
                {"SaveDate", nowValue.Date},
                {"SaveTime", nowValue.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)},
                {"SaveUser", actor},
                {"DocumentWait", 0},
                {"Del", 0},
                {"QaidDon", 0}
            }
        ' Only the entries returned by FilterValuesForTable for TblQaidNo go into the SET list.
        Dim filtered = FilterValuesForTable(c, tx, "TblQaidNo", values)
        Dim updates As New List(Of String)()
        Dim args As New List(Of SqlParameter)()
        Dim index As Integer = 0
        For Each pair In filtered
            Dim parameter As String = "@p" & index.ToString(Globalization.CultureInfo.InvariantCulture)
            ' Column names are bracket-quoted with any "]" doubled, and each value is bound as a
            ' numbered parameter.
            updates.Add("[" & pair.Key.Replace("]", "]]") & "]=" & parameter)
            ' A Nothing value is sent as DBNull.Value, because SqlParameter needs a database null
            ' rather than Nothing.
            args.Add(New SqlParameter(parameter, If(pair.Value, DBNull.Value)))
            index += 1
        Next
        args.Add(New SqlParameter("@q", ctx.QaidID))
        ExecuteNonQuery(c, tx, "UPDATE TblQaidNo SET " & String.Join(",", updates) & " WHERE QaidID=@q", args.ToArray())
        Return True
    End Function

    ''' <summary>
    ''' REPLACE-invoice editor. Takes the row lock, updates the head in
    ''' place, replaces the lines, compares the asserted totals (any
    ''' differing figure cancels the post), and optionally posts. Called
    ''' inside the caller's open transaction.
    ''' </summary>
    Friend Shared Function ReplaceWebInvoice(
        c As SqlConnection,
        tx As SqlTransaction,
        sheetId As Integer,
        fatoraId As Integer,
        draft As VelratoInvoiceEntryDraft,
        actor As Integer,
        post As Boolean,
        cashBoxId As Integer,
        creditSale As Boolean,
        Optional cardTreeId As Integer = 0,
        Optional cardAmount As Decimal = 0D,
        Optional headerExtras As IDictionary(Of String, Object) = Nothing,
        Optional nativeIds As IList(Of Long) = Nothing,
        Optional expenses As WebInvoiceExpenses = Nothing,
        Optional commissionRows As List(Of SilaWebRequests.SilaWebCommissionRow) = Nothing,
        Optional asserted As SilaWebRequests.SilaWebAssertedTotals = Nothing) As VelratoInvoiceEntrySaveResult

        ' The error strings are codes the caller receives as the exception message.
        If c Is Nothing OrElse tx Is Nothing Then _
            Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        ' DemandWritable is called before anything is read or written.
        VelratoStoreRepository.DemandWritable(c, tx)
        If draft Is Nothing OrElse draft.Items Is Nothing OrElse draft.Items.Count = 0 Then _
            Throw New InvalidOperationException("WEB_LINES_REQUIRED")
        ' The draft must target the same sheet as the request, so one sheet's draft cannot
        ' overwrite another sheet's invoice.
        If draft.SheetId <> sheetId Then _
            Throw New InvalidOperationException("WEB_SHEET_NOT_ALLOWED")
        ' A draft needs either a customer account or a cash box; with neither, there is no side to
        ' post the amount to.
        If draft.AccountId <= 0 AndAlso cashBoxId <= 0 Then _
            Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")

        ' Lock the invoice row before anything on it changes.
        Dim existing = ExecuteDataTable(c,
                                        tx,
                                        "SELECT DocumentNo,ISNULL(DocumentWait,0) DocumentWait," &
                                        "ISNULL(Del,0) Del,ISNULL(QaidID,0) QaidID,ISNULL(StoreID,0) HeaderStoreID " &
                                        "FROM TblFatora WITH(UPDLOCK,HOLDLOCK) " &
                                        "WHERE FatoraID=@f AND DocumentType=@s",
                                        New SqlParameter("@f", fatoraId),
                                        New SqlParameter("@s", sheetId))
        ' Only a single, undeleted row with DocumentWait equal to 1 can be replaced; anything else
        ' is treated as changed by someone else.
        If existing.Rows.Count <> 1 OrElse ReadInt(existing.Rows(0), "Del") <> 0 OrElse
                ReadInt(existing.Rows(0), "DocumentWait") <> 1 Then _
            Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")

        ' The result keeps the stored DocumentNo and QaidID, so a later post can reuse the
        ' existing journal number.
        Dim result As New VelratoInvoiceEntrySaveResult With {
                .DocumentType = sheetId,
                .FatoraID = fatoraId,
                .DocumentNo = ReadString(existing.Rows(0), "DocumentNo"),
                .QaidID = ReadInt(existing.Rows(0), "QaidID")
            }
        ' The store is read from the locked row before the head update replaces it, and is passed
        ' to the native upsert.
        Dim headStoreId As Integer = ReadInt(existing.Rows(0), "HeaderStoreID")

        ' With no customer account the invoice takes the cash path: TreeID becomes 0, the card
        ' account applies, and the cash box is passed to comparison and posting. On the account
        ' path, 0 is passed instead.
        Dim cashPath As Boolean = draft.AccountId <= 0
        Dim amounts = WebInvoiceHeaderAmounts(draft, cashPath, cardAmount)
        Dim nowValue As Date = Date.Now
        ' One values dictionary feeds the header update; extras are merged into it.
        Dim headUpdate As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"TreeID", If(cashPath, 0, draft.AccountId)},
            {"TreeCostID", draft.CostCenterId},
            {"StoreID", draft.StoreId},
            {"FatoraSarType", draft.FatoraSarType},
            {"FatoraType", If(creditSale, 1, 0)},
            {"FatoraNote", draft.Note},
            {"CurrID", draft.CurrID},
            {"CurrSarf", amounts.Rate},
            {"CurrFatoraTotal", amounts.Total},
            {"CurrFatoraAlkhasm", amounts.Discount},
            {"CurrFatoraAlsafy", amounts.Net},
            {"FatoraTotal", amounts.LocalTotal},
            {"FatoraAlkhasm", amounts.LocalDiscount},
            {"FatoraAlsafy", amounts.LocalNet},
            {"CurrFatoraAlmadfo", amounts.Paid},
            {"CurrFatoraAlmadfoCard", amounts.Card},
            {"CurrFatoraAlbaqy", amounts.Remaining},
            {"FatoraAlmadfo", amounts.LocalPaid},
            {"FatoraAlmadfoCard", amounts.LocalCard},
            {"FatoraAlbaqy", amounts.LocalRemaining},
            {"TreeID_Card", If(cashPath, cardTreeId, 0)},
            {"TreeID_Khazena", cashBoxId},
            {"EditUser", actor},
            {"EditDate", nowValue.Date},
            {"EditTime", nowValue.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)},
            {"DeleteUser", DBNull.Value},
            {"DeleteDate", DBNull.Value},
            {"DeleteTime", DBNull.Value}
        }
        ' Native REPLACE leaves the stored FatoraSarType unchanged.
        If nativeIds IsNot Nothing Then headUpdate.Remove("FatoraSarType")
        ' The extras are merged after the base values are built, so merging happens on top of the
        ' full set of columns.
        MergeWebHeaderExtras(c, tx, headUpdate, headerExtras)
        UpdateWebHeaderRow(c, tx, fatoraId, sheetId, headUpdate)

        ' Car items and barcode line IDs are captured before the lines change, so the clean-up
        ' below can tell which ones the new lines dropped.
        Dim detachedCarItems As HashSet(Of Long) = WebCarLineItems(c, tx, sheetId, fatoraId)
        Dim barcodeShellTouched As HashSet(Of Long) = WebBarcodeLineIds(c, tx, sheetId, fatoraId)
        If nativeIds IsNot Nothing Then
            ' Native REPLACE: partial upsert matched by row id.
            UpsertWebLines(c, tx, draft, result, nativeIds, nowValue,
                           Function(line As VelratoInvoiceEntryLineDraft) InsertWebCarLine(c, tx, draft, result, line, nowValue),
                           True, headStoreId)
        Else
            ' Desktop REPLACE: erase the lines and reinsert them.
            ExecuteNonQuery(c,
                    tx,
                    "DELETE FROM TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s",
                    New SqlParameter("@f", fatoraId),
                    New SqlParameter("@s", sheetId))
            ' The serials are erased before the reinsert.
            ExecuteNonQuery(c,
                    tx,
                    "IF OBJECT_ID(N'dbo.TblSerialNumber',N'U') IS NOT NULL " &
                    "DELETE FROM dbo.TblSerialNumber WHERE FatoraID=@f AND DocumentType=@s",
                    New SqlParameter("@f", fatoraId),
                    New SqlParameter("@s", sheetId))
            ' Each reinserted line's serials are written with that line's new ID, which is also
            ' returned in result.LineIds.
            For Each line In draft.Items
                Dim lineId As Long = InsertWebCarLine(c, tx, draft, result, line, nowValue)
                result.LineIds.Add(lineId)
                InsertWebSerials(c, tx, draft, result, line, lineId)
            Next
        End If

        ClearRemovedWebCarLines(
            c,
            tx,
            actor,
            sheetId,
            fatoraId,
            draft.MainFormType,
            detachedCarItems)
        ClearRemovedWebBarcodeLines(
            c,
            tx,
            actor,
            sheetId,
            fatoraId,
            draft.MainFormType,
            barcodeShellTouched)
        ' Without commission rows in the payload, the commissions are refreshed from the saved
        ' lines.
        If commissionRows Is Nothing Then
            RefreshWebItemCommissions(c, tx, result, draft.MainFormType, actor)
        Else
            ' The web payload carries the commission rows; they replace the saved ones.
            ExecuteNonQuery(c,
                    tx,
                    "IF OBJECT_ID(N'dbo.TblFatoraNisba',N'U') IS NOT NULL " &
                    "DELETE FROM dbo.TblFatoraNisba WHERE FatoraID=@f AND DocumentType=@s",
                    New SqlParameter("@f", fatoraId),
                    New SqlParameter("@s", sheetId))
            SaveWebCommissionRows(c, tx, result, commissionRows)
        End If
        ' Expenses are saved before the comparison, because ExpenseLegNet reads them back from
        ' TblFatoraExpense.
        SaveWebExpenses(c, tx, result, expenses)

        If asserted IsNot Nothing Then
            ' tolerant is Not post: when posting, a failure to build the journal propagates
            ' instead of being skipped. Any difference leaves the invoice saved but not posted,
            ' with result.TotalsDiffer set.
            If CompareWebAssertedTotals(c, tx, result, actor, If(cashPath, cashBoxId, 0), asserted, approvalPending:=False, tolerant:=Not post, headOnly:=False) IsNot Nothing Then
                post = False
            End If
        End If
        ' The result is returned whether or not the invoice was posted.
        If post Then PostWebDraft(c, tx, result, actor, If(cashPath, cashBoxId, 0))
        Return result
    End Function

End Class
