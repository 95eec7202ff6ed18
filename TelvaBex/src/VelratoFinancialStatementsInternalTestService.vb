' Runs an internal parity test on a generated financial statement package. It rebuilds reference
' figures for the current period, and for the comparative period when one applies, directly from
' the settings, journal, item-movement and chart-of-accounts tables. It then compares those
' figures with the package's profit, position totals and cash-flow lines. RunAndAppendDiagnostics
' drives the run in order: BuildReference, then ValidateReferencePeriod, ValidateCashFlow and
' ValidateCashAccountScope. Every check records its result as rows in package.Diagnostics instead
' of throwing. All reads go through ExecuteTable or ExecuteScalar, may carry a branch filter from
' the optional read scope, and every amount comparison uses RoundMoney and AmountTolerance.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' اختبار داخلي للقوائم المالية الناتجة.
''' الاختبار يقارن المخرجات الجديدة مع المصادر المرجعية المحاسبية: الحسابات
''' الختامية، وميزان القيود، ورصيد النقد والبنك، وتصنيف شجرة الحسابات.
''' </summary>
Public NotInheritable Class VelratoFinancialStatementsInternalTestService
    ''' <summary>
    ''' Two amounts count as equal when the absolute value of their rounded difference is at most
    ''' this value. For example, a gap of 0.0004 passes and a gap of 0.001 is reported.
    ''' </summary>
    Private Const AmountTolerance As Decimal = 0.0005D

    ''' <summary>
    ''' One non-deleted chart-of-accounts row, loaded by LoadClassificationAccounts and keyed by
    ''' TreeID. A null parent is stored as 0, and ResolveClassification stops climbing at that 0.
    ''' </summary>
    Private Class ClassificationAccount
        Public Property TreeID As Long
        Public Property ParentID As Long
        Public Property TreeNum As String
        Public Property TreeName As String
    End Class

    ''' <summary>
    ''' Mapping attached to one account itself, as read by LoadDirectClassifications. ActivityCode 0
    ''' or an empty PositionCode means no mapping of that kind, so ResolveClassification keeps
    ''' searching the ancestors for it.
    ''' </summary>
    Private Class DirectClassification
        Public Property ActivityCode As Integer
        Public Property PositionCode As String
    End Class

    ''' <summary>
    ''' Effective activity code and position code after inheriting from ancestors. Each SourceTreeID
    ''' field holds the account that supplied its value, and stays 0 when nothing was found on the
    ''' walk.
    ''' </summary>
    Private Class ResolvedClassification
        Public Property ActivityCode As Integer
        Public Property ActivitySourceTreeID As Long
        Public Property PositionCode As String
        Public Property PositionSourceTreeID As Long
    End Class

    ''' <summary>
    ''' Groups one kind of cash-scope mismatch per role, difference code and source account.
    ''' Accounts collects display labels of the affected accounts, and Amount holds their summed
    ''' absolute figures, rounded after each collection pass.
    ''' </summary>
    Private Class CashScopeDifference
        Public Property RoleCode As String
        Public Property DifferenceCode As String
        Public Property SourceTreeID As Long
        Public Property SourceTreeName As String
        Public Property Accounts As New List(Of String)
        Public Property Amount As Decimal
    End Class

    ''' <summary>
    ''' With a private constructor and a NotInheritable class, the type is used only through its
    ''' Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Single-connection entry point. The same string serves as both the source and the mapping
    ''' database. The reference is built here without a branch scope, and the rest of the run is
    ''' unscoped as well.
    ''' </summary>
    Public Shared Sub RunAndAppendDiagnostics(ByVal package As SilaFinancialStatementPackageResult, ByVal request As SilaFinancialStatementRequest, ByVal connectionString As String)
        RunAndAppendDiagnostics(package, request, connectionString, connectionString, BuildReference(request, connectionString, Nothing), Nothing)
    End Sub

    ''' <summary>
    ''' Runs every check and reports only through package diagnostics. A null package or request
    ''' returns without adding any row. Any exception that escapes a check is caught below and
    ''' becomes one INTERNAL_REFERENCE_TEST_FAILED error row, so callers never receive it.
    ''' </summary>
    Friend Shared Sub RunAndAppendDiagnostics(ByVal package As SilaFinancialStatementPackageResult, ByVal request As SilaFinancialStatementRequest, ByVal sourceConnection As String, ByVal mappingConnection As String, ByVal reference As SilaLegacyFinalAccountsReference, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing)
        If package Is Nothing OrElse request Is Nothing Then
            Return
        End If

        Try
            ' A caller may pass a prebuilt reference. When none is passed, the reference is built
            ' here with the same scope the other checks use.
            If reference Is Nothing Then reference = BuildReference(request, sourceConnection, scope)
            ' Package amounts are multiplied by this scale before any comparison. A zero or
            ' negative DisplayScale falls back to 1. For example, a line of 12.5 with scale 1000
            ' is compared as 12500.
            Dim scale As Decimal = If(request.DisplayScale <= 0D, 1D, request.DisplayScale)
            ' Each check is called before its result is ANDed with success, so a failure never
            ' skips a later check and every failing check still writes its own rows.
            Dim success As Boolean = True

            ' A null current reference means the period build threw. The captured message is
            ' shown, or the fallback text when no message was stored.
            If reference.Current Is Nothing Then
                success = False
                AddDiagnostic(package, "Error", "INTERNAL_REFERENCE_TEST_FAILED", "PACKAGE", "تعذر تنفيذ اختبار المطابقة الداخلي مع الحسابات الختامية: " & If(reference.CurrentError, "لم تتوفر بيانات المرجع القديم."))
            Else
                success = ValidateReferencePeriod(package, reference.Current, scale, False) AndAlso success
            End If

            ' The comparative reference is only required when HasComparative holds; otherwise
            ' comparative rows are neither checked nor reported.
            If HasComparative(request) Then
                If reference.Comparative Is Nothing Then
                    success = False
                    AddDiagnostic(package, "Error", "COMPARATIVE_INTERNAL_REFERENCE_TEST_FAILED", "PACKAGE", "تعذر تنفيذ اختبار المطابقة الداخلي للفترة المقارنة: " & If(reference.ComparativeError, "لم تتوفر بيانات مرجع المقارنة."))
                Else
                    success = ValidateReferencePeriod(package, reference.Comparative, scale, True) AndAlso success
                End If
            End If

            ' The cash-flow checks read only package tables, so they also run when the reference
            ' could not be built.
            success = ValidateCashFlow(package, scale, False) AndAlso success
            If HasComparative(request) Then success = ValidateCashFlow(package, scale, True) AndAlso success
            ' The cash-scope check queries the databases again and compares the two account
            ' mappings account by account, using the same scope as the reference.
            success = ValidateCashAccountScope(package, request, sourceConnection, mappingConnection, scope) AndAlso success
            ' Only a full pass writes the success row. On a failure with a current reference, an
            ' info row records the inventory values used, to help trace the difference.
            If success Then
                AddDiagnostic(package, "Info", "INTERNAL_REFERENCE_TEST_PASSED", "PACKAGE", "نجح الاختبار الداخلي: تطابقت نتيجة الفترة والمركز المالي والتدفقات النقدية مع الحسابات الختامية والقيود المرجعية للفترة المحددة.")
            ElseIf reference.Current IsNot Nothing Then
                AddDiagnostic(package, "Info", "INTERNAL_REFERENCE_TEST_CONTEXT", "PACKAGE",
                              "مرجع المخزون المستخدم في الاختبار الداخلي: أول الفترة = " & Money(reference.Current.InventoryOpening) & "، وآخر الفترة = " & Money(reference.Current.InventoryClosing) & ".")
            End If
        Catch ex As Exception
            ' Reuses the failure code of the missing-reference case, so either way a single error
            ' row explains why the test could not complete.
            AddDiagnostic(package, "Error", "INTERNAL_REFERENCE_TEST_FAILED", "PACKAGE", "تعذر تنفيذ اختبار المطابقة الداخلي مع الحسابات الختامية: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the reference without throwing for a null request or a failing period. The error text
    ''' goes into CurrentError or ComparativeError, and the matching period stays Nothing, which
    ''' RunAndAppendDiagnostics then reports.
    ''' </summary>
    Friend Shared Function BuildReference(ByVal request As SilaFinancialStatementRequest, ByVal connectionString As String, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As SilaLegacyFinalAccountsReference
        Dim reference = New SilaLegacyFinalAccountsReference()
        If request Is Nothing Then
            reference.CurrentError = "لم يتم تحديد طلب القوائم المالية."
            Return reference
        End If

        reference.Current = TryBuildLegacyPeriodReference(connectionString, request.FromDate, request.ToDate, scope, reference.CurrentError)
        If HasComparative(request) Then
            ' HasComparative has already confirmed that both comparative dates hold values, so
            ' reading .Value here does not throw.
            reference.Comparative = TryBuildLegacyPeriodReference(connectionString, request.ComparativeFromDate.Value, request.ComparativeToDate.Value, scope, reference.ComparativeError)
        End If
        Return reference
    End Function

    ''' <summary>
    ''' A comparative period applies only when both comparative dates are set and
    ''' IsFirstOperatingPeriod is False. A null request counts as having no comparative.
    ''' </summary>
    Private Shared Function HasComparative(ByVal request As SilaFinancialStatementRequest) As Boolean
        Return request IsNot Nothing AndAlso
            request.ComparativeFromDate.HasValue AndAlso
            request.ComparativeToDate.HasValue AndAlso
            Not request.IsFirstOperatingPeriod
    End Function

    ''' <summary>
    ''' Isolates one period's failure so that the other period can still be built. The exception
    ''' message goes to the ByRef error slot and Nothing is returned.
    ''' </summary>
    Private Shared Function TryBuildLegacyPeriodReference(ByVal connectionString As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal scope As SilaFinancialBranchReadScope, ByRef errorMessage As String) As SilaLegacyFinalAccountsPeriodReference
        Try
            Return BuildLegacyPeriodReference(connectionString, fromDate, toDate, scope)
        Catch ex As Exception
            errorMessage = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds one period's final-accounts figures. The gross result is the negated trading
    ''' movement adjusted for inventory, and the net result subtracts the expense movement. The
    ''' balance-implied result is assets minus liabilities and equity at ToDate. A missing settings
    ''' row throws, and TryBuildLegacyPeriodReference turns that into an error message.
    ''' </summary>
    Private Shared Function BuildLegacyPeriodReference(ByVal connectionString As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal scope As SilaFinancialBranchReadScope) As SilaLegacyFinalAccountsPeriodReference
        ' Reads only the first settings row whose ProgGroupNo is null or 0, ordered by IDNumber. A
        ' null in any of the three type flags becomes 0.
        Dim progTable As DataTable = ExecuteTable(connectionString, "SELECT TOP(1) ISNULL(TreeType,0) TreeType,ISNULL(TreeJardType,0) TreeJardType,ISNULL(SystemType,0) SystemType FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        If progTable.Rows.Count = 0 Then Throw New InvalidOperationException("إعدادات النظام غير موجودة.")
        ' Every static account ID defaults to 0 when null. Most queries below return 0 for a zero
        ' ID without contributing to the totals.
        Dim treeTable As DataTable = ExecuteTable(connectionString, "SELECT TOP(1) ISNULL(TreeID_MakhzonFirst,0) TreeID_MakhzonFirst,ISNULL(TreeID_TotalPay,0) TreeID_TotalPay,ISNULL(TreeID_MardodPay,0) TreeID_MardodPay,ISNULL(TreeID_TotalShra,0) TreeID_TotalShra,ISNULL(TreeID_MardodShra,0) TreeID_MardodShra,ISNULL(TreeID_AlKhasmAlMasmoh,0) TreeID_AlKhasmAlMasmoh,ISNULL(TreeID_AlKhasmAlMoktasab,0) TreeID_AlKhasmAlMoktasab,ISNULL(TreeID_Masrof,0) TreeID_Masrof,ISNULL(TreeID_TahtAltashgelCost,0) TreeID_TahtAltashgelCost FROM dbo.TblTreeStatic")
        If treeTable.Rows.Count = 0 Then Throw New InvalidOperationException("إعدادات دليل الحسابات الثابتة غير موجودة.")

        Dim prog = progTable.Rows(0)
        Dim tree = treeTable.Rows(0)
        Dim treeType As Integer = SafeInteger(prog("TreeType"))
        Dim treeJardType As Integer = SafeInteger(prog("TreeJardType"))
        Dim systemType As Integer = SafeInteger(prog("SystemType"))
        Dim inventoryOpening As Decimal = 0D
        Dim inventoryClosing As Decimal = 0D

        ' When TreeJardType is 0, both inventory values are computed from item movements and enter
        ' the results. For any other value they stay 0 and affect neither profit nor assets.
        If treeJardType = 0 Then
            ' The opening value uses documents dated before FromDate, plus inventory-count
            ' documents up to ToDate (see QueryInventoryValue). The closing value includes ToDate
            ' itself.
            inventoryOpening = QueryInventoryValue(connectionString, fromDate, False, scope, toDate)
            inventoryClosing = QueryInventoryValue(connectionString, toDate, True, scope)
            ' A non-zero net posting on the opening-stock account within the period replaces the
            ' movement-based opening value entirely. For example, a movement value of 800 and a
            ' posting of 750 give 750. A net posting of 0 keeps the movement value.
            Dim flagOpening As Decimal = QueryFlaggedOpeningStock(connectionString, SafeLong(tree("TreeID_MakhzonFirst")), fromDate, toDate, scope)
            If flagOpening <> 0D Then inventoryOpening = flagOpening
        End If

        Dim profit As Decimal
        ' When TreeType is 1, the trading movement is summed over six fixed static accounts.
        ' Otherwise it is summed over every ViewTree account whose type equals the first fixed
        ' label.
        If treeType = 1 Then
            profit = QueryJournalMovementByIDs(connectionString, {SafeLong(tree("TreeID_TotalPay")), SafeLong(tree("TreeID_MardodPay")), SafeLong(tree("TreeID_TotalShra")), SafeLong(tree("TreeID_MardodShra")), SafeLong(tree("TreeID_AlKhasmAlMasmoh")), SafeLong(tree("TreeID_AlKhasmAlMoktasab"))}, fromDate, toDate, scope)
        Else
            profit = QueryJournalMovementByTreeType(connectionString, "متاجرة", True, fromDate, toDate, scope)
        End If

        Dim expense As Decimal
        ' When TreeType is 1, expenses come from the direct children of the static expense parent
        ' only. Otherwise they come from every TblTree account with the second fixed label.
        If treeType = 1 Then
            expense = QueryJournalMovementByParent(connectionString, SafeLong(tree("TreeID_Masrof")), fromDate, toDate, scope)
        Else
            expense = QueryJournalMovementByTreeType(connectionString, "أرباح وخسائر", False, fromDate, toDate, scope)
        End If

        ' Movements are summed as ma minus da, so the trading movement is negated before opening
        ' inventory is subtracted and closing inventory added. Example: a movement of -10000 with
        ' opening 3000 and closing 4000 gives 10000 - 3000 + 4000 = 11000.
        Dim grossProfit As Decimal = RoundMoney(-profit - inventoryOpening + inventoryClosing)
        ' The net result subtracts the expense movement from the gross result. For example, 11000
        ' - 2500 = 8500.
        Dim netProfit As Decimal = RoundMoney(grossProfit - expense)
        ' Cumulative balances up to ToDate are grouped and split by sign into the two sides. The
        ' computed closing inventory is added to assets afterwards instead of any posted inventory
        ' balance.
        Dim balanceSides As Tuple(Of Decimal, Decimal) = QueryLegacyBalanceSides(connectionString, toDate, treeJardType, SafeLong(tree("TreeID_MakhzonFirst")), scope)
        Dim assets As Decimal = balanceSides.Item1
        Dim liabilitiesEquity As Decimal = balanceSides.Item2
        If treeJardType = 0 Then assets += inventoryClosing
        ' For SystemType 2 or 3, the closing balance of the static TreeID_TahtAltashgelCost
        ' account is added to assets, but only when that ID is set.
        If systemType = 2 OrElse systemType = 3 Then
            If SafeLong(tree("TreeID_TahtAltashgelCost")) > 0 Then
                assets += QueryJournalClosingByID(connectionString, SafeLong(tree("TreeID_TahtAltashgelCost")), toDate, scope)
            End If
        End If

        ' BalanceImpliedProfit is the result that balances the reference sheet. For example,
        ' assets of 50000 against 41500 of liabilities and equity give 8500, which agrees with the
        ' net result above. TrialBalanceDifference is queried last, and ValidateReferencePeriod
        ' flags it when it is not 0.
        Return New SilaLegacyFinalAccountsPeriodReference With {
            .FromDate = fromDate.Date,
            .ToDate = toDate.Date,
            .TreeJardType = treeJardType,
            .GrossProfit = grossProfit,
            .Profit = netProfit,
            .BalanceImpliedProfit = RoundMoney(assets - liabilitiesEquity),
            .InventoryOpening = RoundMoney(inventoryOpening),
            .InventoryClosing = RoundMoney(inventoryClosing),
            .TrialBalanceDifference = QueryTrialBalance(connectionString, toDate, scope)
        }
    End Function

    ''' <summary>
    ''' Compares one period of the package with its reference and also runs self-checks on the
    ''' reference. The comparative flag switches the amount column, the code prefix and the message
    ''' suffix, which keeps current and comparative rows apart. Returns False if any check fails.
    ''' The inventory info row is added whatever the outcome.
    ''' </summary>
    Private Shared Function ValidateReferencePeriod(ByVal package As SilaFinancialStatementPackageResult, ByVal reference As SilaLegacyFinalAccountsPeriodReference, ByVal scale As Decimal, ByVal comparative As Boolean) As Boolean
        Dim amountColumn As String = If(comparative, "ComparativeAmount", "CurrentAmount")
        Dim prefix As String = If(comparative, "COMPARATIVE_", "")
        Dim suffix As String = If(comparative, " للفترة المقارنة", "")

        ' Through StatementAmount, a missing line code or column reads as 0 instead of raising an
        ' exception, so it appears as a mismatch against a non-zero reference.
        Dim profit As Decimal = StatementAmount(package.ProfitLossAndOci, "LineCode", "PROFIT", amountColumn, scale)
        Dim assets As Decimal = StatementAmount(package.FinancialPosition, "LineCode", "ASSETS_TOTAL", amountColumn, scale)
        Dim liabilitiesEquity As Decimal = StatementAmount(package.FinancialPosition, "LineCode", "LIABILITIES_EQUITY_TOTAL", amountColumn, scale)
        Dim priorUnclosed As Decimal = StatementAmount(package.FinancialPosition, "LineCode", "EQUITY_PRIOR_UNCLOSED", amountColumn, scale)
        ' The package's balance-implied result comes from the parity calculator using profit and
        ' the two totals. The prior unclosed equity line is added to it before it is compared with
        ' the reference's assets minus liabilities and equity.
        Dim currentBalanceResult As Decimal = RoundMoney(SilaFinancialStatementParityCalculator.BalanceImpliedProfit(profit, assets, liabilitiesEquity) + priorUnclosed)
        Dim success As Boolean = True

        success = CompareAndAppend(package, prefix & "LEGACY_PROFIT_REFERENCE", "PERFORMANCE", profit, reference.Profit, "صافي الربح أو الخسارة" & suffix, "حساب الأرباح والخسائر القديم" & suffix) AndAlso success
        success = CompareAndAppend(package, prefix & "LEGACY_BALANCE_RESULT_REFERENCE", "POSITION", currentBalanceResult, reference.BalanceImpliedProfit, "النتيجة الضمنية بعد توحيد عرض المركز المالي" & suffix, "النتيجة التي توازن الميزانية القديمة" & suffix) AndAlso success
        ' Self-check of the reference: net result minus balance-implied result, plus prior
        ' unclosed equity and the trial-balance gap, must net to zero. Example: 8500 - 9000 + 500
        ' + 0 = 0 passes. With prior unclosed equity of 0, the same figures leave -500, which is
        ' reported.
        Dim oldReportsDifference As Decimal = RoundMoney(reference.Profit - reference.BalanceImpliedProfit + priorUnclosed + reference.TrialBalanceDifference)
        If Math.Abs(oldReportsDifference) > AmountTolerance Then
            success = False
            AddDiagnostic(package, "Error", prefix & "LEGACY_REFERENCE_SELF_CHECK", "PACKAGE",
                "تقارير الحسابات الختامية المرجعية غير متطابقة" & suffix & ": صافي نتيجة الأرباح والخسائر = " & Money(reference.Profit) &
                "، بينما النتيجة التي توازن الميزانية = " & Money(reference.BalanceImpliedProfit) &
                ". راجع شاشة القوائم المالية ← الإعدادات ← الفترات المالية، ثم راجع مخزون أول المدة قبل الإعداد أو الاعتماد.", oldReportsDifference)
        End If

        ' A non-zero journal total up to ToDate means the reference ledger does not balance. This
        ' fails the period even when the other comparisons agree.
        If Math.Abs(reference.TrialBalanceDifference) > AmountTolerance Then
            success = False
            ' For the current period, the row is skipped when the package already carries a
            ' TRIAL_BALANCE diagnostic, so the same gap is not reported twice. Comparative periods
            ' always receive the row.
            If comparative OrElse package.Diagnostics.Select("DiagnosticCode='TRIAL_BALANCE'").Length = 0 Then
                AddDiagnostic(package, "Error", prefix & "INTERNAL_TRIAL_BALANCE", "POSITION",
                    "ميزان القيود المرجعي غير متعادل حتى نهاية الفترة" & suffix & ".", reference.TrialBalanceDifference)
            End If
        End If

        ' Under periodic inventory, every period receives an info row with the net adjustment,
        ' closing minus opening. For example, 4000 - 3000 = 1000.
        If reference.TreeJardType = 0 Then
            Dim adjustment = RoundMoney(reference.InventoryClosing - reference.InventoryOpening)
            AddDiagnostic(package, "Info", prefix & "PERIODIC_INVENTORY_ADJUSTMENT", "PERFORMANCE",
                "تم تطبيق تسوية الجرد الدوري" & suffix & ": مخزون أول الفترة = " & Money(reference.InventoryOpening) &
                "، ومخزون آخر الفترة = " & Money(reference.InventoryClosing) &
                "، وصافي التسوية = " & Money(adjustment) & ".", adjustment)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Values stock as net quantity in minus quantity out, multiplied by the item's ItemCost. It
    ''' reads documents dated before the boundary, or up to and including it when inclusive is set.
    ''' Deleted items, ItemType 1, stopped sheets, waiting or deleted documents and sheet types 5,
    ''' 13, 17 and 18 are excluded. SUM over no rows gives NULL, which SafeDecimal turns into 0.
    ''' </summary>
    Private Shared Function QueryInventoryValue(ByVal connectionString As String, ByVal boundary As Date, ByVal inclusive As Boolean, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing, Optional ByVal periodEnd As Date? = Nothing) As Decimal
        Dim operatorText As String = If(inclusive, "<=", "<")
        Dim dateFilter As String = "f.DocumentDate " & operatorText & " @Boundary"
        Dim parameters As New List(Of SqlParameter) From {New SqlParameter("@Boundary", SqlDbType.Date) With {.Value = boundary.Date}}
        If periodEnd.HasValue AndAlso Not inclusive Then
            ' المخزون الأول هو رصيد الحركات قبل بداية فترة التقرير. لذلك يدخل
            ' مستند الجرد الدوري ضمن المخزون الأول حتى لو كان تاريخه داخل
            ' الفترة الحالية (كما هو الحال في الفترة الأولى من التشغيل الحالي).
            dateFilter = "(" & dateFilter & " OR (s.DocumentType=6 AND f.DocumentDate<=@PeriodEnd))"
            ' @PeriodEnd is bound only in this branch, because only the widened date filter refers
            ' to it.
            parameters.Add(New SqlParameter("@PeriodEnd", SqlDbType.Date) With {.Value = periodEnd.Value.Date})
        End If
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        ' The scope parameters are appended after the fixed ones by CombineParameters, each under
        ' this query's own prefix.
        Dim branchFilter As String = BuildBranchFilterText(scope, "f.BranchID", "@fsInv", parameterExtra)
        Return SafeDecimal(ExecuteScalar(connectionString,
            "SELECT SUM((ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))*ISNULL(i.ItemCost,0)) FROM dbo.TblFatoraHaraka h INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID INNER JOIN dbo.TblItem i ON h.ItemID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,0)<>1 AND " _
            & dateFilter & " AND s.DocumentType NOT IN (5,13,17,18) AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1" & branchFilter,
            CombineParameters(parameters.ToArray(), parameterExtra)))
    End Function

    ''' <summary>
    ''' Returns the net posting on the opening-stock account between the period dates. Journals
    ''' flagged IsQaidLast are excluded, as is any line or header that is deleted or waiting. A zero
    ''' or negative account ID returns 0 without a query, which the caller treats as no override.
    ''' </summary>
    Private Shared Function QueryFlaggedOpeningStock(ByVal connectionString As String, ByVal openingStockTreeID As Long, ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Decimal
        If openingStockTreeID <= 0 Then Return 0D
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsOpenStock", parameterExtra)
        Return SafeDecimal(ExecuteScalar(connectionString,
            "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID WHERE q.TreeID=@OpeningStockTreeID AND ISNULL(n.IsQaidLast,0)<>1 AND n.DocumentDate BETWEEN @FromDate AND @ToDate " &
            ActiveJournalFilter("q", "n") & branchFilter,
            CombineParameters({New SqlParameter("@OpeningStockTreeID", SqlDbType.BigInt) With {.Value = openingStockTreeID},
                               New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
                               New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, parameterExtra)))
    End Function

    ''' <summary>
    ''' Sums ma minus da over every account whose tree type equals the given label within the
    ''' period. useViewTree chooses ViewTree or TblTree for the type lookup. Only line-level flags
    ''' are filtered here, unlike ActiveJournalFilter, which also checks the header.
    ''' </summary>
    Private Shared Function QueryJournalMovementByTreeType(ByVal connectionString As String, ByVal treeType As String, ByVal useViewTree As Boolean, ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Decimal
        Dim treeObject As String = If(useViewTree, "dbo.ViewTree", "dbo.TblTree")
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsTreeType", parameterExtra)
        Return SafeDecimal(ExecuteScalar(connectionString,
            "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID INNER JOIN " & treeObject & " t ON q.TreeID=t.TreeID WHERE t.TreeType=@TreeType AND n.DocumentDate BETWEEN @FromDate AND @ToDate " &
            LegacyJournalLineFilter("q") & branchFilter,
            CombineParameters({New SqlParameter("@TreeType", SqlDbType.NVarChar, 50) With {.Value = treeType},
                               New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
                               New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, parameterExtra)))
    End Function

    ''' <summary>
    ''' Returns the period movement of the direct children of one parent account. Deeper descendants
    ''' are not included. A zero or negative parent ID returns 0 without a query.
    ''' </summary>
    Private Shared Function QueryJournalMovementByParent(ByVal connectionString As String, ByVal parentTreeID As Long, ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Decimal
        If parentTreeID <= 0 Then Return 0D
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsParent", parameterExtra)
        Return SafeDecimal(ExecuteScalar(connectionString,
            "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID INNER JOIN dbo.TblTree t ON q.TreeID=t.TreeID WHERE t.TreeParentID=@ParentTreeID AND n.DocumentDate BETWEEN @FromDate AND @ToDate " &
            LegacyJournalLineFilter("q") & branchFilter,
            CombineParameters({New SqlParameter("@ParentTreeID", SqlDbType.BigInt) With {.Value = parentTreeID},
                               New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
                               New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, parameterExtra)))
    End Function

    ''' <summary>
    ''' NumericList keeps only positive IDs, so an all-zero settings row yields an empty list and 0
    ''' without a query. The remaining IDs are placed in the IN list as invariant digits.
    ''' </summary>
    Private Shared Function QueryJournalMovementByIDs(ByVal connectionString As String, ByVal treeIDs As IEnumerable(Of Long), ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Decimal
        Dim ids As String = NumericList(treeIDs)
        If ids = "" Then Return 0D
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsIds", parameterExtra)
        Return SafeDecimal(ExecuteScalar(connectionString,
            "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID WHERE q.TreeID IN (" & ids & ") AND n.DocumentDate BETWEEN @FromDate AND @ToDate " &
            LegacyJournalLineFilter("q") & branchFilter,
            CombineParameters({New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate.Date},
                               New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, parameterExtra)))
    End Function

    ''' <summary>
    ''' Groups balance-type ViewTree rows by TreeID_3 and computes each group's cumulative balance
    ''' up to ToDate. Positive groups add to assets, and negative groups add their absolute value to
    ''' liabilities and equity. A zero or null group adds nothing. For example, groups of 30000,
    ''' -12000 and 0 give 30000 and 12000.
    ''' </summary>
    Private Shared Function QueryLegacyBalanceSides(ByVal connectionString As String, ByVal toDate As Date, ByVal treeJardType As Integer, ByVal inventoryFirstTreeID As Long, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Tuple(Of Decimal, Decimal)
        Dim inventoryCondition As String = ""
        ' Under periodic inventory, groups whose TreeID_3 equals the parent of the opening-stock
        ' account are dropped from both sides.
        If treeJardType = 0 AndAlso inventoryFirstTreeID > 0 Then
            inventoryCondition = " AND c.TreeID_3<>(SELECT TreeParentID FROM dbo.TblTree WHERE TreeID=@InventoryFirstTreeID)"
        End If
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsSides", parameterExtra)
        Dim sides As DataTable = ExecuteTable(connectionString,
            "SELECT c.TreeID_3,c.TreeName_3,(SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) " &
            " FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
            " WHERE q.TreeID IN (SELECT v.TreeID FROM dbo.ViewTree v WHERE v.TreeID_3=c.TreeID_3) " & LegacyJournalLineFilter("q") & branchFilter & " AND n.DocumentDate<=@ToDate) Balance " &
            "FROM dbo.ViewTree c WHERE c.TreeType=N'ميزانية' " & inventoryCondition & " AND c.TreeID<>@InventoryFirstTreeID GROUP BY c.TreeID_3,c.TreeName_3",
            CombineParameters({New SqlParameter("@InventoryFirstTreeID", SqlDbType.BigInt) With {.Value = inventoryFirstTreeID},
                               New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, parameterExtra))
        Dim assets As Decimal = 0D
        Dim liabilitiesEquity As Decimal = 0D
        For Each row As DataRow In sides.Rows
            Dim balance As Decimal = SafeDecimal(row("Balance"))
            If balance > 0 Then
                assets += balance
            ElseIf balance < 0 Then
                liabilitiesEquity += Math.Abs(balance)
            End If
        Next
        Return Tuple.Create(RoundMoney(assets), RoundMoney(liabilitiesEquity))
    End Function

    ''' <summary>
    ''' Returns the cumulative balance of one account up to ToDate, applying only the line-level
    ''' flags.
    ''' </summary>
    Private Shared Function QueryJournalClosingByID(ByVal connectionString As String, ByVal treeID As Long, ByVal toDate As Date, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Decimal
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsClosing", parameterExtra)
        Return SafeDecimal(ExecuteScalar(connectionString,
            "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID WHERE q.TreeID=@TreeID AND n.DocumentDate<=@ToDate " &
            LegacyJournalLineFilter("q") & branchFilter,
            CombineParameters({New SqlParameter("@TreeID", SqlDbType.BigInt) With {.Value = treeID},
                               New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, parameterExtra)))
    End Function

    ''' <summary>
    ''' Sums ma minus da over all active journal lines up to ToDate. A balanced ledger gives 0, and
    ''' any other rounded value is the imbalance reported for the period.
    ''' </summary>
    Private Shared Function QueryTrialBalance(ByVal connectionString As String, ByVal toDate As Date, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Decimal
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsTrial", parameterExtra)
        Return RoundMoney(SafeDecimal(ExecuteScalar(connectionString,
            "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID WHERE n.DocumentDate<=@ToDate " &
            ActiveJournalFilter("q", "n") & branchFilter,
            CombineParameters({New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}}, parameterExtra))))
    End Function

    ''' <summary>
    ''' Checks the cash-flow statement against itself and against the financial position. Opening
    ''' plus change must equal closing, and closing must equal the position's cash line. Example:
    ''' opening 1000, change 250 and closing 1200 give a roll-forward difference of 50 and an error
    ''' row. The two checks report independently.
    ''' </summary>
    Private Shared Function ValidateCashFlow(ByVal package As SilaFinancialStatementPackageResult, ByVal scale As Decimal, ByVal comparative As Boolean) As Boolean
        Dim amountColumn As String = If(comparative, "ComparativeAmount", "CurrentAmount")
        Dim prefix As String = If(comparative, "COMPARATIVE_", "")
        Dim suffix As String = If(comparative, " المقارن", "")
        Dim opening As Decimal = StatementAmount(package.CashFlows, "LineCode", "CASH_OPENING", amountColumn, scale)
        Dim change As Decimal = StatementAmount(package.CashFlows, "LineCode", "CASH_CHANGE", amountColumn, scale)
        Dim closing As Decimal = StatementAmount(package.CashFlows, "LineCode", "CASH_CLOSING", amountColumn, scale)
        Dim cashInPosition As Decimal = StatementAmount(package.FinancialPosition, "LineCode", "CASH_EQUIVALENTS", amountColumn, scale)
        Dim difference As Decimal = RoundMoney(opening + change - closing)
        Dim positionDifference As Decimal = RoundMoney(closing - cashInPosition)
        Dim success As Boolean = True
        If Math.Abs(difference) > AmountTolerance Then
            success = False
            AddDiagnostic(package, "Error", prefix & "INTERNAL_CASH_ROLL_FORWARD", "CASHFLOW", "فشل اختبار التدفقات الداخلي" & suffix & ": رصيد أول الفترة + صافي التغير لا يساوي رصيد آخر الفترة.", difference)
        End If
        If Math.Abs(positionDifference) > AmountTolerance Then
            success = False
            AddDiagnostic(package, "Error", prefix & "INTERNAL_CASH_POSITION_REFERENCE", "CASHFLOW", "فشل اختبار التدفقات الداخلي" & suffix & ": رصيد النقد آخر الفترة = " & Money(closing) & "، بينما بند النقد في المركز المالي = " & Money(cashInPosition) & ". راجع شاشة القوائم المالية ← تبويب التدفقات النقدية ← زر تصنيف التدفقات.", positionDifference)
        End If
        Return success
    End Function

    ''' <summary>
    ''' Checks that every account with a balance or movement is cash in the cash-flow mapping
    ''' exactly when it is cash in the position mapping. An empty chart returns True without further
    ''' queries. Mismatches are grouped, each group becomes one error row, and the result is True
    ''' only when no group was collected.
    ''' </summary>
    Private Shared Function ValidateCashAccountScope(ByVal package As SilaFinancialStatementPackageResult, ByVal request As SilaFinancialStatementRequest, ByVal sourceConnection As String, ByVal mappingConnection As String, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Boolean
        Dim accounts = LoadClassificationAccounts(sourceConnection)
        If accounts.Count = 0 Then Return True

        ' Mappings are read from the mapping database. When it differs from the source database,
        ' they are translated to source TreeIDs by account number.
        Dim direct = LoadDirectClassifications(sourceConnection, mappingConnection, accounts)
        ' The cache is shared by the current and comparative passes, so each starting account's
        ' ancestry is walked only once.
        Dim resolvedCache As New Dictionary(Of Long, ResolvedClassification)
        Dim figures = LoadClassificationFigures(sourceConnection, request, scope)
        Dim differences As New Dictionary(Of String, CashScopeDifference)(StringComparer.OrdinalIgnoreCase)

        ' When both connections reach the same database, the set from
        ' VelratoCashFlowService.EffectiveCashAccountIds decides flow cash. Otherwise the resolved
        ' activity code 1 decides it.
        Dim cashFlowCash As HashSet(Of Long) = Nothing
        If IsSameDatabase(sourceConnection, mappingConnection) Then
            cashFlowCash = VelratoCashFlowService.EffectiveCashAccountIds(sourceConnection)
        End If

        CollectCashScopeDifferences(accounts, direct, resolvedCache, figures, "CURRENT", "CurrentClosing", "CurrentMovement", differences, cashFlowCash)
        If HasComparative(request) Then CollectCashScopeDifferences(accounts, direct, resolvedCache, figures, "COMPARATIVE", "ComparativeClosing", "ComparativeMovement", differences, cashFlowCash)

        ' Sorting by role, difference code and source account makes the row order independent of
        ' dictionary insertion order.
        For Each item In differences.Values.OrderBy(Function(it) it.RoleCode).ThenBy(Function(it) it.DifferenceCode).ThenBy(Function(it) it.SourceTreeID)
            Dim comparativeItem As Boolean = item.RoleCode = "COMPARATIVE"
            Dim itemPrefix As String = If(comparativeItem, "COMPARATIVE_", "")
            Dim suffix As String = If(comparativeItem, " في الفترة المقارنة", "")
            ' At most five account labels appear in the message. For example, seven affected
            ' accounts show the first five followed by an ellipsis.
            Dim accountList As String = String.Join("، ", item.Accounts.Take(5).ToArray())
            If item.Accounts.Count > 5 Then
                accountList &= "، ..."
            End If

            Dim message As String
            ' EXTRA means flow cash without position cash and names the account that supplied the
            ' activity mapping. Every other mismatch is MISSING.
            If item.DifferenceCode = "EXTRA" Then
                message = "تصنيف التدفقات يضم حسابات غير مصنفة كنقد في المركز المالي" & suffix & ". مصدر التصنيف: " &
                    If(item.SourceTreeName, "حساب أب") & ". الحسابات المتأثرة: " & accountList &
                    ". راجع شاشة القوائم المالية ← تبويب التدفقات النقدية ← زر تصنيف التدفقات، ولا تصنف أصل الشجرة كله كنقد."
            Else
                message = "توجد حسابات مصنفة كنقد في المركز المالي لكنها ليست نقداً في التدفقات" & suffix &
                    ". الحسابات المتأثرة: " & accountList &
                    ". راجع شاشة القوائم المالية ← تبويب التدفقات النقدية ← زر تصنيف التدفقات."
            End If

            ' The detailed overload stores the source account and the summed amount in their own
            ' diagnostic columns, not only in the message text.
            AddDiagnostic(package, "Error", itemPrefix & "CASH_SCOPE_" & item.DifferenceCode, "CASHFLOW",
                message, item.SourceTreeID, item.SourceTreeName, item.Amount)
        Next

        Return differences.Count = 0
    End Function

    ''' <summary>
    ''' Scans the per-account figures for one role, using the given closing and movement columns.
    ''' Accounts missing from the chart, and accounts with both amounts within tolerance, are
    ''' skipped. A mismatch is keyed by role, difference code and the account that supplied the
    ''' deciding mapping, so accounts inheriting the same mapping merge into one difference.
    ''' </summary>
    Private Shared Sub CollectCashScopeDifferences(ByVal accounts As Dictionary(Of Long, ClassificationAccount), ByVal direct As Dictionary(Of Long, DirectClassification), ByVal resolvedCache As Dictionary(Of Long, ResolvedClassification), ByVal figures As DataTable, ByVal roleCode As String, ByVal closingColumn As String, ByVal movementColumn As String, ByVal differences As Dictionary(Of String, CashScopeDifference), Optional ByVal cashFlowCash As HashSet(Of Long) = Nothing)
        For Each figure As DataRow In figures.Rows
            Dim treeID As Long = SafeLong(figure("TreeID"))
            If Not accounts.ContainsKey(treeID) Then Continue For

            Dim closingAmount As Decimal = SafeDecimal(figure(closingColumn))
            Dim movementAmount As Decimal = SafeDecimal(figure(movementColumn))
            If Math.Abs(closingAmount) <= AmountTolerance AndAlso Math.Abs(movementAmount) <= AmountTolerance Then Continue For

            Dim resolved = ResolveClassification(treeID, accounts, direct, resolvedCache)
            ' Flow cash comes from the effective cash set when it is given, and from activity code
            ' 1 otherwise.
            Dim flowCash As Boolean = If(cashFlowCash IsNot Nothing, cashFlowCash.Contains(treeID), resolved.ActivityCode = 1)
            Dim positionCash As Boolean = String.Equals(resolved.PositionCode, "CASH_EQUIVALENTS", StringComparison.OrdinalIgnoreCase)

            If flowCash <> positionCash Then
                Dim differenceCode As String = If(flowCash, "EXTRA", "MISSING")
                ' EXTRA is attributed to the activity source and MISSING to the position source.
                ' When no mapping was found, that source is 0 and the account's own ID is used.
                Dim sourceTreeID As Long = If(flowCash, resolved.ActivitySourceTreeID, resolved.PositionSourceTreeID)
                If sourceTreeID = 0 Then sourceTreeID = treeID
                Dim key As String = roleCode & "|" & differenceCode & "|" & sourceTreeID.ToString(CultureInfo.InvariantCulture)
                If Not differences.ContainsKey(key) Then
                    ' The group name comes from the source account when it is in the chart, and
                    ' from the mismatched account otherwise.
                    Dim sourceName As String = If(accounts.ContainsKey(sourceTreeID), accounts(sourceTreeID).TreeName, accounts(treeID).TreeName)
                    differences(key) = New CashScopeDifference With {.RoleCode = roleCode, .DifferenceCode = differenceCode, .SourceTreeID = sourceTreeID, .SourceTreeName = sourceName}
                End If
                Dim account = accounts(treeID)
                differences(key).Accounts.Add(If(account.TreeNum = "", account.TreeName, account.TreeNum & " - " & account.TreeName))
                ' Adds the absolute closing balance, or the movement when closing is within
                ' tolerance. For example, a closing of -300 adds 300, and a closing of 0 with a
                ' movement of 120 adds 120.
                differences(key).Amount += Math.Abs(If(Math.Abs(closingAmount) > AmountTolerance, closingAmount, movementAmount))
            End If
        Next

        ' Rounding runs over every entry collected so far, so entries from the current pass are
        ' rounded again during the comparative pass.
        For Each difference In differences.Values
            difference.Amount = RoundMoney(difference.Amount)
        Next
    End Sub

    ''' <summary>
    ''' Loads non-deleted accounts keyed by TreeID. Rows whose ID parses to 0 are dropped, and a
    ''' repeated ID keeps the last row read.
    ''' </summary>
    Private Shared Function LoadClassificationAccounts(ByVal connectionString As String) As Dictionary(Of Long, ClassificationAccount)
        Dim table As DataTable = ExecuteTable(connectionString, "SELECT TreeID,ISNULL(TreeParentID,0) TreeParentID,ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName FROM dbo.TblTree WHERE ISNULL(Del,0)<>1")
        Dim accounts As New Dictionary(Of Long, ClassificationAccount)
        For Each row As DataRow In table.Rows
            Dim account As New ClassificationAccount With {
                .TreeID = SafeLong(row("TreeID")),
                .ParentID = SafeLong(row("TreeParentID")),
                .TreeNum = SafeText(row("TreeNum")),
                .TreeName = SafeText(row("TreeName"))
            }
            If account.TreeID <> 0 Then accounts(account.TreeID) = account
        Next
        Return accounts
    End Function

    ''' <summary>
    ''' Reads accounts that have a cash-flow mapping, a statement mapping or both. In the same
    ''' database TreeIDs are used as they are. Otherwise each row is matched to a source account by
    ''' its space-free number, and rows without a match are skipped. A missing mapping becomes
    ''' ActivityCode 0 or an empty PositionCode.
    ''' </summary>
    Private Shared Function LoadDirectClassifications(ByVal sourceConnection As String, ByVal mappingConnection As String, ByVal accounts As Dictionary(Of Long, ClassificationAccount)) As Dictionary(Of Long, DirectClassification)
        Dim table As DataTable = ExecuteTable(mappingConnection,
            "SELECT t.TreeID,ISNULL(t.TreeNum,N'') TreeNum,ISNULL(c.ActivityCode,0) ActivityCode,ISNULL(f.PositionCode,'') PositionCode " &
            "FROM dbo.TblTree t " &
            "LEFT JOIN dbo.TblCashFlowAccountMap c ON c.TreeID=t.TreeID AND ISNULL(c.Del,0)<>1 " &
            "LEFT JOIN dbo.TblFinancialStatementAccountMap f ON f.TreeID=t.TreeID AND ISNULL(f.Del,0)<>1 " &
            "WHERE c.TreeID IS NOT NULL OR f.TreeID IS NOT NULL")
        ' When several source accounts share a normalized number, the first one enumerated is
        ' kept. Number lookups ignore case.
        Dim byNumber = accounts.Values.
            Where(Function(account) NormalizeTreeNumber(account.TreeNum) <> "").
            GroupBy(Function(account) NormalizeTreeNumber(account.TreeNum)).
            ToDictionary(Function(group) group.Key, Function(group) group.First().TreeID, StringComparer.OrdinalIgnoreCase)
        Dim sameDatabase As Boolean = IsSameDatabase(sourceConnection, mappingConnection)
        Dim result As New Dictionary(Of Long, DirectClassification)
        For Each row As DataRow In table.Rows
            Dim treeID As Long
            If sameDatabase Then
                treeID = SafeLong(row("TreeID"))
            Else
                Dim treeNum As String = NormalizeTreeNumber(SafeText(row("TreeNum")))
                If treeNum = "" OrElse Not byNumber.TryGetValue(treeNum, treeID) Then Continue For
            End If
            ' When several mapping rows land on the same TreeID, the last row read overwrites the
            ' earlier ones.
            result(treeID) = New DirectClassification With {
                .ActivityCode = SafeInteger(row("ActivityCode")),
                .PositionCode = SafeText(row("PositionCode"))
            }
        Next
        Return result
    End Function

    ''' <summary>
    ''' Climbs from the account through ParentID, keeping the first non-zero activity code and the
    ''' first non-empty position code it meets, each with the ID that supplied it. The walk stops
    ''' when both are found, at parent 0, at an ID missing from the chart, or at a repeated ID, so
    ''' parent cycles end. Example: account 40, unmapped, under 12 (activity 1) under 3
    ''' (CASH_EQUIVALENTS) resolves to both values.
    ''' </summary>
    Private Shared Function ResolveClassification(ByVal treeID As Long, ByVal accounts As Dictionary(Of Long, ClassificationAccount), ByVal direct As Dictionary(Of Long, DirectClassification), ByVal cache As Dictionary(Of Long, ResolvedClassification)) As ResolvedClassification
        Dim found As ResolvedClassification = Nothing
        If cache.TryGetValue(treeID, found) Then Return found

        Dim resolved As New ResolvedClassification()
        Dim currentID As Long = treeID
        Dim visited As New HashSet(Of Long)
        Do While currentID <> 0 AndAlso visited.Add(currentID)
            Dim directItem As DirectClassification = Nothing
            If direct.TryGetValue(currentID, directItem) Then
                If resolved.ActivityCode = 0 AndAlso directItem.ActivityCode <> 0 Then
                    resolved.ActivityCode = directItem.ActivityCode
                    resolved.ActivitySourceTreeID = currentID
                End If
                If resolved.PositionCode = "" AndAlso directItem.PositionCode <> "" Then
                    resolved.PositionCode = directItem.PositionCode
                    resolved.PositionSourceTreeID = currentID
                End If
                If resolved.ActivityCode <> 0 AndAlso resolved.PositionCode <> "" Then Exit Do
            End If

            Dim account As ClassificationAccount = Nothing
            If Not accounts.TryGetValue(currentID, account) Then Exit Do
            currentID = account.ParentID
        Loop
        cache(treeID) = resolved
        Return resolved
    End Function

    Private Shared Function LoadClassificationFigures(ByVal connectionString As String, ByVal request As SilaFinancialStatementRequest, Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As DataTable
        Dim comparativeAvailable As Boolean = HasComparative(request)
        Dim parameterExtra As List(Of SqlParameter) = Nothing
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsClass", parameterExtra)
        Return ExecuteTable(connectionString,
            "SELECT q.TreeID," &
            "SUM(CASE WHEN n.DocumentDate<=@ToDate THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) CurrentClosing," &
            "SUM(CASE WHEN n.DocumentDate BETWEEN @FromDate AND @ToDate THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) CurrentMovement," &
            "SUM(CASE WHEN @HasComparative=1 AND n.DocumentDate<=@ComparativeToDate THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) ComparativeClosing," &
            "SUM(CASE WHEN @HasComparative=1 AND n.DocumentDate BETWEEN @ComparativeFromDate AND @ComparativeToDate THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) ComparativeMovement " &
            "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
            "WHERE n.DocumentDate<=@ToDate " & ActiveJournalFilter("q", "n") & branchFilter & "GROUP BY q.TreeID",
            CombineParameters({New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = request.FromDate.Date},
                               New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = request.ToDate.Date},
                               New SqlParameter("@HasComparative", SqlDbType.Bit) With {.Value = comparativeAvailable},
                               New SqlParameter("@ComparativeFromDate", SqlDbType.Date) With {.Value = If(Not comparativeAvailable, request.FromDate.AddYears(-1).Date, request.ComparativeFromDate.Value.Date)},
                               New SqlParameter("@ComparativeToDate", SqlDbType.Date) With {.Value = If(Not comparativeAvailable, request.ToDate.AddYears(-1).Date, request.ComparativeToDate.Value.Date)}}, parameterExtra))
    End Function

    ''' <summary>
    ''' Passes when the rounded difference between actual and expected is within tolerance.
    ''' Otherwise it writes one error row with both captions, both amounts and the signed
    ''' difference, and returns False.
    ''' </summary>
    Private Shared Function CompareAndAppend(ByVal package As SilaFinancialStatementPackageResult, ByVal diagnosticCode As String, ByVal statementCode As String, ByVal actual As Decimal, ByVal expected As Decimal, ByVal actualCaption As String, ByVal expectedCaption As String) As Boolean
        Dim difference As Decimal = RoundMoney(actual - expected)
        If Math.Abs(difference) <= AmountTolerance Then Return True
        AddDiagnostic(package, "Error", diagnosticCode, statementCode, "فشل اختبار المطابقة الداخلي: " & actualCaption & " = " & Money(actual) & "، بينما " & expectedCaption & " = " & Money(expected) & ".", difference)
        Return False
    End Function

    ''' <summary>
    ''' Returns the scaled, rounded amount from the first row whose key matches, ignoring case. A
    ''' null table, a missing column or no matching row gives 0. For example, 1.2345 at scale 1000
    ''' returns RoundMoney(1234.5).
    ''' </summary>
    Private Shared Function StatementAmount(ByVal table As DataTable, ByVal keyColumn As String, ByVal keyValue As String, ByVal amountColumn As String, ByVal scale As Decimal) As Decimal
        If table Is Nothing OrElse Not table.Columns.Contains(keyColumn) OrElse Not table.Columns.Contains(amountColumn) Then Return 0D
        For Each row As DataRow In table.Rows
            If String.Equals(SafeText(row(keyColumn)), keyValue, StringComparison.OrdinalIgnoreCase) Then
                Return RoundMoney(SafeDecimal(row(amountColumn)) * scale)
            End If
        Next
        Return 0D
    End Function

    ''' <summary>
    ''' Short overload for package-level rows that have no source account, recorded as tree ID 0
    ''' with an empty name.
    ''' </summary>
    Private Shared Sub AddDiagnostic(ByVal package As SilaFinancialStatementPackageResult, ByVal severity As String, ByVal code As String, ByVal statementCode As String, ByVal message As String, Optional ByVal amount As Decimal = 0D)
        AddDiagnostic(package, severity, code, statementCode, message, 0L, "", amount)
    End Sub

    ' Overload تفصيلي لأخطاء التدفقات النقدية كي يسجل حساب المصدر في دفتر
    ' التشخيصات بدلاً من رسالة عامة فقط. المصدر هنا هو الحساب الذي يحدد
    ' نطاق النقد/النشاط؛ وليس بالضرورة الحساب الظاهر ضمن سطر التقرير.
    Private Shared Sub AddDiagnostic(ByVal package As SilaFinancialStatementPackageResult, ByVal severity As String, ByVal code As String, ByVal statementCode As String, ByVal message As String, ByVal treeID As Long, ByVal treeName As String, Optional ByVal amount As Decimal = 0D)
        ' Values are positional and must follow the Diagnostics column order: severity, code,
        ' statement, message, tree ID, tree name, rounded amount, two zero longs, then kind text
        ' and override flag from SilaFinancialDiagnosticPolicy.
        package.Diagnostics.Rows.Add(severity, code, statementCode, message, treeID, treeName,
            RoundMoney(amount), 0L, 0L, SilaFinancialDiagnosticPolicy.KindText(severity, code),
            SilaFinancialDiagnosticPolicy.CanOverride(severity, code))
    End Sub

    ''' <summary>
    ''' Filters only the line's waiting and deleted flags and leaves the header's flags unchecked.
    ''' This differs from ActiveJournalFilter.
    ''' </summary>
    Private Shared Function LegacyJournalLineFilter(ByVal aliasName As String) As String
        Return " AND ISNULL(" & aliasName & ".DocumentWait,0)<>1 AND ISNULL(" & aliasName & ".Del,0)<>1 "
    End Function

    ''' <summary>
    ''' Excludes waiting and deleted rows on both the line and its header.
    ''' </summary>
    Private Shared Function ActiveJournalFilter(ByVal lineAlias As String, ByVal headerAlias As String) As String
        Return " AND ISNULL(" & lineAlias & ".DocumentWait,0)<>1 AND ISNULL(" & lineAlias & ".Del,0)<>1 " &
            "AND ISNULL(" & headerAlias & ".DocumentWait,0)<>1 AND ISNULL(" & headerAlias & ".Del,0)<>1 "
    End Function

    ''' <summary>
    ''' Always resets the ByRef list so that it can go straight into CombineParameters. Without a
    ''' branch-scoped read scope, the filter text and the list are both empty. Otherwise the scope
    ''' builds the text and fills the list for the given column and prefix.
    ''' </summary>
    Private Shared Function BuildBranchFilterText(ByVal scope As SilaFinancialBranchReadScope, ByVal qualifiedColumn As String, ByVal parameterPrefix As String, ByRef extraParameters As List(Of SqlParameter)) As String
        extraParameters = New List(Of SqlParameter)()
        If scope Is Nothing OrElse Not scope.IsBranchScoped Then Return ""
        Return scope.BuildFilter(qualifiedColumn, parameterPrefix, extraParameters)
    End Function

    ''' <summary>
    ''' Returns the base array itself when there is nothing extra. Otherwise it returns a new array
    ''' with the base parameters first, so two base parameters plus one extra give three.
    ''' </summary>
    Private Shared Function CombineParameters(ByVal base As SqlParameter(), ByVal extra As List(Of SqlParameter)) As SqlParameter()
        If extra Is Nothing OrElse extra.Count = 0 Then Return base
        Dim merged(base.Length + extra.Count - 1) As SqlParameter
        base.CopyTo(merged, 0)
        extra.CopyTo(merged, base.Length)
        Return merged
    End Function

    ''' <summary>
    ''' Keeps positive values, removes duplicates, sorts ascending and formats with the invariant
    ''' culture. For example, 7, 0, 3, 7 give "3,7". Input with no positive value gives an empty
    ''' string.
    ''' </summary>
    Private Shared Function NumericList(ByVal values As IEnumerable(Of Long)) As String
        Dim separator As String = ","
        Return String.Join(separator, values.Where(Function(value) value > 0).Distinct().OrderBy(Function(value) value).Select(Function(value) value.ToString(CultureInfo.InvariantCulture)).ToArray())
    End Function

    ''' <summary>
    ''' Compares only server and catalog, ignoring case, so different credentials or options still
    ''' count as the same database. If either string fails to parse, case-insensitive string
    ''' equality decides.
    ''' </summary>
    Private Shared Function IsSameDatabase(ByVal leftConnection As String, ByVal rightConnection As String) As Boolean
        Try
            Dim left As New SqlConnectionStringBuilder(leftConnection)
            Dim right As New SqlConnectionStringBuilder(rightConnection)
            Return String.Equals(left.DataSource, right.DataSource, StringComparison.OrdinalIgnoreCase) AndAlso
                String.Equals(left.InitialCatalog, right.InitialCatalog, StringComparison.OrdinalIgnoreCase)
        Catch
            Return String.Equals(leftConnection, rightConnection, StringComparison.OrdinalIgnoreCase)
        End Try
    End Function

    ''' <summary>
    ''' Trims the value and removes inner spaces, so "1 01 " and "101" match. Nothing becomes an
    ''' empty string.
    ''' </summary>
    Private Shared Function NormalizeTreeNumber(ByVal value As String) As String
        Return (If(value, "")).Trim().Replace(" ", "")
    End Function

    ''' <summary>
    ''' While SilaCapturedFinancialRead.IsActive, the query goes to it and no connection is
    ''' opened. Direct reads use a 240-second timeout.
    ''' </summary>
    Private Shared Function ExecuteTable(ByVal connectionString As String, ByVal sql As String, ByVal ParamArray parameters As SqlParameter()) As DataTable
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Table(connectionString, sql, parameters, False)
        End If

        Dim table As New DataTable()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 240
                ' An empty parameter array adds nothing, so fixed queries such as the settings
                ' reads run without parameters.
                If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                Using adapter As New SqlDataAdapter(command)
                    ' The connection is already open, and the nested Using blocks close and
                    ' dispose it even when the query throws.
                    adapter.Fill(table)
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Routes queries the same way as ExecuteTable and returns the raw value. A SUM over no rows
    ''' comes back as DBNull, which SafeDecimal reads as 0.
    ''' </summary>
    Private Shared Function ExecuteScalar(ByVal connectionString As String, ByVal sql As String, ByVal ParamArray parameters As SqlParameter()) As Object
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Scalar(connectionString, sql, parameters, False)
        End If

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 240
                If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Nothing and DBNull become an empty string; any other value is converted and trimmed.
    ''' </summary>
    Private Shared Function SafeText(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ""
        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' Parses the invariant text form of the value. Anything that is not a whole number, such as
    ''' "2.5", yields 0.
    ''' </summary>
    Private Shared Function SafeInteger(ByVal value As Object) As Integer
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0
        Dim amount As Integer
        Integer.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), amount)
        Return amount
    End Function

    ''' <summary>
    ''' Parses the invariant text form of the value, with the same rule as SafeInteger: null, DBNull
    ''' or unparsable input gives 0.
    ''' </summary>
    Private Shared Function SafeLong(ByVal value As Object) As Long
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0
        Dim amount As Long
        Long.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), amount)
        Return amount
    End Function

    ''' <summary>
    ''' Parses invariant text with NumberStyles.Any. Null, DBNull or unparsable input gives 0.
    ''' </summary>
    Private Shared Function SafeDecimal(ByVal value As Object) As Decimal
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0D
        Dim amount As Decimal
        Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, amount)
        Return amount
    End Function

    ''' <summary>
    ''' Delegates to the parity calculator, so every figure and difference here uses the same
    ''' rounding as its package comparisons.
    ''' </summary>
    Private Shared Function RoundMoney(ByVal value As Decimal) As Decimal
        Return SilaFinancialStatementParityCalculator.RoundMoney(value)
    End Function

    ''' <summary>
    ''' Rounds the value, then formats it for messages with three decimals and group separators in
    ''' the current culture.
    ''' </summary>
    Private Shared Function Money(ByVal value As Decimal) As String
        Return RoundMoney(value).ToString("n3", CultureInfo.CurrentCulture)
    End Function
End Class
