' Produces the closing figures of one cashier shift as a single SilaShiftCashTotals value, after
' calling EnsureShiftSchema. GetShiftCloseTotals reads the shift row, sums the shift's posted
' journal lines on its cash account into operating and settlement amounts, and adds invoice and
' receipt summaries. It then derives expected, actual and difference figures: an open shift
' (status 0) takes actual as equal to expected, while a closed one uses the amounts stored on the
' row, and stored nonzero differences win over computed ones. When per-account close rows exist,
' the cash and bank figures are rebuilt from them and replace the earlier ones. Optional columns
' are read only when the row's table has them.
Partial Public Module SilaShiftService

    ''' <summary>
    ''' إجماليات الشفت وقت الإغلاق فقط.
    ''' الدفترية = الرصيد الحالي في الخزن المفتوحة.
    ''' الفعلية = ما يدخله المحاسب في فورم الإغلاق.
    ''' </summary>
    Public Function GetShiftCloseTotals(ByVal shiftID As Long) As SilaShiftCashTotals

        ' Every early return hands back this object with its default values, so callers get zero
        ' totals instead of Nothing for a zero ID or a missing shift.
        Dim T As New SilaShiftCashTotals

        Try
            EnsureShiftSchema()

            ' A shift ID of 0 never matches a shift row, so the lookup is skipped.
            If OBJ.ToDec(shiftID) = 0 Then Return T

            Dim r As DataRow = GetShiftRow(shiftID)
            If r Is Nothing Then Return T

            ' Opening figures come from the shift row here, but are reset and re-summed from the
            ' per-account rows further down when those exist.
            T.OpeningCash = OBJ.ToDec(r!OpeningCash)

            If r.Table.Columns.Contains("OpeningBank") Then
                T.OpeningBank = OBJ.ToDec(r!OpeningBank)
            End If

            ' The shift's cash account tree ID; when it is 0 the journal query is skipped and all
            ' six journal sums stay 0.
            Dim _CardKhazena As Object = OBJ.ToDec(r!KhazenaID)
            ' Tree ID of the shortage/surplus account; 0 disables the AjezAmount and FaiedAmount
            ' columns and lifts the exclusion of that tree from the settlement columns.
            Dim _AlElagelSheetID = GetAjezFaiedTreeID()

            ' The card account comes from its own lookup, not from the shift row, and may later be
            ' replaced by the first Bank account row.
            T.CardKhazenaID = GetShiftCardKhazenaID(shiftID)
            T.CardKhazenaName = GetShiftCardKhazenaName(shiftID)

            If r.Table.Columns.Contains("CashSettlementQaidID") Then T.CashSettlementQaidID = OBJ.ToDec(r!CashSettlementQaidID)
            If r.Table.Columns.Contains("BankSettlementQaidID") Then T.BankSettlementQaidID = OBJ.ToDec(r!BankSettlementQaidID)

            ' حركات الشفت المثبتة. لا نعتمد على OpeningBalance في Qaid لأنه يُحسب ديناميكيًا من الرصيد الحالي ووقت الحركة.
            If _CardKhazena <> 0 Then
                ' IsSettlement marks a line as settlement when its sheet has DocumentType 12, or
                ' DocumentType 11 with a matching keyword in the voucher note, or any line of the
                ' same voucher hitting the shortage/surplus tree or carrying a matching note.
                ' Non-settlement lines on the cash account give the operating sums. Settlement
                ' lines on other accounts, excluding the shortage/surplus tree, give delivered
                ' (Ma) and received (Da). Settlement lines on that tree give AjezAmount from Ma
                ' and FaiedAmount from Da.
                Dim _Sql As Object =
                    "
WITH CashRows AS (
    SELECT q.QaidID,
           q.TreeID,
           ISNULL(q.ma,0) AS Ma,
           ISNULL(q.da,0) AS Da,
           CASE
               WHEN ISNULL(s.DocumentType,0)=12 THEN 1
               WHEN ISNULL(s.DocumentType,0)=11 AND (
                    ISNULL(n.QaidNote,N'') LIKE N'%تسوية%'
                    OR ISNULL(n.QaidNote,N'') LIKE N'%تسويه%'
                    OR EXISTS (
                        SELECT 1
                        FROM TblQaid q2
                        WHERE q2.QaidID=n.QaidID
                          AND q2.Del<>1
                          AND (
                              q2.TreeID=" & _AlElagelSheetID & "
                              OR ISNULL(q2.Note,N'') LIKE N'%تسوية%'
                              OR ISNULL(q2.Note,N'') LIKE N'%تسويه%'
                              OR ISNULL(q2.Note,N'') LIKE N'%عجز%'
                              OR ISNULL(q2.Note,N'') LIKE N'%زيادة%'
                              OR ISNULL(q2.Note,N'') LIKE N'%زياده%'
                          )
                    )
               ) THEN 1
               ELSE 0
           END AS IsSettlement
    FROM TblQaid q
    JOIN TblQaidNo n ON q.QaidID=n.QaidID
    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID
    WHERE ISNULL(n.ShiftID,0)=" & OBJ.ToDec(shiftID) & "
      AND q.Del<>1 AND n.Del<>1
      AND q.DocumentWait<>1 AND n.DocumentWait<>1
)
SELECT ISNULL(SUM(CASE WHEN TreeID=" & _CardKhazena & " AND IsSettlement=0 THEN Ma ELSE 0 END),0) AS OperatingDebit,
       ISNULL(SUM(CASE WHEN TreeID=" & _CardKhazena & " AND IsSettlement=0 THEN Da ELSE 0 END),0) AS OperatingCredit,
       ISNULL(SUM(CASE WHEN TreeID<>" & _CardKhazena & " AND (" & _AlElagelSheetID & "=0 OR TreeID<>" & _AlElagelSheetID & ") AND IsSettlement=1 THEN Ma ELSE 0 END),0) AS SettlementDelivered,
       ISNULL(SUM(CASE WHEN TreeID<>" & _CardKhazena & " AND (" & _AlElagelSheetID & "=0 OR TreeID<>" & _AlElagelSheetID & ") AND IsSettlement=1 THEN Da ELSE 0 END),0) AS SettlementReceived,
       ISNULL(SUM(CASE WHEN " & _AlElagelSheetID & "<>0 AND TreeID=" & _AlElagelSheetID & " AND IsSettlement=1 AND Ma<>0 THEN Ma ELSE 0 END),0) AS AjezAmount,
       ISNULL(SUM(CASE WHEN " & _AlElagelSheetID & "<>0 AND TreeID=" & _AlElagelSheetID & " AND IsSettlement=1 AND Da<>0 THEN Da ELSE 0 END),0) AS FaiedAmount
FROM CashRows"

                Dim _Rows As DataTable = OBJ.GetDataTable(_Sql)
                ' The aggregate returns one row; ISNULL keeps each sum at 0 when the shift has no
                ' lines.
                If _Rows IsNot Nothing AndAlso _Rows.Rows.Count > 0 Then
                    T.OperatingDebit = OBJ.ToDec(_Rows.Rows(0)!OperatingDebit)
                    T.OperatingCredit = OBJ.ToDec(_Rows.Rows(0)!OperatingCredit)
                    T.SettlementDelivered = OBJ.ToDec(_Rows.Rows(0)!SettlementDelivered)
                    T.SettlementReceived = OBJ.ToDec(_Rows.Rows(0)!SettlementReceived)
                    T.AjezAmount = OBJ.ToDec(_Rows.Rows(0)!AjezAmount)
                    T.FaiedAmount = OBJ.ToDec(_Rows.Rows(0)!FaiedAmount)
                End If
            End If
            ' At this point the cash operating figures equal the cash account's journal sums; the
            ' per-account branch below overwrites them.
            T.CashOperatingDebit = T.OperatingDebit
            T.CashOperatingCredit = T.OperatingCredit

            ' حركة الكارت داخل الشفت تظهر سلبيًا في الدفتر وإجمالي المتاح، وإيجابيًا في الكارت نفسه فقط.
            If T.CardKhazenaID <> 0 Then
                ' Card movements are totalled separately, so they stay out of the cash sums above.
                GetShiftAccountOperatingTotals(shiftID, T.CardKhazenaID, T.BankOperatingDebit, T.BankOperatingCredit)
            End If

            ' اختصارات فواتير الشفت
            Dim _SqlFatora As Object =
                "
SELECT ISNULL(SUM(FatoraAlsafy),0) AS FatoraTotal,
       ISNULL(SUM(FatoraAlmadfo),0) AS FatoraCash,
       ISNULL(SUM(FatoraAlmadfoCard),0) AS FatoraBank,
       ISNULL(SUM(FatoraAlbaqy),0) AS FatoraDeferred
FROM TblFatora
WHERE Del<>1 AND ISNULL(ShiftID,0)=" & OBJ.ToDec(shiftID)
            ' These invoice sums are for display only and feed none of the expected or actual
            ' figures below.
            Dim _D As DataTable = OBJ.GetDataTable(_SqlFatora)
            If _D IsNot Nothing AndAlso _D.Rows.Count > 0 Then
                T.FatoraTotal = OBJ.ToDec(_D.Rows(0)!FatoraTotal)
                T.FatoraCash = OBJ.ToDec(_D.Rows(0)!FatoraCash)
                T.FatoraBank = OBJ.ToDec(_D.Rows(0)!FatoraBank)
                T.FatoraDeferred = OBJ.ToDec(_D.Rows(0)!FatoraDeferred)
            End If

            ' اختصارات إيصالات الشفت (غير المرحلات)
            Dim _SqlEsal As Object =
                "
SELECT ISNULL(SUM(CASE WHEN s.DocumentType=8 THEN ISNULL(a.EsalAlQema,0)-ISNULL(a.EsalAlkhasm,0) ELSE 0 END),0) AS ReceiptInTotal,
       ISNULL(SUM(CASE WHEN s.DocumentType=9 THEN ISNULL(a.EsalAlQema,0)-ISNULL(a.EsalAlkhasm,0) ELSE 0 END),0) AS ReceiptOutTotal,
       ISNULL(SUM(CASE WHEN s.DocumentType=12 THEN ISNULL(a.EsalAlQema,0)-ISNULL(a.EsalAlkhasm,0) ELSE 0 END),0) AS ReceiptSettlementTotal
FROM TblEsal a
JOIN TblSheet s ON a.DocumentType=s.SheetID
WHERE a.Del<>1 AND ISNULL(a.ShiftID,0)=" & OBJ.ToDec(shiftID)
            ' Each receipt counts its value minus its discount; receipts whose sheet is
            ' DocumentType 8, 9 or 12 fall into the in, out and settlement totals, and all others
            ' are ignored.
            Dim _DE As DataTable = OBJ.GetDataTable(_SqlEsal)
            If _DE IsNot Nothing AndAlso _DE.Rows.Count > 0 Then
                T.ReceiptInTotal = OBJ.ToDec(_DE.Rows(0)!ReceiptInTotal)
                T.ReceiptOutTotal = OBJ.ToDec(_DE.Rows(0)!ReceiptOutTotal)
                T.ReceiptSettlementTotal = OBJ.ToDec(_DE.Rows(0)!ReceiptSettlementTotal)
            End If

            ' CashBookBalance is read only after the opening and operating fields above are
            ' filled.
            T.ExpectedBeforeSettlement = T.CashBookBalance
            ' Example: expected before 1000, delivered 600, received 50, shortage 20, surplus 0
            ' gives 1000 - 600 + 50 - 20 + 0 = 430. The shortage and surplus used here are the
            ' journal sums, before they are replaced from the differences below.
            T.ExpectedAfterSettlement =
                T.ExpectedBeforeSettlement -
                T.SettlementDelivered +
                T.SettlementReceived -
                T.AjezAmount +
                T.FaiedAmount
            T.SettlementRemaining = T.ExpectedAfterSettlement
            T.CashExpectedBeforeSettlement = T.CashBookBalance
            T.BankExpectedBeforeSettlement = T.BankBookBalance

            ' While the shift is still open nothing has been counted, so actual mirrors expected
            ' and all differences and remainders are zero.
            If OBJ.ToDec(r!ShiftStatus) = 0 Then
                T.ActualBeforeSettlement = T.ExpectedBeforeSettlement
                T.ActualAfterSettlement = T.ExpectedAfterSettlement
                T.DifferenceBeforeSettlement = 0
                T.DifferenceAfterSettlement = 0
                T.CashActualBeforeSettlement = T.CashExpectedBeforeSettlement
                T.CashRemainingAfterSettlement = 0
                T.CashDifferenceBeforeSettlement = 0
                T.BankActualBeforeSettlement = T.BankExpectedBeforeSettlement
                T.BankRemainingAfterSettlement = 0
                T.BankDifferenceBeforeSettlement = 0
            Else
                ' ActualCash holds the amount left after settlement; the figure before settlement
                ' is rebuilt by reversing the settlement, e.g. 430 + 600 - 50 = 980.
                T.ActualAfterSettlement = OBJ.ToDec(r!ActualCash)
                T.ActualBeforeSettlement = T.ActualAfterSettlement + T.SettlementDelivered - T.SettlementReceived

                If r.Table.Columns.Contains("ActualBeforeSettlement") Then
                    Dim _StoredActualBeforeSettlement As Object = OBJ.ToDec(r!ActualBeforeSettlement)
                    Dim _StoredDifferenceBeforeSettlement As Decimal = 0D
                    If r.Table.Columns.Contains("DifferenceBeforeSettlement") Then
                        _StoredDifferenceBeforeSettlement = OBJ.ToDec(r!DifferenceBeforeSettlement)
                    End If

                    ' A stored zero is taken as real only when a stored difference exists or
                    ' nothing was expected; otherwise the rebuilt figure from the line above
                    ' stays.
                    If _StoredActualBeforeSettlement <> 0 OrElse
                       _StoredDifferenceBeforeSettlement <> 0 OrElse
                       T.ExpectedBeforeSettlement = 0 Then
                        T.ActualBeforeSettlement = _StoredActualBeforeSettlement
                    End If
                End If

                T.DifferenceBeforeSettlement = T.ActualBeforeSettlement - T.ExpectedBeforeSettlement
                T.DifferenceAfterSettlement = T.ActualAfterSettlement - T.ExpectedAfterSettlement

                ' A nonzero stored difference replaces the computed one, so later changes to the
                ' journal do not move a closed shift's difference.
                If r.Table.Columns.Contains("DifferenceBeforeSettlement") AndAlso
                   OBJ.ToDec(r!DifferenceBeforeSettlement) <> 0 Then
                    T.DifferenceBeforeSettlement = OBJ.ToDec(r!DifferenceBeforeSettlement)
                End If

                If r.Table.Columns.Contains("ShiftDifference") AndAlso OBJ.ToDec(r!ShiftDifference) <> 0 Then
                    T.DifferenceAfterSettlement = OBJ.ToDec(r!ShiftDifference)
                End If

                T.CashActualBeforeSettlement = T.ActualBeforeSettlement
                If r.Table.Columns.Contains("CashActualBeforeSettlement") Then
                    T.CashActualBeforeSettlement = OBJ.ToDec(r!CashActualBeforeSettlement)
                End If
                T.CashRemainingAfterSettlement = T.ActualAfterSettlement
                If r.Table.Columns.Contains("CashRemainingAfterSettlement") Then
                    T.CashRemainingAfterSettlement = OBJ.ToDec(r!CashRemainingAfterSettlement)
                End If
                ' Cash difference is counted minus book, with the amount still held included:
                ' actual 900, remaining 80, expected 1000 gives -20.
                T.CashDifferenceBeforeSettlement = T.CashActualBeforeSettlement + T.CashRemainingAfterSettlement - T.CashExpectedBeforeSettlement

                ' Without stored bank columns the bank actual equals the bank expected, so the
                ' bank difference comes out 0.
                T.BankActualBeforeSettlement = T.BankExpectedBeforeSettlement
                If r.Table.Columns.Contains("BankActualBeforeSettlement") Then
                    T.BankActualBeforeSettlement = OBJ.ToDec(r!BankActualBeforeSettlement)
                End If
                T.BankRemainingAfterSettlement = 0
                If r.Table.Columns.Contains("BankRemainingAfterSettlement") Then
                    T.BankRemainingAfterSettlement = OBJ.ToDec(r!BankRemainingAfterSettlement)
                End If
                T.BankDifferenceBeforeSettlement = T.BankActualBeforeSettlement + T.BankRemainingAfterSettlement - T.BankExpectedBeforeSettlement
            End If

            ' A negative difference becomes a shortage and a positive one a surplus, both as
            ' positive amounts: -20 gives shortage 20 and surplus 0.
            T.CashAjezAmount = If(T.CashDifferenceBeforeSettlement < 0, Math.Abs(T.CashDifferenceBeforeSettlement), 0D)
            T.CashFaiedAmount = If(T.CashDifferenceBeforeSettlement > 0, T.CashDifferenceBeforeSettlement, 0D)
            T.BankAjezAmount = If(T.BankDifferenceBeforeSettlement < 0, Math.Abs(T.BankDifferenceBeforeSettlement), 0D)
            T.BankFaiedAmount = If(T.BankDifferenceBeforeSettlement > 0, T.BankDifferenceBeforeSettlement, 0D)

            ' These totals replace the journal-based AjezAmount and FaiedAmount, which were
            ' already used in ExpectedAfterSettlement above.
            T.AjezAmount = T.CashAjezAmount + T.BankAjezAmount
            T.FaiedAmount = T.CashFaiedAmount + T.BankFaiedAmount

            ' Per-account close rows, when any exist, take over every cash and bank figure; all
            ' accumulators are zeroed first so the loop's sums do not add onto the values computed
            ' above.
            Dim DtAccounts As DataTable = GetShiftAccountCloseRows(shiftID)
            If DtAccounts IsNot Nothing AndAlso DtAccounts.Rows.Count > 0 Then
                Dim _CashCount As Integer = 0
                Dim _BankCount As Integer = 0

                T.OpeningCash = 0
                T.OpeningBank = 0
                T.CashOperatingDebit = 0
                T.CashOperatingCredit = 0
                T.BankOperatingDebit = 0
                T.BankOperatingCredit = 0
                T.CashActualBeforeSettlement = 0
                T.CashRemainingAfterSettlement = 0
                T.CashDifferenceBeforeSettlement = 0
                T.BankActualBeforeSettlement = 0
                T.BankRemainingAfterSettlement = 0
                T.BankDifferenceBeforeSettlement = 0
                T.CashAjezAmount = 0
                T.CashFaiedAmount = 0
                T.BankAjezAmount = 0
                T.BankFaiedAmount = 0

                For Each _AccRow As DataRow In DtAccounts.Rows
                    ' Only the exact text Bank counts as a bank account; any other value,
                    ' including an empty one, is summed as cash.
                    If Convert.ToString(_AccRow!AccountType) = "Bank" Then
                        _BankCount += 1
                        T.OpeningBank += OBJ.ToDec(_AccRow!OpeningBalance)
                        T.BankOperatingDebit += OBJ.ToDec(_AccRow!OperatingDebit)
                        T.BankOperatingCredit += OBJ.ToDec(_AccRow!OperatingCredit)
                        T.BankActualBeforeSettlement += OBJ.ToDec(_AccRow!ActualAmount)
                        T.BankRemainingAfterSettlement += OBJ.ToDec(_AccRow!RemainingAmount)
                        T.BankDifferenceBeforeSettlement += OBJ.ToDec(_AccRow!DifferenceAmount)
                        T.BankAjezAmount += OBJ.ToDec(_AccRow!AjezAmount)
                        T.BankFaiedAmount += OBJ.ToDec(_AccRow!FaiedAmount)

                        ' The first bank row sets the card account ID and name; every later bank
                        ' row keeps that ID and only swaps the name for a fixed label.
                        If _BankCount = 1 Then
                            T.CardKhazenaID = OBJ.ToDec(_AccRow!TreeID)
                            T.CardKhazenaName = Convert.ToString(_AccRow!TreeName)
                        Else
                            T.CardKhazenaName = "متعدد"
                        End If
                    Else
                        _CashCount += 1
                        T.OpeningCash += OBJ.ToDec(_AccRow!OpeningBalance)
                        T.CashOperatingDebit += OBJ.ToDec(_AccRow!OperatingDebit)
                        T.CashOperatingCredit += OBJ.ToDec(_AccRow!OperatingCredit)
                        T.CashActualBeforeSettlement += OBJ.ToDec(_AccRow!ActualAmount)
                        T.CashRemainingAfterSettlement += OBJ.ToDec(_AccRow!RemainingAmount)
                        T.CashDifferenceBeforeSettlement += OBJ.ToDec(_AccRow!DifferenceAmount)
                        T.CashAjezAmount += OBJ.ToDec(_AccRow!AjezAmount)
                        T.CashFaiedAmount += OBJ.ToDec(_AccRow!FaiedAmount)
                    End If
                Next

                ' Headline figures are rebuilt from the cash side only: the counted cash before
                ' settlement is treated as delivered, nothing as received, and the remaining cash
                ' as what is left after settlement.
                T.OperatingDebit = T.CashOperatingDebit
                T.OperatingCredit = T.CashOperatingCredit
                ' Expected before and after both become CashBookBalance here, unlike the first
                ' pass where settlement amounts were subtracted.
                T.ExpectedBeforeSettlement = T.CashBookBalance
                T.ExpectedAfterSettlement = T.CashBookBalance
                T.ActualBeforeSettlement = T.CashActualBeforeSettlement + T.CashRemainingAfterSettlement
                T.ActualAfterSettlement = T.CashRemainingAfterSettlement
                T.DifferenceBeforeSettlement = T.CashDifferenceBeforeSettlement
                T.DifferenceAfterSettlement = T.CashDifferenceBeforeSettlement
                T.SettlementDelivered = T.CashActualBeforeSettlement
                T.SettlementReceived = 0
                T.SettlementRemaining = T.CashRemainingAfterSettlement
                T.CashExpectedBeforeSettlement = T.CashBookBalance
                T.BankExpectedBeforeSettlement = T.BankBookBalance
                T.AjezAmount = T.CashAjezAmount + T.BankAjezAmount
                T.FaiedAmount = T.CashFaiedAmount + T.BankFaiedAmount
            End If

        Catch
            ' The exception is rethrown unchanged, so a failure never returns partly filled
            ' totals.
            Throw
        End Try

        ' Returns the totals built by whichever path ran last: defaults, the shift-row figures, or
        ' the per-account sums.
        Return T

    End Function

End Module
