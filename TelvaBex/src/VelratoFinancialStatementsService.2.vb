' Turns per-account figures into the profit-or-loss-and-OCI statement, the statement of financial
' position and the statement of changes in equity, appending lines and diagnostics to one package
' result. The methods must run in order: BuildPerformance first, whose rounded profit and OCI feed
' BuildPosition's retained and other equity, and then BuildEquity, which reads both totals
' objects, including the prior-unclosed amount BuildPosition stored. Each account goes through
' ResolveMap and lands either on its mapped code or, when flagged for side fallback, on an "other"
' line chosen by the sign of its figure. Current and comparative columns are built side by side in
' parallel dictionaries. Position and equity checks raise Error diagnostics when a difference
' exceeds 0.0005.
Partial Public NotInheritable Class SilaFinancialStatementsService

    ''' <summary>
    ''' Sums each account's period movement into performance codes for both columns, derives the
    ''' profit subtotals and appends every line to ProfitLossAndOci scaled by request.DisplayScale.
    ''' It returns the totals with rounded profit and OCI for BuildPosition and BuildEquity to use.
    ''' </summary>
    Private Shared Function BuildPerformance(result As SilaFinancialStatementPackageResult,
                                             request As SilaFinancialStatementRequest,
                                             accounts As Dictionary(Of Long, AccountInfo),
                                             mappings As Dictionary(Of Long, MapInfo),
                                             resolvedCache As Dictionary(Of Long, ResolvedMap),
                                             figures As Dictionary(Of Long, AccountFigures),
                                             definitions As Dictionary(Of String, LineDefinition),
                                             legacyReference As SilaLegacyFinalAccountsReference) As PerformanceTotals
        Dim totals As New PerformanceTotals()
        Dim currentValues = totals.CurrentByCode
        Dim comparativeValues = totals.ComparativeByCode
        ' Seeding every leaf code with zero lets the additions below use += directly and lets the
        ' subtotal formulas read each key without a missing-key failure. A mapped code outside
        ' this list fails the ContainsKey test further down and adds nothing.
        For Each code In {"REVENUE", "COST_OF_SALES", "OTHER_OPERATING_INCOME", "DISTRIBUTION_EXPENSE", "ADMIN_EXPENSE", "OTHER_OPERATING_EXPENSE", "INVESTING_INCOME", "INVESTING_EXPENSE", "FINANCE_INCOME", "FINANCE_COST", "INCOME_TAX", "DISCONTINUED", "OCI_REVALUATION", "OCI_FX", "OCI_OTHER"}
            totals.CurrentByCode(code) = 0D
            totals.ComparativeByCode(code) = 0D
        Next

        For Each item In figures
            Dim map = ResolveMap(item.Key, accounts, mappings, resolvedCache)
            ' An OCI code takes priority over the performance code, so an account carrying both is
            ' counted only under its OCI line.
            Dim ociCode = If(map.OciCode <> "", map.OciCode, map.PerformanceCode)
            ' Only accounts with neither code, flagged for side fallback and expected on the
            ' performance side, reach here. The target line is picked separately for each column
            ' from the sign of that column's movement, so one account can be other income in one
            ' period and other expense in the other. Example: Movement 150 goes to
            ' OTHER_OPERATING_EXPENSE and ComparativeMovement -80 goes to OTHER_OPERATING_INCOME.
            If ociCode = "" AndAlso map.NeedsSideFallback AndAlso map.ExpectedSide = "PERFORMANCE" Then
                Dim code = PerformanceFallbackCode(item.Value.Movement)
                currentValues(code) += PerformanceDisplayAmount(code, item.Value.Movement)
                Dim comparativeCode = PerformanceFallbackCode(item.Value.ComparativeMovement)
                comparativeValues(comparativeCode) += PerformanceDisplayAmount(comparativeCode, item.Value.ComparativeMovement)
            ElseIf ociCode <> "" AndAlso currentValues.ContainsKey(ociCode) Then
                currentValues(ociCode) += PerformanceDisplayAmount(ociCode, item.Value.Movement)
                comparativeValues(ociCode) += PerformanceDisplayAmount(ociCode, item.Value.ComparativeMovement)
            End If
        Next

        ' When the current legacy reference has TreeJardType 0, the parity calculator recomputes
        ' cost of sales from opening and closing inventory. This must happen before GROSS_PROFIT
        ' is derived, or the inventory effect would be missing from every subtotal below it.
        If legacyReference IsNot Nothing AndAlso legacyReference.Current IsNot Nothing AndAlso legacyReference.Current.TreeJardType = 0 Then
            currentValues("COST_OF_SALES") = SilaFinancialStatementParityCalculator.ApplyPeriodicInventoryToCostOfSales(
                currentValues("COST_OF_SALES"),
                legacyReference.Current.InventoryOpening,
                legacyReference.Current.InventoryClosing)
        End If
        If legacyReference IsNot Nothing AndAlso legacyReference.Comparative IsNot Nothing AndAlso legacyReference.Comparative.TreeJardType = 0 Then
            comparativeValues("COST_OF_SALES") = SilaFinancialStatementParityCalculator.ApplyPeriodicInventoryToCostOfSales(
                comparativeValues("COST_OF_SALES"),
                legacyReference.Comparative.InventoryOpening,
                legacyReference.Comparative.InventoryClosing)
        End If

        ' Each subtotal is a plain sum of its components and builds on the one before, so cost and
        ' expense lines must already carry the sign that lowers profit. Example: REVENUE 1000 and
        ' COST_OF_SALES -600 give GROSS_PROFIT 400.
        currentValues("GROSS_PROFIT") = currentValues("REVENUE") + currentValues("COST_OF_SALES")
        comparativeValues("GROSS_PROFIT") = comparativeValues("REVENUE") + comparativeValues("COST_OF_SALES")
        currentValues("OPERATING_PROFIT") = currentValues("GROSS_PROFIT") + currentValues("OTHER_OPERATING_INCOME") + currentValues("DISTRIBUTION_EXPENSE") + currentValues("ADMIN_EXPENSE") + currentValues("OTHER_OPERATING_EXPENSE")
        comparativeValues("OPERATING_PROFIT") = comparativeValues("GROSS_PROFIT") + comparativeValues("OTHER_OPERATING_INCOME") + comparativeValues("DISTRIBUTION_EXPENSE") + comparativeValues("ADMIN_EXPENSE") + comparativeValues("OTHER_OPERATING_EXPENSE")
        currentValues("PROFIT_BEFORE_TAX") = currentValues("OPERATING_PROFIT") + currentValues("INVESTING_INCOME") + currentValues("INVESTING_EXPENSE") + currentValues("FINANCE_INCOME") + currentValues("FINANCE_COST")
        comparativeValues("PROFIT_BEFORE_TAX") = comparativeValues("OPERATING_PROFIT") + comparativeValues("INVESTING_INCOME") + comparativeValues("INVESTING_EXPENSE") + comparativeValues("FINANCE_INCOME") + comparativeValues("FINANCE_COST")
        currentValues("PROFIT_CONTINUING") = currentValues("PROFIT_BEFORE_TAX") + currentValues("INCOME_TAX")
        comparativeValues("PROFIT_CONTINUING") = comparativeValues("PROFIT_BEFORE_TAX") + comparativeValues("INCOME_TAX")
        currentValues("PROFIT") = currentValues("PROFIT_CONTINUING") + currentValues("DISCONTINUED")
        comparativeValues("PROFIT") = comparativeValues("PROFIT_CONTINUING") + comparativeValues("DISCONTINUED")
        ' OCI stays apart from profit until COMPREHENSIVE_TOTAL, which lets BuildPosition send
        ' profit to retained earnings and OCI to other equity separately.
        currentValues("OCI_TOTAL") = currentValues("OCI_REVALUATION") + currentValues("OCI_FX") + currentValues("OCI_OTHER")
        comparativeValues("OCI_TOTAL") = comparativeValues("OCI_REVALUATION") + comparativeValues("OCI_FX") + comparativeValues("OCI_OTHER")
        currentValues("COMPREHENSIVE_TOTAL") = currentValues("PROFIT") + currentValues("OCI_TOTAL")
        comparativeValues("COMPREHENSIVE_TOTAL") = comparativeValues("PROFIT") + comparativeValues("OCI_TOTAL")

        ' Only these four returned figures are rounded. The statement lines below are scaled from
        ' the unrounded dictionary values.
        totals.CurrentProfit = RoundMoney(currentValues("PROFIT"))
        totals.ComparativeProfit = RoundMoney(comparativeValues("PROFIT"))
        totals.CurrentOci = RoundMoney(currentValues("OCI_TOTAL"))
        totals.ComparativeOci = RoundMoney(comparativeValues("OCI_TOTAL"))

        ' The array order is the order in which lines are appended. Every code is emitted even
        ' when both columns are zero, and each line gets Nothing, 9999 and an empty string as its
        ' last arguments.
        For Each code In {"REVENUE", "COST_OF_SALES", "GROSS_PROFIT", "OTHER_OPERATING_INCOME", "DISTRIBUTION_EXPENSE", "ADMIN_EXPENSE", "OTHER_OPERATING_EXPENSE", "OPERATING_PROFIT", "INVESTING_INCOME", "INVESTING_EXPENSE", "FINANCE_INCOME", "FINANCE_COST", "PROFIT_BEFORE_TAX", "INCOME_TAX", "PROFIT_CONTINUING", "DISCONTINUED", "PROFIT", "OCI_REVALUATION", "OCI_FX", "OCI_OTHER", "OCI_TOTAL", "COMPREHENSIVE_TOTAL"}
            AddStatementLine(result.ProfitLossAndOci, definitions, code, Scale(currentValues(code), request.DisplayScale), Scale(comparativeValues(code), request.DisplayScale), Nothing, 9999, "")
        Next
        Return totals
    End Function

    ''' <summary>
    ''' Sums closing balances into position codes for both columns and adds the equity effect of
    ''' prior performance balances and of the period's profit and OCI. It then checks that assets
    ''' equal liabilities plus equity and appends the FinancialPosition lines. It needs
    ''' BuildPerformance's totals, and the subtotals it returns are read by BuildEquity.
    ''' </summary>
    Private Shared Function BuildPosition(result As SilaFinancialStatementPackageResult,
                                          request As SilaFinancialStatementRequest,
                                          accounts As Dictionary(Of Long, AccountInfo),
                                          mappings As Dictionary(Of Long, MapInfo),
                                          resolvedCache As Dictionary(Of Long, ResolvedMap),
                                          figures As Dictionary(Of Long, AccountFigures),
                                          definitions As Dictionary(Of String, LineDefinition),
                                          performance As PerformanceTotals,
                                          transferValues As Dictionary(Of String, EquityValues),
                                          legacyReference As SilaLegacyFinalAccountsReference) As PositionTotals
        Dim totals As New PositionTotals()
        Dim currentValues = totals.CurrentByCode
        Dim comparativeValues = totals.ComparativeByCode
        ' PriorUnclosedLineCode is seeded with the other leaves because the prior-balance pass
        ' subtracts into it and CalculatePositionSubtotals reads it for EQUITY_TOTAL.
        For Each code In {"CASH_EQUIVALENTS", "TRADE_RECEIVABLES", "INVENTORY", "OTHER_CURRENT_ASSET", "PPE", "INTANGIBLE_ASSET", "LONG_TERM_INVESTMENT", "OTHER_NONCURRENT_ASSET", "TRADE_PAYABLES", "SHORT_TERM_BORROWING", "OTHER_CURRENT_LIABILITY", "LONG_TERM_BORROWING", "OTHER_NONCURRENT_LIABILITY", "EQUITY_CAPITAL", "EQUITY_RESERVES", "EQUITY_RETAINED", PriorUnclosedLineCode, "EQUITY_PARTNERS", "EQUITY_OTHER"}
            totals.CurrentByCode(code) = 0D
            totals.ComparativeByCode(code) = 0D
        Next

        For Each item In figures
            Dim map = ResolveMap(item.Key, accounts, mappings, resolvedCache)
            ' Uses the same fallback rule as the performance side but keys it on closing balances.
            ' For each column separately, a negative closing goes to OTHER_CURRENT_LIABILITY and a
            ' zero or positive one goes to OTHER_CURRENT_ASSET.
            If map.PositionCode = "" AndAlso map.NeedsSideFallback AndAlso map.ExpectedSide = "POSITION" Then
                Dim fallbackCode = PositionFallbackCode(item.Value.Closing)
                currentValues(fallbackCode) += PositionDisplayAmount(fallbackCode, item.Value.Closing)
                Dim comparativeFallbackCode = PositionFallbackCode(item.Value.ComparativeClosing)
                comparativeValues(comparativeFallbackCode) += PositionDisplayAmount(comparativeFallbackCode, item.Value.ComparativeClosing)
            ElseIf map.PositionCode <> "" AndAlso currentValues.ContainsKey(map.PositionCode) Then
                currentValues(map.PositionCode) += PositionDisplayAmount(map.PositionCode, item.Value.Closing)
                comparativeValues(map.PositionCode) += PositionDisplayAmount(map.PositionCode, item.Value.ComparativeClosing)
            End If
        Next

        ' This second pass over the same figures subtracts Prior and ComparativePrior into the
        ' prior-unclosed equity line for every account with a performance or OCI code or a
        ' performance-side fallback. The test is broader than BuildPerformance's routing: it also
        ' takes accounts whose code was not among the seeded performance codes.
        For Each item In figures
            Dim map = ResolveMap(item.Key, accounts, mappings, resolvedCache)
            If map.PerformanceCode <> "" OrElse map.OciCode <> "" OrElse (map.NeedsSideFallback AndAlso map.ExpectedSide = "PERFORMANCE") Then
                currentValues(PriorUnclosedLineCode) -= item.Value.Prior
                comparativeValues(PriorUnclosedLineCode) -= item.Value.ComparativePrior
            End If
        Next
        ' Rounded here, before the subtotals and BuildEquity read it, so the equity total and the
        ' later reconciliation use the same rounded figure.
        totals.CurrentByCode(PriorUnclosedLineCode) = RoundMoney(totals.CurrentByCode(PriorUnclosedLineCode))
        totals.ComparativeByCode(PriorUnclosedLineCode) = RoundMoney(totals.ComparativeByCode(PriorUnclosedLineCode))

        ' Under TreeJardType 0, the parity calculator's closing-inventory amount replaces the
        ' INVENTORY line outright, discarding whatever mapped accounts put there. It pairs with
        ' the cost-of-sales adjustment in BuildPerformance.
        If legacyReference IsNot Nothing AndAlso legacyReference.Current IsNot Nothing AndAlso legacyReference.Current.TreeJardType = 0 Then
            totals.CurrentByCode("INVENTORY") = SilaFinancialStatementParityCalculator.PeriodicInventoryPositionAmount(legacyReference.Current.InventoryClosing)
        End If
        If legacyReference IsNot Nothing AndAlso legacyReference.Comparative IsNot Nothing AndAlso legacyReference.Comparative.TreeJardType = 0 Then
            totals.ComparativeByCode("INVENTORY") = SilaFinancialStatementParityCalculator.PeriodicInventoryPositionAmount(legacyReference.Comparative.InventoryClosing)
        End If

        ' A missing "CURRENT" or "COMPARATIVE" entry falls back to a new EquityValues instead of
        ' failing the lookup.
        Dim currentTransfer = If(transferValues.ContainsKey("CURRENT"), transferValues("CURRENT"), New EquityValues())
        Dim comparativeTransfer = If(transferValues.ContainsKey("COMPARATIVE"), transferValues("COMPARATIVE"), New EquityValues())
        ' The period's profit and OCI, less what the transfer values report as Retained and Other,
        ' are added on top of the balances already mapped to those lines. Example: profit 500 with
        ' a Retained transfer of 120 raises EQUITY_RETAINED by 380.
        totals.CurrentByCode("EQUITY_RETAINED") += performance.CurrentProfit - currentTransfer.Retained
        totals.CurrentByCode("EQUITY_OTHER") += performance.CurrentOci - currentTransfer.Other
        totals.ComparativeByCode("EQUITY_RETAINED") += performance.ComparativeProfit - comparativeTransfer.Retained
        totals.ComparativeByCode("EQUITY_OTHER") += performance.ComparativeOci - comparativeTransfer.Other

        ' Subtotals are computed only after every adjustment above, because they overwrite the
        ' total keys from whatever the leaves hold at this point.
        CalculatePositionSubtotals(totals.CurrentByCode)
        CalculatePositionSubtotals(totals.ComparativeByCode)
        totals.CurrentAssets = totals.CurrentByCode("ASSETS_TOTAL")
        totals.CurrentLiabilities = totals.CurrentByCode("LIABILITIES_TOTAL")
        totals.CurrentEquity = totals.CurrentByCode("EQUITY_TOTAL")
        totals.ComparativeAssets = totals.ComparativeByCode("ASSETS_TOTAL")
        totals.ComparativeLiabilities = totals.ComparativeByCode("LIABILITIES_TOTAL")
        totals.ComparativeEquity = totals.ComparativeByCode("EQUITY_TOTAL")

        ' The current column is always checked. After rounding, a difference beyond 0.0005 becomes
        ' an Error diagnostic carrying the signed amount. Example: assets 1000, liabilities 400
        ' and equity 599.9 give 0.1.
        Dim equationDifference = RoundMoney(totals.CurrentAssets - totals.CurrentLiabilities - totals.CurrentEquity)
        If Math.Abs(equationDifference) > 0.0005D Then
            AddDiagnostic(result, "Error", "POSITION_EQUATION", "POSITION", BuildPositionEquationMessage(result, equationDifference, False), 0, "", equationDifference, 0, 0)
        End If
        ' The comparative balance is checked only when the request has a comparative end date.
        If request.ComparativeToDate.HasValue Then
            Dim comparativeDifference = RoundMoney(totals.ComparativeAssets - totals.ComparativeLiabilities - totals.ComparativeEquity)
            If Math.Abs(comparativeDifference) > 0.0005D Then
                AddDiagnostic(result, "Error", "COMPARATIVE_POSITION_EQUATION", "POSITION", BuildPositionEquationMessage(result, comparativeDifference, True), 0, "", comparativeDifference, 0, 0)
            End If
        End If

        ' Header codes such as CURRENT_ASSETS are not in the dictionaries and print as zero
        ' through the ContainsKey fallback. The prior-unclosed line is emitted only when either
        ' column exceeds 0.0005 in magnitude, and it gets its own caption and the arguments 735
        ' and "17". Every other code is always emitted.
        For Each code In {"CURRENT_ASSETS", "CASH_EQUIVALENTS", "TRADE_RECEIVABLES", "INVENTORY", "OTHER_CURRENT_ASSET", "CURRENT_ASSETS_TOTAL", "NONCURRENT_ASSETS", "PPE", "INTANGIBLE_ASSET", "LONG_TERM_INVESTMENT", "OTHER_NONCURRENT_ASSET", "NONCURRENT_ASSETS_TOTAL", "ASSETS_TOTAL", "CURRENT_LIABILITIES", "TRADE_PAYABLES", "SHORT_TERM_BORROWING", "OTHER_CURRENT_LIABILITY", "CURRENT_LIABILITIES_TOTAL", "NONCURRENT_LIABILITIES", "LONG_TERM_BORROWING", "OTHER_NONCURRENT_LIABILITY", "NONCURRENT_LIABILITIES_TOTAL", "LIABILITIES_TOTAL", "EQUITY", "EQUITY_CAPITAL", "EQUITY_RESERVES", "EQUITY_RETAINED", PriorUnclosedLineCode, "EQUITY_PARTNERS", "EQUITY_OTHER", "EQUITY_TOTAL", "LIABILITIES_EQUITY_TOTAL"}
            Dim currentAmount = If(totals.CurrentByCode.ContainsKey(code), totals.CurrentByCode(code), 0D)
            Dim comparativeAmount = If(totals.ComparativeByCode.ContainsKey(code), totals.ComparativeByCode(code), 0D)
            If code = PriorUnclosedLineCode Then
                If Math.Abs(currentAmount) > 0.0005D OrElse Math.Abs(comparativeAmount) > 0.0005D Then
                    AddStatementLine(result.FinancialPosition, definitions, code, Scale(currentAmount, request.DisplayScale), Scale(comparativeAmount, request.DisplayScale),
                                     PriorUnclosedCaption, 735, "17")
                End If
            Else
                AddStatementLine(result.FinancialPosition, definitions, code, Scale(currentAmount, request.DisplayScale), Scale(comparativeAmount, request.DisplayScale), Nothing, 9999, "")
            End If
        Next
        Return totals
    End Function

    ''' <summary>
    ''' Composes the unbalanced-position message. The label comes from comparative, the direction
    ''' from the sign of difference, and the amount is the absolute value with three decimals.
    ''' Likely causes are drawn from diagnostic rows already in result, so only rows added before
    ''' this call can be named.
    ''' </summary>
    Private Shared Function BuildPositionEquationMessage(result As SilaFinancialStatementPackageResult, difference As Decimal, comparative As Boolean) As String
        Dim label = "قائمة المركز المالي" & If(comparative, " المقارنة", "")
        Dim message = label & " غير متوازنة: " & If(difference > 0D,
                                                   "الأصول أكبر من الالتزامات وحقوق الملكية بمقدار ",
                                                   "الأصول أقل من الالتزامات وحقوق الملكية بمقدار ") & Math.Abs(difference).ToString("n3") &
                      ". لا يمكن اعتماد قوائم غير متوازنة؛ أزل السبب ثم أعد عرض القوائم."

        ' Each probe pairs a diagnostic code with the cause text shown for it. Probes with no
        ' matching rows add nothing.
        Dim candidates As New List(Of String)
        Dim probes = New Tuple(Of String, String)() {
            Tuple.Create("TRIAL_BALANCE", "قيود غير متوازنة أو أسطر على حسابات محذوفة"),
            Tuple.Create("UNMAPPED_ACCOUNT", "حسابات برصيد غير مصنفة في القوائم"),
            Tuple.Create("DOUBLE_MAPPING", "حسابات مصنفة في جهتين"),
            Tuple.Create("OPENING_JOURNAL_UNFLAGGED", "قيد افتتاحي غير معلّم")}
        For Each probe In probes
            ' Diagnostics is filtered with a DataTable.Select expression on DiagnosticCode. The
            ' match count and the sum of absolute Amount values go into the cause text, and the
            ' sum is left out when it is zero. Example: two UNMAPPED_ACCOUNT rows with Amount -30
            ' and 20 report a count of 2 and a sum of 50.000.
            Dim matches = result.Diagnostics.Select("DiagnosticCode='" & probe.Item1 & "'")
            If matches.Length > 0 Then
                Dim probeTotal As Decimal = matches.Sum(Function(row) Math.Abs(SafeDecimal(row("Amount"))))
                candidates.Add(probe.Item2 & " (" & matches.Length.ToString() &
                               If(probeTotal <> 0D, "، بمجموع " & probeTotal.ToString("n3"), "") & ")")
            End If
        Next
        ' When no probe matched, the message ends with a general pointer to account mappings and
        ' opening entries instead.
        If candidates.Count > 0 Then
            Return message & " الأسباب المحتملة التي وجدناها: " & String.Join("؛ ", candidates.ToArray()) & "."
        End If
        Return message & " راجع تصنيف الحسابات والقيود الافتتاحية."
    End Function

    ''' <summary>
    ''' Only a negative signed-debit balance, which is a credit, goes to the liability line, so a
    ''' zero balance lands on OTHER_CURRENT_ASSET. Example: -200 gives OTHER_CURRENT_LIABILITY.
    ''' </summary>
    Private Shared Function PositionFallbackCode(signedDebit As Decimal) As String
        Return If(signedDebit < 0D, "OTHER_CURRENT_LIABILITY", "OTHER_CURRENT_ASSET")
    End Function

    ''' <summary>
    ''' Uses the opposite boundary to the position rule: only a positive debit movement is treated
    ''' as expense, so a zero movement lands on OTHER_OPERATING_INCOME. Example: 150 gives
    ''' OTHER_OPERATING_EXPENSE and -80 gives OTHER_OPERATING_INCOME.
    ''' </summary>
    Private Shared Function PerformanceFallbackCode(signedDebit As Decimal) As String
        Return If(signedDebit > 0D, "OTHER_OPERATING_EXPENSE", "OTHER_OPERATING_INCOME")
    End Function

    ''' <summary>
    ''' Writes every position subtotal into the same dictionary it reads. Each leaf key must already
    ''' exist or the indexer throws, and BuildPosition's seeding provides them. When the statement
    ''' balances, LIABILITIES_EQUITY_TOTAL equals ASSETS_TOTAL.
    ''' </summary>
    Private Shared Sub CalculatePositionSubtotals(values As Dictionary(Of String, Decimal))
        values("CURRENT_ASSETS_TOTAL") = values("CASH_EQUIVALENTS") + values("TRADE_RECEIVABLES") + values("INVENTORY") + values("OTHER_CURRENT_ASSET")
        values("NONCURRENT_ASSETS_TOTAL") = values("PPE") + values("INTANGIBLE_ASSET") + values("LONG_TERM_INVESTMENT") + values("OTHER_NONCURRENT_ASSET")
        values("ASSETS_TOTAL") = values("CURRENT_ASSETS_TOTAL") + values("NONCURRENT_ASSETS_TOTAL")
        values("CURRENT_LIABILITIES_TOTAL") = values("TRADE_PAYABLES") + values("SHORT_TERM_BORROWING") + values("OTHER_CURRENT_LIABILITY")
        values("NONCURRENT_LIABILITIES_TOTAL") = values("LONG_TERM_BORROWING") + values("OTHER_NONCURRENT_LIABILITY")
        values("LIABILITIES_TOTAL") = values("CURRENT_LIABILITIES_TOTAL") + values("NONCURRENT_LIABILITIES_TOTAL")
        values("EQUITY_TOTAL") = values("EQUITY_CAPITAL") + values("EQUITY_RESERVES") + values("EQUITY_RETAINED") + values(PriorUnclosedLineCode) + values("EQUITY_PARTNERS") + values("EQUITY_OTHER")
        values("LIABILITIES_EQUITY_TOTAL") = values("LIABILITIES_TOTAL") + values("EQUITY_TOTAL")
    End Sub

    ''' <summary>
    ''' Builds the changes-in-equity statement from the position's equity lines and the performance
    ''' profit and OCI, so both earlier results are needed. The current period is always built. The
    ''' comparative period is built only when both comparative dates are set; otherwise its column
    ''' comes from a new EquityPeriodResult. Each period also receives the rounded prior-unclosed
    ''' amount that BuildPosition stored.
    ''' </summary>
    Private Shared Sub BuildEquity(result As SilaFinancialStatementPackageResult,
                                   request As SilaFinancialStatementRequest,
                                   sourceConnection As String,
                                   accounts As Dictionary(Of Long, AccountInfo),
                                   mappings As Dictionary(Of Long, MapInfo),
                                   resolvedCache As Dictionary(Of Long, ResolvedMap),
                                   figures As Dictionary(Of Long, AccountFigures),
                                   performance As PerformanceTotals,
                                   position As PositionTotals,
                                   scope As SilaFinancialBranchReadScope)
        ' PositionEquityValues reads each column's dictionary after BuildPosition has added profit
        ' and OCI to the retained and other equity lines.
        Dim currentEquity = PositionEquityValues(position.CurrentByCode)
        Dim comparativeEquity = PositionEquityValues(position.ComparativeByCode)
        Dim currentPeriod = BuildEquityPeriod(sourceConnection, request.FromDate, request.ToDate, False, accounts, mappings, resolvedCache, figures, performance.CurrentProfit, performance.CurrentOci, currentEquity, scope, position.CurrentByCode(PriorUnclosedLineCode))
        Dim comparativePeriod As New EquityPeriodResult()
        If request.ComparativeFromDate.HasValue AndAlso request.ComparativeToDate.HasValue Then
            comparativePeriod = BuildEquityPeriod(sourceConnection, request.ComparativeFromDate.Value, request.ComparativeToDate.Value, True, accounts, mappings, resolvedCache, figures, performance.ComparativeProfit, performance.ComparativeOci, comparativeEquity, scope, position.ComparativeByCode(PriorUnclosedLineCode))
        End If

        ' Rows are appended in a fixed order numbered 100 to 900 in steps of 100. Each row has a
        ' style tag and carries both columns side by side.
        AddEquityRow(result.ChangesInEquity, "OPENING", "رصيد أول الفترة", currentPeriod.Opening, comparativePeriod.Opening, "Summary", 100)
        AddEquityRow(result.ChangesInEquity, "CONTRIBUTIONS", "مساهمات وزيادات رأس المال", currentPeriod.Contributions, comparativePeriod.Contributions, "Detail", 200)
        AddEquityRow(result.ChangesInEquity, "DISTRIBUTIONS", "توزيعات ومسحوبات وتخفيضات", currentPeriod.Distributions, comparativePeriod.Distributions, "Detail", 300)
        AddEquityRow(result.ChangesInEquity, "TRANSFERS", "تحويلات بين مكونات حقوق الملكية", currentPeriod.Transfers, comparativePeriod.Transfers, "Detail", 400)
        AddEquityRow(result.ChangesInEquity, "OTHER", "حركات مباشرة أخرى", currentPeriod.OtherMovements, comparativePeriod.OtherMovements, "Detail", 500)
        AddEquityRow(result.ChangesInEquity, "PROFIT", "ربح الفترة", currentPeriod.Profit, comparativePeriod.Profit, "Subtotal", 600)
        AddEquityRow(result.ChangesInEquity, "OCI", "الدخل الشامل الآخر", currentPeriod.Oci, comparativePeriod.Oci, "Subtotal", 700)
        AddEquityRow(result.ChangesInEquity, "RECONCILIATION", "تسويات أو حركات غير مصنفة", currentPeriod.Reconciliation, comparativePeriod.Reconciliation, "Warning", 800)
        AddEquityRow(result.ChangesInEquity, "CLOSING", "رصيد آخر الفترة", currentPeriod.Closing, comparativePeriod.Closing, "GrandTotal", 900)

        ' A reconciliation total beyond 0.0005 in magnitude is reported as an Error carrying that
        ' total. The comparative total is checked only when a comparative end date was requested.
        If Math.Abs(currentPeriod.Reconciliation.Total()) > 0.0005D Then
            AddDiagnostic(result, "Error", "EQUITY_RECONCILIATION", "EQUITY", "قائمة التغيرات في حقوق الملكية لا تطابق حقوق الملكية في المركز المالي.", 0, "", currentPeriod.Reconciliation.Total(), 0, 0)
        End If
        If request.ComparativeToDate.HasValue AndAlso Math.Abs(comparativePeriod.Reconciliation.Total()) > 0.0005D Then
            AddDiagnostic(result, "Error", "COMPARATIVE_EQUITY_RECONCILIATION", "EQUITY", "قائمة التغيرات المقارنة في حقوق الملكية غير مطابقة.", 0, "", comparativePeriod.Reconciliation.Total(), 0, 0)
        End If
    End Sub
End Class
