' Builds the journal legs of one invoice-type document. It then either hands them to a batch
' commit or recomputes the balance of every account the legs touch. PostJournal, on the nested
' JournalPostingRun, reads all its inputs from members of the run and writes each leg through
' FatoraForm.AddJournalFieldRow. Any failed write is reported with the same fixed message, and the
' method then leaves through the Finally. Order matters: the number culture is switched before any
' SQL text is built, the snapshot is awaited before the first leg, Committed is set only after the
' batch commit returns, and RefusalText is filled before the Finally reads it. In this method,
' FatoraForm's shared dictionaries are read and written only under PendingSaveQaidLock, and the
' balance-line refreshes and the refusal display go through FatoraForm.Invoke.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Partial Friend NotInheritable Class JournalPostingRun

        ''' <summary>
        ''' Posts the journal for the document DocumentId of type DocumentType under QaidId. It drops the old legs,
        ''' writes debit and credit legs for the branch chosen by FormType, then either commits the batch
        ''' (CommitAsBatch) or recomputes the touched account balances. Every exit runs the Finally blocks
        ''' below, including each early Exit Sub after a failed leg. Those blocks restore the thread
        ''' cultures and, on an uncommitted CommitAsBatch run, suspend the posting.
        ''' </summary>
        Friend Sub PostJournal()
            ' Both cultures are read before the Try. That way the Finally always restores exactly
            ' what the caller's thread had, even when setting NumberCulture or awaiting the
            ' snapshot throws. Nothing in between may replace these locals.
            Dim previousNumberCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            ' CurrentUICulture is a separate property from CurrentCulture, so it is saved and
            ' restored on its own. Restoring only the number culture would leave the thread's UI
            ' culture switched after the run.
            Dim previousUiCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            Try
                ' Decimals joined into SQL text with & are formatted by the current culture. So
                ' NumberCulture has to be in force before the DELETE and SELECT strings below are built, or
                ' the separators in those numbers follow whatever culture the thread had.
                Threading.Thread.CurrentThread.CurrentCulture = NumberCulture
                ' CurrentUICulture is the culture .NET resource lookups use, so any localized text
                ' produced on this thread during the run follows UiCulture. It is set together
                ' with the number culture and undone in the same inner Finally.
                Threading.Thread.CurrentThread.CurrentUICulture = UiCulture
                ' GetAwaiter().GetResult() blocks until SnapshotTask finishes and rethrows its own
                ' exception, not an AggregateException. That lets the Catch below see the real
                ' failure. JournalSnapshot is later stored as the committed snapshot and passed to the
                ' suspension call, so it must be set before any leg is written.
                JournalSnapshot = SnapshotTask.GetAwaiter().GetResult()

                ' Holds only the DELETE text. In a run with SuppressJournal set it is never
                ' assigned, and it is read nowhere else.
                Dim MySQL As String
                ' Every AddJournalFieldRow call below overwrites RES. After any write it reflects
                ' that write alone, and no earlier result is carried forward.
                Dim RES As String = ""

                ' With StagedSalesPosting.SuppressJournal set, no legs are deleted or written. The commit,
                ' balance and UI steps after this block still run.
                If StagedSalesPosting Is Nothing OrElse Not StagedSalesPosting.SuppressJournal Then
                    ' Matches on document id and type, or on the QaidID alone. This removes legs
                    ' left under this document as well as any still under QaidId, so a repost does
                    ' not add to an old set.
                    MySQL = "DELETE FROM TblQaid WHERE (DocumentID=" & Writer.ToDec(DocumentId, Nothing) & "  AND DocumentType=" & Writer.ToDec(DocumentType, Nothing) & ") OR QaidID=" & Writer.ToDec(QaidId, Nothing)
                    ' When CommitAsBatch is set, the DELETE is not run here. RES stays empty, so the check
                    ' below passes.
                    If Not CommitAsBatch Then
                        ' The DELETE runs at once, on its own and ahead of every new leg. On a run
                        ' without CommitAsBatch, an early exit after a later leg therefore leaves
                        ' TblQaid with only the legs written up to that point, the old ones
                        ' already gone.
                        RES = Writer.SqlCommand(MySQL, False)
                    End If
                    ' Every write below follows the same rule: an empty RES means success, and any
                    ' other text is the failure. That text is shown and the method leaves at once.
                    ' In a CommitAsBatch run, Committed is still False then, so the Finally treats the run as
                    ' uncommitted.
                    If RES <> "" Then
                        ' RES is passed twice, once wrapped as the exception and once as detail
                        ' text. The same message, context name and arguments are repeated at every
                        ' failed write below, so any change to the reporting must be made at each
                        ' site. The call runs on whatever thread runs the journal, not through
                        ' FatoraForm.Invoke.
                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                        ' Leaving here skips the Catch as well as the commit, the balance
                        ' recompute and the balance-line refresh. Only the Finally runs, and it
                        ' finds Committed still False and RefusalText untouched.
                        Exit Sub

                    End If

                    ' FormType picks the leg layout. The handled values are 1, 3, 2, 4, 6, 10, 14, 15
                    ' and 16. Any other value writes no legs but still reaches the commit and
                    ' balance steps.
                    If FormType = 1 Then
                        ' Both CardTree and CardAmount must be nonzero for the amount to be split into two
                        ' debits, on CashTree for CashAmount and on CardTree for CardAmount. Otherwise a single debit of
                        ' NetAmount goes to CashTree.
                        If CardTree <> 0 AndAlso CardAmount <> 0 Then
                            ' Each base amount is the currency amount times the rate ExchangeRate. For
                            ' example, Currma 100 at ExchangeRate 3.75 gives ma 375. The same product is
                            ' used in every leg below.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                                    Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", CashAmount}, {"Currda", 0}, {"ma", CashAmount * Writer.ToDec(ExchangeRate, Nothing)},
                                {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            ' A failed cash debit stops the run before the card debit and the
                            ' credit are written.
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub

                            End If
                            ' The card debit carries the same work-order and dimension fields as
                            ' the cash debit; only TreeID and the amount differ. For example,
                            ' CashAmount 60 and CardAmount 40 at ExchangeRate 3.75 give ma of 225
                            ' and 150, together 375, the same as one debit of 100.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CardTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                                Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", CardAmount}, {"Currda", 0}, {"ma", CardAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0},
                                {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub

                            End If
                        Else
                            ' Here NetAmount is debited in full. For example, NetAmount 190 at
                            ' ExchangeRate 3.75 gives ma 712.5. CashAmount and CardAmount are not
                            ' read on this path.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                                Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", NetAmount}, {"Currda", 0}, {"ma", NetAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0},
                                {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If
                        End If

                        ' When SheetFatoraMasrof is 1 and SecondTree is nonzero, SecondTree replaces the credit account SalesTree.
                        ' SalesTreeOverridden records that the override happened, so RefreshBalanceLineAfterOverride is invoked from the
                        ' Finally.
                        If SheetFatoraMasrof = 1 And SecondTree <> 0 Then
                            ' The new account goes into the run's SalesTree, not into a local. The
                            ' credit just below, and anything that later reads SalesTree from this
                            ' run, sees SecondTree.
                            SalesTree = SecondTree
                            ' This method never sets the flag back to False. It only sets it here,
                            ' when the replacement takes place.
                            SalesTreeOverridden = True
                        End If

                        ' A zero SalesTree writes no credit leg, even though the debit legs above were
                        ' written.
                        If SalesTree <> 0 Then
                            ' The credit is the gross InvoiceTotal, which the debits balance only
                            ' together with the discount leg below. For example, InvoiceTotal 200,
                            ' DiscountAmount 10 and NetAmount 190 give debits 190 + 10 = 200
                            ' against this credit of 200. Unlike the debits, this leg carries no
                            ' work-order fields and uses the SettlementCredit role.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", SalesTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", InvoiceTotal}, {"ma", 0},
                                {"da", InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note},
                                {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.SettlementCredit, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If
                        End If
                        ' DiscountAmount is a number tested as a Boolean, so the discount leg is written only
                        ' when DiscountAmount is nonzero. The same amount then becomes Currma and, times ExchangeRate,
                        ' ma.
                        If DiscountAmount Then
                            ' The note joins a fixed Arabic prefix, Title and DocumentId with &,
                            ' so a numeric DocumentId is written in the thread culture set at the
                            ' start of the run. AllowedDiscountTree is used as given; unlike
                            ' SalesTree, a zero account is not tested here.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AllowedDiscountTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", DiscountAmount}, {"Currda", 0}, {"ma", DiscountAmount * Writer.ToDec(
                            ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                            {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                        End If
                        ' Declared here so both cost blocks below share one lookup. It is filled
                        ' only under the same three-part condition that later reads its Count. The
                        ' two conditions have to stay identical, or the list is read while still
                        ' Nothing.
                        Dim DtSilaStocks As List(Of VelratoStockAccountShare) = Nothing
                        ' Starts as the whole TotalCost in base currency, and keeps that value
                        ' unless more than one store share comes back.
                        Dim DecimalSingle As Decimal = Writer.ToDec(TotalCost, Nothing)
                        ' The currency figure is derived from the base amount. For example, TotalCost
                        ' 750 at ExchangeRate 3.75 gives 200. A zero ExchangeRate throws here, and the run ends in
                        ' the Catch.
                        Dim DecimalTotal As Decimal = Writer.ToDec(TotalCost, Nothing) / Writer.ToDec(ExchangeRate, Nothing)
                        ' Store shares are looked up only when SheetFatoraMasrof is 0, TreeJardType is 1 and StopCostSale is 0.
                        If SheetFatoraMasrof = 0 AndAlso TreeJardType = 1 AndAlso StopCostSale = 0 Then
                            ' False and the base-currency TotalCost are passed. The sales-type
                            ' lookups further down pass True and InvoiceTotal converted to base
                            ' instead. Each returned entry supplies TreeID, StoreID, BaseAmount
                            ' and CurrAmount, and these are the only members the legs below read
                            ' from it.
                            DtSilaStocks = SilaInvoiceDocumentPostingService.StockAccountSharesByWeight(Writer.SQLconn.ConnectionString, DocumentId, DocumentType, Writer.ToDec(StoreId, Nothing), False, Writer.ToDec(TotalCost, Nothing), Writer.ToDec(ExchangeRate, Nothing))
                            ' With several shares, the cost debit becomes the sum of the shares so
                            ' it equals the per-store credits written later. For example, shares
                            ' of 300 and 450 base give a debit of 750. With one share, the debit
                            ' keeps the TotalCost figures.
                            If (DtSilaStocks.Count > 1) Then
                                ' Both figures are reset before summing; otherwise the TotalCost
                                ' values set above would be counted in the debit as well.
                                DecimalSingle = 0
                                DecimalTotal = 0
                                ' Sums in list order. For example, shares of 300 and 450 base that
                                ' carry 80 and 120 in currency give DecimalSingle 750 and
                                ' DecimalTotal 200.
                                For Each col In DtSilaStocks
                                    DecimalSingle = DecimalSingle + col.BaseAmount
                                    DecimalTotal = DecimalTotal + col.CurrAmount
                                Next
                            End If
                        End If
                        ' CostSaleTree is tested as a Boolean, so a zero account writes no cost debit. This
                        ' test leaves out StopCostSale. With StopCostSale nonzero, the debit is written with the
                        ' unsplit TotalCost figures and no cost credit follows.
                        If SheetFatoraMasrof = 0 AndAlso TreeJardType = 1 AndAlso CostSaleTree Then
                            ' The cost debit goes to CostSaleTree with the figures chosen above:
                            ' the share sums when several shares came back, otherwise the
                            ' TotalCost figures. The last argument is 0 here, where the per-store
                            ' credits pass their StoreID.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CostSaleTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", DecimalTotal}, {"Currda", 0},
                            {"ma", DecimalSingle}, {"da", 0}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)},
                            {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.CostDebit, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If
                        End If
                        ' Repeats the lookup condition exactly, which is what lets DtSilaStocks be
                        ' read here without a Nothing check.
                        If SheetFatoraMasrof = 0 AndAlso TreeJardType = 1 AndAlso StopCostSale = 0 Then
                            ' One share posts the whole of TotalCost to that share's account, which
                            ' matches the unsplit debit. An empty list falls to the loop and
                            ' writes no cost credit.
                            If DtSilaStocks.Count = 1 Then
                                ' Only the account of the single share is used. Its own BaseAmount
                                ' and CurrAmount are not read on this path.
                                Dim _Column As Long = DtSilaStocks.Item(0).TreeID
                                ' Both credit figures are recomputed from TotalCost and
                                ' ExchangeRate rather than taken from the share, so they match the
                                ' debit exactly. For example, TotalCost 750 at ExchangeRate 3.75
                                ' gives Currda 200 and da 750.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", _Column},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", Writer.ToDec(TotalCost, Nothing) / Writer.ToDec(ExchangeRate, Nothing)},
                                {"ma", 0}, {"da", Writer.ToDec(TotalCost, Nothing)}, {"DocumentWait",
                            Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.CostCredit, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If
                            Else
                                ' Each share becomes its own credit with its TreeID and amounts,
                                ' and its StoreID is passed as the last argument. With two shares
                                ' of 300 and 450 base, two credits are written that sum to the 750
                                ' debit above.
                                For Each col In DtSilaStocks
                                    RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                    {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                    {"TreeID", col.TreeID}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0},
                                    {"Currda", col.CurrAmount}, {"ma", 0}, {"da", col.BaseAmount}, {"DocumentWait",
                                     Writer.ToDec(DocumentWait, Nothing)},
                                    {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                    {"Del", Writer.ToDec(Del, Nothing)}
                                }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.CostCredit, 0, col.StoreID)
                                    ' A failure part way through the loop leaves the earlier share
                                    ' credits written and the rest missing.
                                    If RES <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                        Exit Sub
                                    End If
                                Next
                            End If

                        End If
                        ' MandobExpenseTree is tested as a Boolean. Extra charges are read only when it is
                        ' nonzero.
                        If MandobExpenseTree Then
                            ' Charge rows are matched on the document id, held in the column
                            ' FatoraID, and on DocumentType. Both numbers go through ToDec and are
                            ' formatted with NumberCulture, which is why the culture switch has to
                            ' come first.
                            Dim SqlStr = "SELECT * FROM TblFatoraNisba WHERE FatoraID=" & Writer.ToDec(DocumentId, Nothing) & " AND DocumentType=" & Writer.ToDec(DocumentType, Nothing) & ""
                            ' The result is checked for Nothing and for zero rows before use, so a
                            ' failed or empty read writes no charge legs.
                            Dim DtbNisba As DataTable = Writer.GetDataTable(SqlStr)
                            If Not IsNothing(DtbNisba) AndAlso DtbNisba.Rows.Count > 0 Then
                                ' Rows are posted only when MandobPayRule is 0, or when MandobPayRule is 1 and FatoraType is
                                ' 0. Otherwise the rows read are ignored.
                                If MandobPayRule = 0 OrElse (MandobPayRule = 1 And FatoraType = 0) Then
                                    ' Row indexes the table from zero. Row + 2 is passed as the
                                    ' third argument of each charge leg, so the first row gets 2
                                    ' and the second gets 3. Every other leg in the method passes
                                    ' 0 there.
                                    For Row = 0 To DtbNisba.Rows.Count - 1 Step 1

                                        ' The charge row's own account, converted by ToDec. It is
                                        ' held as Object and written as TreeID without a zero
                                        ' check.
                                        Dim NisbaTree As Object = Writer.ToDec(DtbNisba.Rows(Row)("TreeID"), Nothing)
                                        ' Charge amounts are Double, unlike the Decimal cost
                                        ' figures. The products with ExchangeRate below are
                                        ' therefore computed as Double.
                                        Dim NisbaAmount As Double = 0.0
                                        ' Kept as the raw column value, so it can be tested as
                                        ' text for a percent sign and otherwise converted
                                        ' directly.
                                        Dim _Val = DtbNisba.Rows(Row)("NisbaQema")
                                        Dim _Name = ""
                                        ' A value holding "%" is a rate on CurrNet. For example, "5%"
                                        ' on CurrNet 2000 gives 100. A value without "%" is taken as a
                                        ' fixed currency amount.
                                        If _Val.ToString.Contains("%") Then
                                            ' Only the text before the first percent sign is read,
                                            ' so 12.5% on CurrNet 400 gives 50. The rate applies
                                            ' to CurrNet, not to NetAmount or InvoiceTotal.
                                            NisbaAmount = Writer.ToDec(CurrNet, Nothing) * (Writer.ToDec(_Val.ToString.Split("%")(0), Nothing) / 100)
                                            ' The note comes from the same row's NisbaNote,
                                            ' trimmed, and both legs of the pair carry it.
                                            _Name = DtbNisba.Rows(Row)("NisbaNote").ToString.Trim
                                        Else
                                            ' Without a percent sign the whole value is the
                                            ' amount. For example, 25 gives a charge of 25
                                            ' whatever CurrNet is.
                                            NisbaAmount = Writer.ToDec(_Val, Nothing)
                                            _Name = DtbNisba.Rows(Row)("NisbaNote").ToString.Trim
                                        End If
                                        ' A Double tested as a Boolean. Zero skips the pair, and
                                        ' any nonzero value, negative included, writes both legs.
                                        If NisbaAmount Then

                                            ' Debit side of the charge pair, on MandobExpenseTree
                                            ' with the NeutralDebit role. Currma is NisbaAmount,
                                            ' and ma is that amount times ExchangeRate.
                                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                        {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                        {"TreeID", MandobExpenseTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", NisbaAmount}, {"Currda", 0},
                                        {"ma", NisbaAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait",
                                         Writer.ToDec(DocumentWait, Nothing)},
                                        {"Note", _Name}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                        {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                                    }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.NeutralDebit, Row + 2, 0)
                                            If RES <> "" Then
                                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                                Exit Sub
                                            End If
                                            ' Credit side, on the row's NisbaTree, with the same
                                            ' NisbaAmount, so the pair nets to zero. For example,
                                            ' a charge of 50 at ExchangeRate 3.75 writes 187.5 in
                                            ' ma on the debit and 187.5 in da here.
                                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                        {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                        {"TreeID", NisbaTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                                        {"Currma", 0}, {"Currda", NisbaAmount}, {"ma", 0}, {"da", NisbaAmount * Writer.ToDec(ExchangeRate, Nothing)},
                                        {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)},
                                        {"Note", _Name}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                        {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                                    }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.NeutralCredit, Row + 2, 0)
                                            If RES <> "" Then
                                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                                Exit Sub
                                            End If
                                        End If

                                    Next
                                End If
                            End If
                        End If
                    ElseIf FormType = 3 Then
                        ' Same override rule as in the FormType = 1 branch, here replacing MardodPayTree and
                        ' setting MardodPayTreeOverridden.
                        If SheetFatoraMasrof = 1 And SecondTree <> 0 Then
                            ' The replacement is written into the run's MardodPayTree before the
                            ' first leg uses it.
                            MardodPayTree = SecondTree
                            ' As with the SalesTree flag, this method only ever sets it to True.
                            MardodPayTreeOverridden = True
                        End If

                        ' Mirror of the FormType = 1 layout. Here InvoiceTotal is debited and the cost, discount
                        ' and settlement accounts are credited.
                        RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", MardodPayTree},
                        {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", InvoiceTotal}, {"Currda", 0}, {"ma", InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing)},
                        {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                        {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                    }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                        If RES <> "" Then
                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                            Exit Sub
                        End If

                        ' These stay at the whole TotalCost figures when there is one share. The cost
                        ' credit below then equals the single debit.
                        Dim DecimalSingle As Decimal = Writer.ToDec(TotalCost, Nothing)
                        ' Both figures are computed before any condition, whether or not a cost
                        ' leg follows. A zero ExchangeRate throws here even when SheetFatoraMasrof
                        ' is 1.
                        Dim DecimalTotal As Decimal = Writer.ToDec(TotalCost, Nothing) / Writer.ToDec(ExchangeRate, Nothing)

                        ' Unlike the FormType = 1 branch, the share lookup here does not depend on StopCostSale.
                        If SheetFatoraMasrof = 0 AndAlso TreeJardType = 1 Then
                            ' Declared inside the condition, so every later use of this list is
                            ' also inside it and it is never read unset.
                            Dim DtSilaStocks = SilaInvoiceDocumentPostingService.StockAccountSharesByWeight(Writer.SQLconn.ConnectionString, DocumentId, DocumentType, Writer.ToDec(StoreId, Nothing), False, Writer.ToDec(TotalCost, Nothing), Writer.ToDec(ExchangeRate, Nothing))
                            ' A single share debits the whole of TotalCost. Several shares each debit
                            ' their own amounts, and an empty list writes no cost debit.
                            If DtSilaStocks.Count = 1 Then
                                ' Only the sole share's account is used. Its amounts come from
                                ' TotalCost, which keeps this debit equal to the CostSaleTree
                                ' credit below.
                                Dim _Column As Long = DtSilaStocks.Item(0).TreeID
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", _Column},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", Writer.ToDec(TotalCost, Nothing) / Writer.ToDec(ExchangeRate, Nothing)}, {"Currda", 0},
                                {"ma", Writer.ToDec(TotalCost, Nothing)}, {"da", 0}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.CostDebit, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If
                            Else
                                ' Each share is debited with its own amounts and StoreID. If one
                                ' write fails, the loop leaves with the earlier share debits
                                ' written and no CostSaleTree credit.
                                For Each col In DtSilaStocks
                                    RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                    {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                    {"TreeID", col.TreeID}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", col.CurrAmount},
                                    {"Currda", 0}, {"ma", col.BaseAmount}, {"da", 0}, {"DocumentWait",
                                     Writer.ToDec(DocumentWait, Nothing)},
                                    {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                    {"Del", Writer.ToDec(Del, Nothing)}
                                }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.CostDebit, 0, col.StoreID)
                                    If RES <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                        Exit Sub
                                    End If
                                Next
                                ' The totals are rebuilt from the shares after they are posted, so
                                ' the single credit to CostSaleTree equals the per-store debits. For
                                ' example, 300 + 450 base gives a credit of 750.
                                DecimalSingle = 0
                                DecimalTotal = 0
                                For Each col In DtSilaStocks
                                    DecimalSingle = DecimalSingle + col.BaseAmount
                                    DecimalTotal = DecimalTotal + col.CurrAmount
                                Next
                            End If
                        End If

                        ' The CostSaleTree credit is written without testing CostSaleTree, unlike the FormType = 1
                        ' branch.
                        If SheetFatoraMasrof = 0 AndAlso TreeJardType = 1 Then
                            ' With an empty share list, the Else path posts no debits and the
                            ' resummed totals are 0, so this credit is written with zero amounts.
                            ' With one share it carries the full TotalCost figures.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CostSaleTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", DecimalTotal},
                            {"ma", 0}, {"da", DecimalSingle}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)},
                            {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.CostCredit, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If
                        End If
                        ' The discount leg here is a credit, the reverse of the FormType = 1 branch.
                        If DiscountAmount Then
                            ' DiscountAmount goes in Currda, and DiscountAmount times ExchangeRate
                            ' in da. These are the reverse columns of the FormType = 1 discount
                            ' leg; the account and the note are the same.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AllowedDiscountTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", DiscountAmount}, {"ma", 0}, {"da", DiscountAmount * Writer.ToDec(
                            ExchangeRate, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                            {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                        End If

                        ' Same split rule as in the FormType = 1 branch: both CardTree and CardAmount must be
                        ' nonzero. These legs carry GarmetraAmalID but not GarmetraAmalHarakaType.
                        If CardTree <> 0 AndAlso CardAmount <> 0 Then
                            ' The payment side is credited here with the SettlementCredit role,
                            ' where the FormType = 1 branch debits it with the Normal role. For
                            ' example, CashAmount 60 and CardAmount 40 at ExchangeRate 3.75 give
                            ' da of 225 and 150.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                {"TreeID", CashTree}, {"Currma", 0}, {"Currda", CashAmount},
                                {"ma", 0}, {"da", CashAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                                {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)},
                                {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.SettlementCredit, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If


                            ' Card credit on CardTree. Together with the cash credit and the
                            ' discount credit, it balances the InvoiceTotal debit only when those
                            ' amounts add up to InvoiceTotal.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                {"TreeID", CardTree}, {"Currma", 0}, {"Currda", CardAmount},
                                {"ma", 0}, {"da", CardAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                                {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)},
                                {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.SettlementCredit, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                        Else
                            ' Without a card split, the whole NetAmount is credited to CashTree.
                            ' For example, InvoiceTotal 200 with a discount of 10 needs NetAmount
                            ' 190 for the debits and credits to match.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                {"TreeID", CashTree}, {"Currma", 0}, {"Currda", NetAmount},
                                {"ma", 0}, {"da", NetAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                                {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)},
                                {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.SettlementCredit, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                        End If
                        ' The charge pairs are mirrored against the FormType = 1 branch. NisbaTree is
                        ' debited and MandobExpenseTree is credited, with the same Row + 2 numbering.
                        If MandobExpenseTree Then
                            ' Same charge read as in the FormType = 1 branch, with the same
                            ' FatoraID and DocumentType match and the same MandobPayRule and
                            ' FatoraType filter.
                            Dim SqlStr = "SELECT * FROM TblFatoraNisba WHERE FatoraID=" & Writer.ToDec(DocumentId, Nothing) & " AND DocumentType=" & Writer.ToDec(DocumentType, Nothing) & ""
                            Dim DtbNisba As DataTable = Writer.GetDataTable(SqlStr)
                            If Not IsNothing(DtbNisba) AndAlso DtbNisba.Rows.Count > 0 Then
                                ' Any MandobPayRule other than 0 or 1 skips every row that was
                                ' read.
                                If MandobPayRule = 0 OrElse (MandobPayRule = 1 And FatoraType = 0) Then
                                    For Row = 0 To DtbNisba.Rows.Count - 1 Step 1

                                        ' Converted the same way as in the FormType = 1 branch,
                                        ' but here this account takes the debit.
                                        Dim NisbaTree As Object = Writer.ToDec(DtbNisba.Rows(Row)("TreeID"), Nothing)
                                        Dim NisbaAmount As Double = 0.0
                                        Dim _Val = DtbNisba.Rows(Row)("NisbaQema")
                                        Dim _Name = ""
                                        If _Val.ToString.Contains("%") Then
                                            ' Percent values apply to CurrNet here as well. For
                                            ' example, 10% on CurrNet 350 gives a charge of 35.
                                            NisbaAmount = Writer.ToDec(CurrNet, Nothing) * (Writer.ToDec(_Val.ToString.Split("%")(0), Nothing) / 100)
                                            _Name = DtbNisba.Rows(Row)("NisbaNote").ToString.Trim
                                        Else
                                            NisbaAmount = Writer.ToDec(_Val, Nothing)
                                            _Name = DtbNisba.Rows(Row)("NisbaNote").ToString.Trim
                                        End If
                                        ' A charge that converts to zero writes no pair.
                                        If NisbaAmount Then

                                            ' Debit on the row's NisbaTree, with the NeutralDebit
                                            ' role and the Row + 2 number. This is the account the
                                            ' FormType = 1 branch credits.
                                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                        {"TreeID", NisbaTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", NisbaAmount}, {"Currda", 0},
                        {"ma", NisbaAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait",
                         Writer.ToDec(DocumentWait, Nothing)},
                        {"Note", _Name}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                        {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                    }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.NeutralDebit, Row + 2, 0)
                                            If RES <> "" Then
                                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                                Exit Sub
                                            End If
                                            ' Credit on MandobExpenseTree for the same amount, so
                                            ' each pair nets to zero in both the currency and the
                                            ' base columns.
                                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                        {"TreeID", MandobExpenseTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", NisbaAmount},
                        {"ma", 0}, {"da", NisbaAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait",
                         Writer.ToDec(DocumentWait, Nothing)},
                        {"Note", _Name}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                        {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                    }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.NeutralCredit, Row + 2, 0)
                                            If RES <> "" Then
                                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                                Exit Sub
                                            End If
                                        End If

                                    Next
                                End If
                            End If
                        End If

                    ElseIf FormType = 2 Then
                        ' Only TreeJardType values 0 and 1 write legs in this branch. Any other value posts
                        ' nothing for this document.
                        If TreeJardType = 0 Then

                            ' The SecondTree override runs before the debit it affects, and
                            ' TotalShraTree keeps the new value for the rest of this run.
                            If SheetFatoraMasrof = 1 And SecondTree <> 0 Then
                                TotalShraTree = SecondTree
                                TotalShraTreeOverridden = True
                            End If

                            ' The gross InvoiceTotal is debited, and the discount and CashTree
                            ' credits below balance it. For example, InvoiceTotal 200,
                            ' DiscountAmount 10 and NetAmount 190 give credits of 10 + 190 = 200.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", TotalShraTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", InvoiceTotal}, {"Currda", 0},
                            {"ma", InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note},
                            {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If
                            ' The discount account here is AlKhasmAlMoktasabTree, while the TreeJardType = 1 path below uses
                            ' AlKhasmAlMoktasabTree1.
                            If DiscountAmount Then
                                ' A credit, with DiscountAmount in Currda and DiscountAmount times
                                ' ExchangeRate in da.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AlKhasmAlMoktasabTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", DiscountAmount},
                                {"ma", 0}, {"da", DiscountAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait",
                                 Writer.ToDec(DocumentWait, Nothing)},
                                {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If


                            End If
                            ' This credit to CashTree carries the GarmetraAmal fields, which the debit above
                            ' does not.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                            Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", 0}, {"Currda", NetAmount}, {"ma", 0}, {"da", NetAmount * Writer.ToDec(ExchangeRate, Nothing)},
                            {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                        ElseIf TreeJardType = 1 Then
                            ' The debit account is the store's StoreTreeID for store StoreId. If SheetFatoraMasrof
                            ' is 1 and SecondTree is nonzero, SecondTree is used instead. Unlike the TreeJardType = 0
                            ' path, this override sets no flag, so it does not cause RefreshBalanceLineAfterOverride to be
                            ' invoked.
                            Dim strStor As String = "SELECT StoreTreeID FROM TblStore WHERE StoreID=" & Writer.ToDec(StoreId, Nothing)
                            ' GetValue reads StoreTreeID for StoreId, and ToDec converts it. The
                            ' value is held as Object so that SecondTree, assigned next, can
                            ' replace it.
                            Dim _StoreTree As Object = Writer.ToDec(Writer.GetValue(strStor, "StoreTreeID"), Nothing)
                            If SheetFatoraMasrof = 1 And SecondTree <> 0 Then
                                ' Replaces only the local _StoreTree. No member of the run
                                ' changes, which is why no flag follows.
                                _StoreTree = SecondTree
                            End If

                            ' Same amounts and fields as the TreeJardType = 0 debit; only the
                            ' account differs. No work-order fields are carried.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", _StoreTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", InvoiceTotal}, {"Currda", 0}, {"ma", InvoiceTotal * Writer.ToDec(
                            ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                            ' The credit accounts in this path are the same as in the TreeJardType = 0
                            ' path, except that the discount goes to AlKhasmAlMoktasabTree1.
                            If DiscountAmount Then
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AlKhasmAlMoktasabTree1},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", DiscountAmount},
                                {"ma", 0}, {"da", DiscountAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait",
                                 Writer.ToDec(DocumentWait, Nothing)},
                                {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If
                            End If

                            ' As on the TreeJardType = 0 path, this CashTree credit is the only
                            ' leg here with GarmetraAmalID and GarmetraAmalHarakaType.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                            Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", 0}, {"Currda", NetAmount}, {"ma", 0}, {"da", NetAmount * Writer.ToDec(ExchangeRate, Nothing)},
                            {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub

                            End If

                        End If
                    ElseIf FormType = 4 Then
                        ' Mirror of the FormType = 2 branch. CashTree is debited for NetAmount, the discount is
                        ' debited, and the other account is credited for InvoiceTotal.
                        If TreeJardType = 0 Then
                            ' The CashTree debit comes first here and carries the work-order
                            ' fields. This is the reverse of the FormType = 2 order, where the
                            ' cash leg is the last credit.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                            Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", NetAmount}, {"Currda", 0}, {"ma", NetAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0},
                            {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub

                            End If
                            If DiscountAmount Then
                                ' Discount as a debit on AlKhasmAlMoktasabTree. For example,
                                ' DiscountAmount 10 at ExchangeRate 3.75 gives ma 37.5.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AlKhasmAlMoktasabTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", DiscountAmount}, {"Currda", 0}, {"ma", DiscountAmount * Writer.ToDec(
                                ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If

                            End If

                            ' Same override as the other branches, here replacing MardodShraTree and setting
                            ' MardodShraTreeOverridden.
                            If SheetFatoraMasrof = 1 And SecondTree <> 0 Then
                                ' The override is applied after the two debits and before the
                                ' credit that uses MardodShraTree, so the debits are not affected
                                ' by it.
                                MardodShraTree = SecondTree
                                MardodShraTreeOverridden = True
                            End If

                            ' InvoiceTotal is credited to balance the NetAmount and discount
                            ' debits. For example, NetAmount 190 and a discount of 10 are matched
                            ' by InvoiceTotal 200.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", MardodShraTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", InvoiceTotal}, {"ma", 0},
                            {"da", InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note},
                            {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If
                        ElseIf TreeJardType = 1 Then

                            ' Same debits as the TreeJardType = 0 path. The credit then goes to the store
                            ' account of StoreId, looked up below.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                            Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", NetAmount}, {"Currda", 0}, {"ma", NetAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0},
                            {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                            If DiscountAmount Then
                                ' Discount debit on AlKhasmAlMoktasabTree1, an account the
                                ' TreeJardType = 0 path does not use.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AlKhasmAlMoktasabTree1},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", DiscountAmount}, {"Currda", 0}, {"ma", DiscountAmount * Writer.ToDec(
                                ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If

                            End If

                            ' As in the FormType = 2 branch, a SecondTree override in this path sets no flag.
                            Dim strStor As String = "SELECT StoreTreeID FROM TblStore WHERE StoreID=" & Writer.ToDec(StoreId, Nothing)
                            ' Looked up only after both debits are written, and held as Object so
                            ' SecondTree can replace it.
                            Dim _StoreTree As Object = Writer.ToDec(Writer.GetValue(strStor, "StoreTreeID"), Nothing)
                            If SheetFatoraMasrof = 1 And SecondTree <> 0 Then
                                ' Only the local changes; the run's members and flags stay as they
                                ' were.
                                _StoreTree = SecondTree
                            End If

                            ' Credit of InvoiceTotal on the store account or on SecondTree. For
                            ' example, InvoiceTotal 200 at ExchangeRate 3.75 gives da 750.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", _StoreTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", InvoiceTotal}, {"ma", 0}, {"da", InvoiceTotal * Writer.ToDec(
                            ExchangeRate, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If

                        End If
                    ElseIf FormType = 6 Then
                        ' Only TreeJardType = 1 writes legs. Any other value, including 0, posts nothing
                        ' for this document.
                        If TreeJardType <> 0 Then
                            ' Inside the nonzero test, only the value 1 goes on to the legs.
                            ' Values such as 2 pass the outer test but write nothing.
                            If TreeJardType = 1 Then
                                ' Unlike the cost lookups in the FormType = 1 and FormType = 3 branches,
                                ' this call passes True and uses InvoiceTotal times ExchangeRate as the base amount.
                                ' The shares are then debited in place of one account.
                                Dim DtSilaStocks = SilaInvoiceDocumentPostingService.StockAccountSharesByWeight(Writer.SQLconn.ConnectionString, DocumentId, DocumentType, Writer.ToDec(StoreId, Nothing), True, InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing), Writer.ToDec(ExchangeRate, Nothing))
                                ' A single share takes the full InvoiceTotal figures, not its own
                                ' BaseAmount, so the debit matches the credits below exactly.
                                If DtSilaStocks.Count = 1 Then
                                    Dim _Column As Long = DtSilaStocks.Item(0).TreeID
                                    RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", _Column},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", InvoiceTotal}, {"Currda", 0}, {"ma", InvoiceTotal * Writer.ToDec(
                            ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                    If RES <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                        Exit Sub
                                    End If
                                Else
                                    ' Several shares each get a Normal debit with their own
                                    ' amounts. The last argument stays 0 here, unlike the cost
                                    ' legs that pass StoreID. An empty list writes no debit, but
                                    ' the discount and CashTree credits below are still written.
                                    For Each col In DtSilaStocks
                                        RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                    {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                    {"TreeID", col.TreeID}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", col.CurrAmount},
                                    {"Currda", 0}, {"ma", col.BaseAmount}, {"da", 0}, {"DocumentWait",
                                     Writer.ToDec(DocumentWait, Nothing)},
                                    {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                    {"Del", Writer.ToDec(Del, Nothing)}
                                }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                        If RES <> "" Then
                                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                            Exit Sub
                                        End If
                                    Next
                                End If

                                ' The discount is a credit to AlKhasmAlMoktasabTree1, then CashTree is credited for NetAmount.
                                If DiscountAmount Then
                                    ' The discount and NetAmount are the credits that match the
                                    ' InvoiceTotal debit. For example, 200 is debited against
                                    ' credits of 10 and 190.
                                    RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                    {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AlKhasmAlMoktasabTree1},
                                    {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", DiscountAmount},
                                    {"ma", 0}, {"da", DiscountAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait",
                                     Writer.ToDec(DocumentWait, Nothing)},
                                    {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                    {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                                }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                    If RES <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                        Exit Sub
                                    End If

                                End If

                                ' Closing credit to CashTree for NetAmount. Like the other cash
                                ' legs in the method, it carries the work-order fields.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                                Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", 0}, {"Currda", NetAmount}, {"ma", 0}, {"da", NetAmount * Writer.ToDec(ExchangeRate, Nothing)},
                                {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub

                                End If
                            End If
                        End If
                    ElseIf FormType = 10 Then
                        ' Zero, and any value other than 1, writes nothing for a store move.
                        If TreeJardType <> 0 Then
                            If TreeJardType = 1 Then
                                ' Store-to-store move of the base amount TotalCost, with the currency
                                ' figure derived as TotalCost / ExchangeRate. The store account of FromStoreId is debited
                                ' and the store account of ToStoreId is credited for the same figures,
                                ' so the pair nets to zero.
                                Dim strStor As String = "SELECT StoreTreeID FROM TblStore WHERE StoreID=" & Writer.ToDec(FromStoreId, Nothing)
                                ' The source store's account, from FromStoreId. It is held as
                                ' Object and used without a zero check.
                                Dim _StoreTree As Object = Writer.ToDec(Writer.GetValue(strStor, "StoreTreeID"), Nothing)

                                ' Debit of TotalCost in base, with the currency figure found by
                                ' division. For example, TotalCost 750 at ExchangeRate 3.75 gives
                                ' Currma 200 and ma 750. A zero ExchangeRate throws here and ends
                                ' the run in the Catch.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                            {"TreeID", _StoreTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                            {"Currma", (Writer.ToDec(TotalCost, Nothing) / Writer.ToDec(ExchangeRate, Nothing))}, {"Currda", 0},
                            {"ma", (Writer.ToDec(TotalCost, Nothing))}, {"da", 0}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)},
                            {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If


                                ' The receiving store's account is looked up separately. When FromStoreId
                                ' and ToStoreId name the same store, both legs hit one account.
                                Dim strStorTo As String = "SELECT StoreTreeID FROM TblStore WHERE StoreID=" & Writer.ToDec(ToStoreId, Nothing)
                                ' The destination account is read with a second query. ToStoreId
                                ' is formatted with NumberCulture, like every other number joined
                                ' into SQL text.
                                Dim _StoreToTree As Object = Writer.ToDec(Writer.GetValue(strStorTo, "StoreTreeID"), Nothing)

                                ' Credit with the same figures as the debit. If this write fails
                                ' in a run without CommitAsBatch, the debit to the source store is
                                ' already written.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                            {"TreeID", _StoreToTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                            {"Currma", 0}, {"Currda", (Writer.ToDec(TotalCost, Nothing) / Writer.ToDec(ExchangeRate, Nothing))},
                            {"ma", 0}, {"da", (Writer.ToDec(TotalCost, Nothing))}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)},
                            {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If

                            End If
                        End If
                    ElseIf FormType = 14 Then
                        If TreeJardType <> 0 Then
                            If TreeJardType = 1 Then
                                ' Store-to-store move of the currency amount InvoiceAlsafy. For example, InvoiceAlsafy
                                ' 200 at ExchangeRate 3.75 gives 750 on each leg. The store account of EntajStoreId
                                ' is debited and the store account of StoreId is credited.
                                Dim strStorFrom As String = "SELECT StoreTreeID FROM TblStore WHERE StoreID=" & Writer.ToDec(EntajStoreId, Nothing)
                                ' The account of EntajStoreId, the store debited in this move.
                                Dim _StoreFromTree As Object = Writer.ToDec(Writer.GetValue(strStorFrom, "StoreTreeID"), Nothing)
                                ' InvoiceAlsafy goes through ToDec before use, unlike InvoiceTotal
                                ' elsewhere in the method. For example, 200 at ExchangeRate 3.75
                                ' writes Currma 200 and ma 750.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                            {"TreeID", _StoreFromTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                            {"Currma", Writer.ToDec(InvoiceAlsafy, Nothing)}, {"Currda", 0},
                            {"ma", Writer.ToDec(InvoiceAlsafy, Nothing) * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)},
                            {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If
                                ' The receiving account comes from StoreId, not from a separate
                                ' destination member.
                                Dim strStorTo As String = "SELECT StoreTreeID FROM TblStore WHERE StoreID=" & Writer.ToDec(StoreId, Nothing)
                                Dim _StoreToTree As Object = Writer.ToDec(Writer.GetValue(strStorTo, "StoreTreeID"), Nothing)

                                ' Credit with the same InvoiceAlsafy figures as the debit, so the
                                ' pair nets to zero. If both stores share a StoreTreeID, both legs
                                ' land on one account.
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                            {"TreeID", _StoreToTree}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)},
                            {"Currma", 0}, {"Currda", Writer.ToDec(InvoiceAlsafy, Nothing)},
                            {"ma", 0}, {"da", Writer.ToDec(InvoiceAlsafy, Nothing) * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)},
                            {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If
                            End If
                        End If
                    ElseIf FormType = 15 Then
                        ' CashTree is debited for NetAmount and the discount account AllowedDiscountTree for DiscountAmount. The stock
                        ' shares of InvoiceTotal are credited below.
                        If TreeJardType = 1 Then
                            ' Debit of NetAmount to CashTree, with the work-order fields. For
                            ' example, NetAmount 190 at ExchangeRate 3.75 gives ma 712.5.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                        {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                        Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", NetAmount}, {"Currda", 0}, {"ma", NetAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0},
                        {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                        {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                    }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub

                            End If

                            ' The two debits equal InvoiceTotal, and so match the share credits,
                            ' only when NetAmount plus DiscountAmount equals InvoiceTotal.
                            If DiscountAmount Then
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AllowedDiscountTree},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", DiscountAmount}, {"Currda", 0},
                                {"ma", DiscountAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"da", 0}, {"DocumentWait",
                                 Writer.ToDec(DocumentWait, Nothing)},
                                {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                                {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub
                                End If
                            End If

                            ' The credit side comes from the same share lookup as in the FormType = 6
                            ' branch. A single share takes all of InvoiceTotal, and an empty list writes no
                            ' credit.
                            If TreeJardType = 1 Then
                                ' Same arguments as the FormType = 6 and FormType = 16 lookups:
                                ' True, and InvoiceTotal in base.
                                Dim DtSilaStocks = SilaInvoiceDocumentPostingService.StockAccountSharesByWeight(Writer.SQLconn.ConnectionString, DocumentId, DocumentType, Writer.ToDec(StoreId, Nothing), True, InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing), Writer.ToDec(ExchangeRate, Nothing))
                                ' One share takes the whole InvoiceTotal as a credit on its
                                ' account, whatever amounts the share itself carries.
                                If DtSilaStocks.Count = 1 Then
                                    Dim _Column As Long = DtSilaStocks.Item(0).TreeID
                                    RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", _Column},
                                {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", InvoiceTotal}, {"ma", 0},
                                {"da", InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note},
                                {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                            }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)

                                    If RES <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                        Exit Sub

                                    End If
                                Else
                                    ' Several shares are each credited with their own CurrAmount
                                    ' and BaseAmount. The method does not compare their sum with
                                    ' the debits above.
                                    For Each col In DtSilaStocks
                                        RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                    {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                    {"TreeID", col.TreeID}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0},
                                    {"Currda", col.CurrAmount}, {"ma", 0}, {"da", col.BaseAmount}, {"DocumentWait",
                                     Writer.ToDec(DocumentWait, Nothing)},
                                    {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                    {"Del", Writer.ToDec(Del, Nothing)}
                                }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                        If RES <> "" Then
                                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                            Exit Sub

                                        End If
                                    Next
                                End If
                            End If
                        End If

                    ElseIf FormType = 16 Then
                        ' The store shares of InvoiceTotal are debited. The discount credit goes to AlKhasmAlMoktasabTree1 and
                        ' the CashTree credit is NetAmount, as in the FormType = 6 branch but without the TreeJardType <> 0
                        ' wrapper.
                        If TreeJardType = 1 Then
                            ' Lookup with True and InvoiceTotal in base. For example, InvoiceTotal
                            ' 200 at ExchangeRate 3.75 passes 750.
                            Dim DtSilaStocks = SilaInvoiceDocumentPostingService.StockAccountSharesByWeight(Writer.SQLconn.ConnectionString, DocumentId, DocumentType, Writer.ToDec(StoreId, Nothing), True, InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing), Writer.ToDec(ExchangeRate, Nothing))
                            ' A single share is debited with InvoiceTotal itself rather than with
                            ' its own amounts.
                            If DtSilaStocks.Count = 1 Then

                                Dim _Column As Long = DtSilaStocks.Item(0).TreeID
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", _Column},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", InvoiceTotal}, {"Currda", 0}, {"ma", InvoiceTotal * Writer.ToDec(ExchangeRate, Nothing)},
                            {"da", 0}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub

                                End If
                            Else
                                ' Several shares are debited one by one. An empty list posts no
                                ' debit, but the credits below are still written.
                                For Each col In DtSilaStocks
                                    RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                    {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)},
                                    {"TreeID", col.TreeID}, {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", col.CurrAmount},
                                    {"Currda", 0}, {"ma", col.BaseAmount}, {"da", 0}, {"DocumentWait",
                                     Writer.ToDec(DocumentWait, Nothing)},
                                    {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)}, {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)},
                                    {"Del", Writer.ToDec(Del, Nothing)}
                                }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                    If RES <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                        Exit Sub

                                    End If
                                Next
                            End If

                            ' Discount credit, skipped at zero. For example, 10 at ExchangeRate
                            ' 3.75 gives da 37.5.
                            If DiscountAmount Then
                                RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", AlKhasmAlMoktasabTree1},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"Currma", 0}, {"Currda", DiscountAmount}, {"ma", 0},
                            {"da", DiscountAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait",
                             Writer.ToDec(DocumentWait, Nothing)},
                            {"Note", "خصم من" & " [ " & Title & " ] " & "رقم: " & (DocumentId)}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                                If RES <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                    Exit Sub

                                End If

                            End If

                            ' Closing CashTree credit for NetAmount. With InvoiceTotal 200 and a
                            ' discount of 10, NetAmount 190 brings the credits to 200.
                            RES = FatoraForm.AddJournalFieldRow(Writer, SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                            {"QaidID", QaidId}, {"DocumentType", DocumentType}, {"DocumentID", Writer.ToDec(DocumentId, Nothing)}, {"TreeID", CashTree},
                            {"TreeCostID", Writer.ToDec(TreeCostId, Nothing)}, {"GarmetraAmalID", Writer.ToDec(WorkOrderId, Nothing)}, {"GarmetraAmalHarakaType",
                             Writer.ToDec(WorkOrderMoveType, Nothing)}, {"Currma", 0}, {"Currda", NetAmount}, {"ma", 0},
                            {"da", NetAmount * Writer.ToDec(ExchangeRate, Nothing)}, {"DocumentWait", Writer.ToDec(DocumentWait, Nothing)}, {"Note", Note}, {"CurrID", Writer.ToDec(CurrencyId, Nothing)},
                            {"CurrSarf", Writer.ToDec(ExchangeRate, Nothing)}, {"Del", Writer.ToDec(Del, Nothing)}
                        }, {DimensionFragment}), SilaDataAccess.InvoiceJournalLegRole.Normal, 0, 0)
                            If RES <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(RES), "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, RES, "")
                                Exit Sub
                            End If
                        End If

                    End If
                End If

                ' In a CommitAsBatch run, nothing is final until this call returns. Committed is set only after it
                ' succeeds, so an exception inside it still counts as uncommitted in the Catch and
                ' the Finally.
                If CommitAsBatch Then
                    ' SkipSetItemOrHesabMelsavel = 0 is passed as a Boolean in both positions. SkipSetItemOrHesabMelsavel = 0 also decides below
                    ' whether balances are recomputed on a non-CommitAsBatch run.
                    Writer.CommitInvoiceJournalBatch(DocumentId, DocumentType, QaidId, DocumentWait, SkipSetItemOrHesabMelsavel = 0, SkipSetItemOrHesabMelsavel = 0, CostAsSarShra, JournalSnapshot, FormType, MarblePostingAction, StagedSalesPosting)
                    ' Set right after the commit returns and before any further step. A later
                    ' failure, in publishing or in storing the snapshot, is then reported as a
                    ' post-commit failure and not as a refused posting.
                    Committed = True
                    ' StagedSalesPosting marks the atomic path. Without it, the legacy batch keeps
                    ' QaidId as it was.
                    If StagedSalesPosting IsNot Nothing Then
                        ' The committed QaidID can differ from the one the legs were built with.
                        ' QaidId is replaced before anything else uses it.
                        QaidId = StagedSalesPosting.CommittedQaidID
                        ' Published only after QaidId holds the committed id, so this call and
                        ' every step after it see the final value.
                        FatoraForm.PublishAtomicSalesPosting(StagedSalesPosting, JournalContext)
                    End If
                    ' The snapshot dictionary is shared with other runs. It is written only under
                    ' PendingSaveQaidLock, the same lock the Finally takes for its version check.
                    SyncLock FatoraForm.PendingSaveQaidLock
                        ' The key is built from DocumentId, DocumentType and the connection
                        ' string. A later commit with the same key replaces the stored snapshot.
                        FatoraForm.JournalCommittedSnapshots(FatoraForm.InvoiceJournalTaskKey(DocumentId, DocumentType, JournalContext.ConnectionString)) = JournalSnapshot
                    End SyncLock
                End If

                ' Balances are recomputed here only when SkipSetItemOrHesabMelsavel is 0 and the run is not CommitAsBatch.
                If SkipSetItemOrHesabMelsavel = 0 AndAlso Not CommitAsBatch Then
                    ' X becomes 1 when any zero account id is seen, in OldTrees or in the stored
                    ' legs, and later decides whether the account file warning is shown.
                    Dim X = 0
                    ' Without OldTrees, no balances are recomputed. RefusalText is set so the failure text is
                    ' kept, and the method leaves with the Finally still running.
                    If IsNothing(OldTrees) Then
                        ' Set before the message, so the failure text can be read after the run
                        ' even though no exception was thrown.
                        RefusalText = "خـطـأ فـي تـعـديـل رصـيد الـحسـاب"
                        ' The message box is shown from the thread running the journal, without
                        ' FatoraForm.Invoke.
                        DevExpress.XtraEditors.XtraMessageBox.Show("خـطـأ فـي تـعـديـل رصـيد الـحسـاب", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Leaves without recomputing any balance and without the balance-line
                        ' refresh. Committed plays no part here, because this path is never
                        ' CommitAsBatch.
                        Exit Sub
                    Else
                        ' Each account is collected once, both from OldTrees and from the legs now
                        ' stored under QaidId. That way, accounts that lost legs and accounts that
                        ' gained them are both recomputed.
                        Dim TreeIDsTbl As New List(Of Long)
                        ' OldTrees rows are visited in order. For example, TreeIDs 5, 7 and 5 give
                        ' the list 5, 7.
                        For Rowe = 0 To OldTrees.Rows.Count - 1 Step 1
                            ' A zero account id in OldTrees marks the account file as faulty through X.
                            ' The zero id is still added to the list.
                            If OldTrees.Rows(Rowe).Item("TreeID") = 0 Then
                                ' X is only ever raised to 1 in this method; nothing lowers it
                                ' again.
                                X = 1
                            End If
                            ' ToDec and then CLng turn the cell into a Long. CLng rounds a
                            ' fraction, so 7.6 becomes 8.
                            Dim TreeID As Long = CLng(Writer.ToDec(OldTrees.Rows(Rowe).Item("TreeID"), Nothing))
                            ' Contains scans the list, so each account is kept once, in first-seen
                            ' order.
                            If Not TreeIDsTbl.Contains(TreeID) Then
                                TreeIDsTbl.Add(TreeID)
                            End If
                        Next

                        ' A separate connection is opened from JournalContext.ConnectionString
                        ' instead of Writer. The Using blocks close the reader, command and
                        ' connection even if the read throws.
                        Using cnTrees As New Data.SqlClient.SqlConnection(JournalContext.ConnectionString)
                            cnTrees.Open()
                            ' Unlike the other SQL text in the method, this query is
                            ' parameterized, so QaidId here does not depend on the thread culture.
                            Using cmTrees As New Data.SqlClient.SqlCommand("SELECT TreeID FROM TblQaid WHERE QaidID=@qaid", cnTrees)
                                ' QaidId is converted through ToDec and CLng to fit the BigInt
                                ' parameter.
                                cmTrees.Parameters.Add("@qaid", Data.SqlDbType.BigInt).Value = CLng(Writer.ToDec(QaidId, Nothing))
                                Using dr = cmTrees.ExecuteReader()
                                    While dr.Read()
                                        ' A null TreeID is read as 0. That both raises X and adds
                                        ' 0 to the list.
                                        Dim TreeID As Long = If(dr.IsDBNull(0), 0L, Convert.ToInt64(dr(0)))
                                        If TreeID = 0 Then
                                            X = 1
                                        End If
                                        ' Accounts already taken from OldTrees are not added
                                        ' again, so an account with both old and new legs is
                                        ' recomputed once.
                                        If Not TreeIDsTbl.Contains(TreeID) Then
                                            TreeIDsTbl.Add(TreeID)
                                        End If
                                    End While
                                End Using
                            End Using
                        End Using


                        ' SetTreeMelsavel_Core runs once per collected account, zero included, in
                        ' the order they were gathered. An exception here reaches the Catch after
                        ' some balances have already been recomputed.
                        For Each Fatora In TreeIDsTbl
                            SetTreeMelsavel_Core(Fatora, JournalContext.ConnectionString, True)
                        Next

                        ' The account file warning is shown only when UserId is nonzero and a zero
                        ' account id was seen.
                        If Writer.ToDec(UserId, Nothing) <> 0 Then
                            ' OldTrees cannot be Nothing in this branch, so only X decides whether
                            ' the warning appears.
                            If IsNothing(OldTrees) OrElse X = 1 Then
                                DevExpress.XtraEditors.XtraMessageBox.Show("يوجد خطأ في ملف الحسابات, يجب الإتصال بمسـؤول النظـام", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If
                End If

                ' Runs RefreshBalanceLine on the form's thread through FatoraForm.Invoke, using BalanceRefreshStep when it is set. Any
                ' exception from Invoke, including a disposed form, is swallowed, so it never
                ' reaches the Catch and never reports a posted journal as failed.
                If JournalContext.TreeID <> 0 Then
                    ' The inner Try keeps a UI failure out of the outer Catch; by this point the
                    ' legs are already written or committed.
                    Try
                        ' Control.Invoke waits until the form's thread has run the step, so the
                        ' run reaches the Finally only after the refresh has finished or failed.
                        FatoraForm.Invoke(If(BalanceRefreshStep, New UiStepCallback(AddressOf RefreshBalanceLine)))
                    Catch
                    End Try
                End If
            Catch failure As Exception
                ' Once Committed is True the journal is already committed. Only a reopen hint is shown,
                ' and the Finally neither suspends nor restores a draft.
                If Committed Then
                    ' Blank detail strings are passed, because an exception carries no RES text.
                    ' The message itself is fixed.
                    FrmVelratoErrorDetails.ShowFailure("تم ترحيل الفاتورة. أعد فتحها لتحديث العرض.", failure, "FrmFatora.SaveTblQaid_FireAndForget", FatoraForm, "", "")

                Else
                    ' Before commit, the failure is recorded and turned into the refusal text kept
                    ' in RefusalText.
                    VelratoFailureDiagnostics.Capture(
                            failure, "FrmFatora.SaveTblQaid_FireAndForget", "", Nothing)
                    ' RefusalText is also the text the Finally extends with the suspension outcome. It
                    ' must be set before the Finally runs.
                    RefusalText = FatoraForm.InvoicePostingRefusalText(failure)
                    ' A CommitAsBatch run shows nothing here. Its message is built up in RefusalText by the Finally
                    ' instead.
                    If Not CommitAsBatch Then
                        ' RefusalText is passed both as the main text and as the detail, with the
                        ' exclamation icon. Only runs without CommitAsBatch reach this call.
                        FrmVelratoErrorDetails.ShowFailureWithSeverity(
                            RefusalText,
                            failure,
                            "FrmFatora.SaveTblQaid_FireAndForget",
                            FatoraForm,
                            RefusalText,
                            MessageBoxIcon.Exclamation,
                            "")
                    End If

                End If
            Finally
                ' This covers the Exit Sub paths, which show a failure but leave RefusalText blank. RefusalText
                ' must be a string, not Nothing, when this line runs.
                If CommitAsBatch AndAlso Not Committed AndAlso RefusalText.Trim() = "" Then
                    ' RefusalText is filled only when nothing else has set it, so a text from the
                    ' Catch is never overwritten.
                    RefusalText = "لم يكتمل تكوين قيد الفاتورة؛ لم تُستبدل أطرافه. أعد تحميل المستند وراجع بياناته."
                End If

                ' In the atomic path (StagedSalesPosting set), an uncommitted run restores the draft presentation
                ' instead of suspending anything.
                If StagedSalesPosting IsNot Nothing AndAlso Not Committed Then
                    ' Restores the draft presentation whether the uncommitted exit was an early
                    ' Exit Sub or an exception.
                    FatoraForm.RestoreAtomicSalesDraftPresentation(JournalContext)
                End If

                ' In the legacy path, an uncommitted CommitAsBatch run suspends the posting. The suspension
                ' is skipped when a newer request has since been registered for the same document.
                If CommitAsBatch AndAlso StagedSalesPosting Is Nothing AndAlso Not Committed Then
                    ' An exception from the lock region or from ShowRefusal is caught here, so the
                    ' Finally still reaches the culture restore.
                    Try
                        ' Stays Nothing when the version check fails or the lock region throws,
                        ' and in that case no outcome line is added to RefusalText.
                        Dim suspendOutcome As TelvaBex.VelratoInvoicePostingResult = Nothing
                        ' Built with the same arguments as the key under which a successful commit
                        ' stores its snapshot, so both dictionaries are keyed alike.
                        Dim taskKey = FatoraForm.InvoiceJournalTaskKey(DocumentId, DocumentType, JournalContext.ConnectionString)
                        ' The version check and the suspension call run under one hold of the
                        ' lock. If the stored version differs from JournalContext.RequestVersion, or none is
                        ' stored, nothing is suspended.
                        SyncLock FatoraForm.PendingSaveQaidLock
                            ' Receives the version stored for this document, if there is one.
                            Dim taskVersion As Long
                            ' With AndAlso, a missing entry skips the version comparison
                            ' altogether.
                            If FatoraForm.JournalRequestByDocument.TryGetValue(taskKey, taskVersion) AndAlso
                               taskVersion = JournalContext.RequestVersion Then
                                ' The ids are converted with CLng, CInt and CBool before the call.
                                ' A value that cannot be converted throws, lands in the Catch
                                ' below and is appended to RefusalText. JournalSnapshot and
                                ' PreviousApprovedSnapshot are both handed over.
                                suspendOutcome = SilaInvoiceDocumentPostingService.SuspendFailedLegacyPosting(
                                    JournalContext.ConnectionString,
                                    CLng(DocumentId),
                                    CLng(DocumentType),
                                    CInt(FormType),
                                    CLng(QaidId),
                                    JournalSnapshot,
                                    CBool(CostAsSarShra),
                                    CLng(SysCurrId),
                                    PreviousApprovedSnapshot)
                            End If
                        End SyncLock
                        ' The outcome decides the extra line appended to RefusalText. Either the approved
                        ' state and the earlier journal were kept, or the document went back to
                        ' draft.
                        If suspendOutcome IsNot Nothing Then
                            ' One of two fixed texts is chosen by PreservedApprovedState and
                            ' appended after a line break. The text already in RefusalText stays
                            ' first.
                            RefusalText = $"{RefusalText}{vbCrLf}{If(suspendOutcome.PreservedApprovedState, "بقي اعتماد الفاتورة وقيدها السابق دون تغيير؛ لم يُرحّل الاستبدال الفاشل.", "أُعيدت الفاتورة إلى مسودة؛ راجع السبب ثم أعد اعتمادها.")}"
                            ' ShowRefusal is run on the form's thread. Unlike the other UI calls
                            ' here, an exception from it is caught below and added to RefusalText.
                            FatoraForm.Invoke(New UiStepCallback(AddressOf ShowRefusal))

                        End If
                    Catch suspendFailure As Exception
                        ' A failed suspension is added to RefusalText instead of being thrown, so the
                        ' cultures are still restored below.
                        RefusalText = $"{RefusalText}{vbCrLf}تعذر إعادة المستند إلى مسودة؛ أعد تحميله للمراجعة: {suspendFailure.Message}"
                    End Try
                End If

                ' The nested Try gives the culture restore its own Finally, so the restore runs
                ' even when the override refresh throws.
                Try
                    ' The flags are set only where the SecondTree override replaced an account. Any
                    ' exception from the UI call is swallowed.
                    If SalesTreeOverridden OrElse MardodPayTreeOverridden OrElse TotalShraTreeOverridden OrElse MardodShraTreeOverridden Then
                        ' Called whether or not the run committed, and any one of the four flags
                        ' is enough. OverrideRefreshStep is used when it is set.
                        FatoraForm.Invoke(If(OverrideRefreshStep, New UiStepCallback(AddressOf RefreshBalanceLineAfterOverride)))
                    End If
                Catch

                Finally
                    ' Restored last, after every UI call, so those calls still run under
                    ' NumberCulture and UiCulture.
                    Threading.Thread.CurrentThread.CurrentCulture = previousNumberCulture
                    ' With this, the thread leaves the method with both cultures it came in with.
                    Threading.Thread.CurrentThread.CurrentUICulture = previousUiCulture
                End Try
            End Try

        End Sub

    End Class
End Class
