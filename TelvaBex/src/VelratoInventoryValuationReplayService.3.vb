' Replays inventory valuation for one invoice (identified by invoice and sheet) against the stored
' ledger and writes the resulting journal changes. ReadLedger builds one ordered ledger query
' whose optional columns and expressions depend on which columns and tables the database actually
' has. In "Scoped" mode EnsureLedgerScopeTables first fills session temp tables that narrow that
' query. ValidateValuationBoundaries turns period, fiscal-year and later-stocktake conflicts into
' preview blockers instead of exceptions. ApplyJournal then rewrites existing journal lines,
' inserts new expense and cost lines, and finishes by applying dimensions, validating and
' refreshing the journal, all inside the caller's transaction.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInventoryValuationReplayService

    ''' <summary>
    ''' Runs entirely on the caller's connection and transaction, so a failure in the final
    ''' validation leaves every update and insert made here to the caller's rollback.
    ''' </summary>
    Private Shared Sub ApplyJournal(con As SqlConnection, tx As SqlTransaction, plan As VelratoInventoryValuationJournalChange)
        ' A plan with no existing legs returns before the new expense and cost legs are inserted
        ' as well.
        If plan.Legs Is Nothing OrElse plan.Legs.Rows.Count = 0 Then Return
        For Each row As DataRow In plan.Legs.Rows
            ' Existing legs with no entry in plan.Amounts are left as they are.
            If Not plan.Amounts.ContainsKey(L(row, "IDNumber")) Then Continue For
            Dim amount = plan.Amounts(L(row, "IDNumber"))
            ' The amount goes to the side JournalAmountSide picks; "ma" puts the opposite side on
            ' "da", and any other value puts it on "ma".
            Dim movement = JournalAmountSide(plan, row)
            Dim opposite = If(movement = "ma", "da", "ma")
            Dim currencyAmount = JournalCurrencyAmount(plan, row, movement, amount)
            ' Both the base and the currency column on the opposite side are set to zero, so each
            ' rewritten line carries its value on one side only.
            Execute(con, tx, "UPDATE dbo.TblQaid SET " & movement & "=@amount," & opposite &
                "=0,Curr" & movement & "=@currencyAmount,Curr" & opposite & "=0 WHERE IDNumber=@id AND QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet",
                "@amount", amount, "@currencyAmount", currencyAmount, "@id", L(row, "IDNumber"), "@qaid", plan.Qaid,
                "@invoice", plan.Invoice, "@sheet", plan.Sheet)
        Next
        ' Each new expense leg becomes a journal line plus a cost-leg link row that records its
        ' role, output line and source.
        For Each leg In plan.NewExpenseRows
            Dim id = Query(con, tx,
                "INSERT dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,CurrID,CurrSarf,Currma,Currda,ma,da,DocumentWait,Del,Note) " &
                "VALUES(@qaid,@sheet,@invoice,@tree,@center,@curr,@rate,@currma,@currda,@ma,@da,0,0,N'إعادة توزيع مصروف صناعي'); SELECT CONVERT(bigint,SCOPE_IDENTITY()) AS IDNumber",
                "@qaid", plan.Qaid, "@sheet", plan.Sheet, "@invoice", plan.Invoice, "@tree", leg.TreeID,
                "@center", leg.CenterID, "@curr", leg.CurrencyID, "@rate", leg.ExchangeRate,
                "@currma", Money(leg.Debit / leg.ExchangeRate), "@currda", If(leg.CurrencyCredit, Money(leg.Credit / leg.ExchangeRate)),
                "@ma", leg.Debit, "@da", leg.Credit).Rows(0)
            ' The link row uses the identity returned by SCOPE_IDENTITY in the same batch, so it
            ' points at the line just inserted; an OutputLineID of 0 is stored as NULL.
            Execute(con, tx,
                "INSERT dbo.TblInvoiceJournalCostLeg(JournalLineID,QaidID,FatoraID,DocumentType,Role,OutputLineID,SourceKind,SourceLineID) " &
                "VALUES(@id,@qaid,@invoice,@sheet,@role,NULLIF(@output,0),@kind,@source)",
                "@id", L(id, "IDNumber"), "@qaid", plan.Qaid, "@invoice", plan.Invoice, "@sheet", plan.Sheet,
                "@role", leg.Role, "@output", leg.OutputLineID, "@kind", leg.SourceKind, "@source", leg.SourceLineID)
        Next
        ' Decided once before the loop; when no cost-leg table is reported, the cost lines are
        ' still inserted but without link rows.
        Dim hasNewCostLegs = plan.NewCostLegs.Count > 0 AndAlso Exists(con, tx, "TblInvoiceJournalCostLeg")
        For Each leg In plan.NewCostLegs
            ' Unlike expense legs, both currency amounts here are always derived as base amount
            ' divided by leg.ExchangeRate.
            Dim id = Query(con, tx,
                "INSERT dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,CurrID,CurrSarf,Currma,Currda,ma,da,DocumentWait,Del,Note) " &
                "VALUES(@qaid,@sheet,@invoice,@tree,@center,@curr,@rate,@currma,@currda,@ma,@da,0,0,N'تكلفة المبيعات - تسوية آلية'); SELECT CONVERT(bigint,SCOPE_IDENTITY()) AS IDNumber",
                "@qaid", plan.Qaid, "@sheet", plan.Sheet, "@invoice", plan.Invoice, "@tree", leg.TreeID,
                "@center", leg.CenterID, "@curr", leg.CurrencyID, "@rate", leg.ExchangeRate,
                "@currma", Money(leg.Debit / leg.ExchangeRate), "@currda", Money(leg.Credit / leg.ExchangeRate),
                "@ma", leg.Debit, "@da", leg.Credit).Rows(0)
            If hasNewCostLegs Then
                Execute(con, tx,
                    "INSERT dbo.TblInvoiceJournalCostLeg(JournalLineID,QaidID,FatoraID,DocumentType,Role,StoreID) " &
                    "VALUES(@id,@qaid,@invoice,@sheet,@role,NULLIF(@store,0))",
                    "@id", L(id, "IDNumber"), "@qaid", plan.Qaid, "@invoice", plan.Invoice, "@sheet", plan.Sheet,
                    "@role", leg.Role, "@store", leg.StoreID)
            End If
        Next
        ' These three steps run after every line is written, so validation sees the complete
        ' rewritten journal.
        SilaDimensionTags.ApplyInvoiceDimensions(con, tx, plan.Invoice, plan.Sheet, False, True)
        SilaInvoiceDocumentPostingService.ValidateJournal(con, tx, plan.Qaid)
        SilaInventoryAtomicOperations.RefreshJournal(plan.Qaid, con, tx)
    End Sub

    ''' <summary>
    ''' Returns the SELECT column list for the ledger read, with each column prefixed by the alias
    ''' h.
    ''' </summary>
    Private Shared Function BuildLedgerColumnList(con As SqlConnection, tx As SqlTransaction) As String
        ' Case-insensitive, so a listed column matches whatever casing the table actually uses.
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In Query(con, tx,
            "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFatoraHaraka')").Rows
            columns.Add(Convert.ToString(row("name"), Globalization.CultureInfo.InvariantCulture))
        Next

        Dim parts As New List(Of String)
        ' Keeps the order of LedgerMovementColumns and drops any column that dbo.TblFatoraHaraka
        ' lacks, so the query never names a column that is absent.
        For Each column In LedgerMovementColumns
            If columns.Contains(column) Then parts.Add("h.[" & column & "]")
        Next
        ' The four effective-value columns are added without checking the table, since they are
        ' read from the projection source used in ReadLedgerSql.
        parts.Add("h.[__SilaEffective]")
        parts.Add("h.[__SilaEffectiveValue]")
        parts.Add("h.[__SilaEffectiveValueScale]")
        parts.Add("h.[__SilaEffectiveCostReceipt]")
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when a column is absent, and each optional expression below falls
    ''' back to a constant in that case, so the query works on older schemas.
    ''' </summary>
    Private Shared Function ReadLedgerSql(con As SqlConnection, tx As SqlTransaction,
                                          invoice As Long, sheet As Long) As String
        Dim discountPercent = "CAST(NULL AS decimal(21,6))"
        If Query(con, tx, "SELECT COL_LENGTH(N'dbo.TblManufacturingBatch',N'DiscountPercent') AS Width").Rows(0).Item(0) IsNot DBNull.Value Then
            discountPercent = "(SELECT mb.DiscountPercent FROM dbo.TblManufacturingBatch mb WHERE mb.FatoraID=f.FatoraID AND mb.DocumentType=f.DocumentType)"
        End If
        ' 1 when a line on a form-type 16 sheet is the target of a live LinkKind 1 link whose
        ' source sheet has DocumentType 18; otherwise 0.
        Dim orderLinkedReceipt = "CAST(0 AS int)"
        If Query(con, tx, "SELECT COL_LENGTH(N'dbo.TblDocumentLink',N'LinkKind') AS Width").Rows(0).Item(0) IsNot DBNull.Value Then
            ' The Origin condition is added only where that column exists, limiting matches to
            ' links with a null or zero Origin.
            Dim legacyOriginGuard = If(Query(con, tx, "SELECT COL_LENGTH(N'dbo.TblDocumentLink',N'Origin') AS Width").Rows(0).Item(0) IsNot DBNull.Value,
                                        " AND ISNULL(k.Origin,0)=0", "")
            orderLinkedReceipt =
                "CASE WHEN s.DocumentType=16 AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=18 " &
                "WHERE k.TargetDocType=h.DocumentType AND k.TargetFatoraID=h.FatoraID AND k.TargetLineID=h.IDNumber AND k.LinkKind=1 AND k.Del=0" & legacyOriginGuard & ") THEN 1 ELSE 0 END"
        End If
        ' 1 when a form-type 16 line has a null or zero ItemCost and is the target of a live
        ' LinkKind 4 link from a DocumentType 17 sheet; otherwise 0.
        Dim awaitingPricing = "CAST(0 AS int)"
        If Query(con, tx, "SELECT COL_LENGTH(N'dbo.TblDocumentLink',N'LinkKind') AS Width").Rows(0).Item(0) IsNot DBNull.Value Then
            Dim legacyOriginGuard = If(Query(con, tx, "SELECT COL_LENGTH(N'dbo.TblDocumentLink',N'Origin') AS Width").Rows(0).Item(0) IsNot DBNull.Value,
                                        " AND ISNULL(k.Origin,0)=0", "")
            awaitingPricing =
                "CASE WHEN s.DocumentType=16 AND ISNULL(h.ItemCost,0)=0 AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=17 " &
                "WHERE k.TargetDocType=h.DocumentType AND k.TargetFatoraID=h.FatoraID AND k.TargetLineID=h.IDNumber AND k.LinkKind=4 AND k.Del=0" & legacyOriginGuard & ") THEN 1 ELSE 0 END"
        End If
        ' Deleted documents, and documents whose DocumentWait is NULL or 1, are excluded unless
        ' they are the replayed invoice itself, so the target is always read. Sheets marked
        ' StopFatoraHaraka and form types 5, 13, 17 and 18 are always left out.
        Return "SELECT " & BuildLedgerColumnList(con, tx) & "," &
            VelratoInventoryValuationOrder.BuildMovementKeySql(con, tx, "f", "h") & " AS __SilaSourceOrderMovementID," &
            "f.DocumentType AS SheetID,f.DocumentWait AS HeaderDocumentWait,f.DocumentDate,f.FatoraPayShraID," &
            "f.FatoraDocumentType,f.QaidID,f.CurrSarf AS HeaderRate,f.CurrFatoraTotal AS HeaderCurrencyGross," &
            "f.FatoraTotal AS HeaderBaseGross,f.CurrFatoraAlkhasm AS HeaderCurrencyDiscount,f.FatoraAlkhasm AS HeaderBaseDiscount," &
            "f.CurrFatoraAlsafy AS HeaderCurrencyNet,f.FatoraAlsafy AS HeaderBaseNet," & discountPercent & " AS HeaderDiscountPercent,ISNULL(n.QaidDon,0) AS QaidDon," &
            "s.DocumentType AS FormType,ISNULL(i.ItemType,0) AS ItemType," & orderLinkedReceipt & " AS OrderLinkedReceipt," & awaitingPricing & " AS AwaitingPricing " &
            "FROM " & SilaInventoryEffectiveMovementProjection.ReadSource(con, tx) & " h " &
            "JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
            "JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType " &
            "JOIN dbo.TblItem i ON i.ItemID=h.ItemID " &
            "LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID " &
            "WHERE (ISNULL(f.Del,0)=0 OR (f.FatoraID=@invoice AND f.DocumentType=@sheet)) AND ISNULL(s.StopFatoraHaraka,0)<>1 " &
            "AND s.DocumentType NOT IN(5,13,17,18) AND (ISNULL(f.DocumentWait,1)<>1 OR (f.FatoraID=@invoice AND f.DocumentType=@sheet))" &
            BuildLedgerScopeFilter(con, tx, invoice, sheet) & " " &
            "ORDER BY " & VelratoInventoryValuationOrder.BuildSql(con, tx, "f", "h")
    End Function

    Private Shared Function ReadLedger(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As DataTable
        Return Query(con, tx, ReadLedgerSql(con, tx, invoice, sheet), "@invoice", invoice, "@sheet", sheet)
    End Function

    ''' <summary>
    ''' Returns an empty string unless ScopeMode is "Scoped" (any casing), so the whole ledger is
    ''' read.
    ''' </summary>
    Private Shared Function BuildLedgerScopeFilter(con As SqlConnection, tx As SqlTransaction,
                                                   invoice As Long, sheet As Long) As String
        If Not String.Equals(ScopeMode, "Scoped", StringComparison.OrdinalIgnoreCase) Then Return ""

        ' Must run before the query executes, since the returned fragment refers to the temp
        ' tables built there.
        EnsureLedgerScopeTables(con, tx, invoice, sheet)
        ' A row stays only if its document is in the ledger-document set and its item, memo or
        ' document is in scope, or it belongs to the target invoice.
        Return " AND EXISTS(SELECT 1 FROM #VelratoReplayScopeLedgerDocument ld WHERE ld.FatoraID=f.FatoraID " &
               "AND ld.DocumentType=f.DocumentType) AND (EXISTS(SELECT 1 FROM #VelratoReplayScopeItem si WHERE si.ItemID=h.ItemID) " &
               "OR EXISTS(SELECT 1 FROM #VelratoReplayScopeMemo sm WHERE sm.DocumentType=f.DocumentType AND sm.FatoraID=f.FatoraID) " &
               "OR EXISTS(SELECT 1 FROM #VelratoReplayScopeDocument sd WHERE sd.DocumentType=f.DocumentType AND sd.FatoraID=f.FatoraID) " &
               "OR (f.FatoraID=@invoice AND f.DocumentType=@sheet))"
    End Function

    Private Shared Sub EnsureLedgerScopeTables(con As SqlConnection, tx As SqlTransaction,
                                               invoice As Long, sheet As Long)
        ' HOLDLOCK keeps the target header's range locked for the rest of the transaction.
        Dim batch = Query(con, tx,
                          "SELECT f.DocumentDate FROM dbo.TblFatora f WITH(HOLDLOCK) WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet",
                          "@invoice", invoice, "@sheet", sheet)
        ' Uses the date part of the target's DocumentDate as the start of the scan; a missing
        ' header or NULL date gives Date.MinValue.
        Dim replayStart = If(batch.Rows.Count = 1 AndAlso Not batch.Rows(0).IsNull("DocumentDate"),
                             CDate(batch.Rows(0)("DocumentDate")).Date, Date.MinValue)
        ' The values are written into a DECLARE as invariant-culture literals because the batch
        ' runs with no parameters. The start is raised to 1753-01-01, the lowest SQL Server
        ' datetime, so Date.MinValue becomes '17530101'.
        Dim sql As New System.Text.StringBuilder(
            "DECLARE @invoice bigint=" & invoice.ToString(Globalization.CultureInfo.InvariantCulture) &
            ",@sheet bigint=" & sheet.ToString(Globalization.CultureInfo.InvariantCulture) &
            ",@start date='" & If(replayStart < New Date(1753, 1, 1), New Date(1753, 1, 1), replayStart).ToString(
                "yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "';" &
            "IF OBJECT_ID(N'tempdb..#VelratoReplayScopeItem') IS NOT NULL DROP TABLE #VelratoReplayScopeItem;" & TempTableCreate &
            "#VelratoReplayScopeItem(ItemID bigint NOT NULL PRIMARY KEY);" &
            "IF OBJECT_ID(N'tempdb..#VelratoReplayScopeMemo') IS NOT NULL DROP TABLE #VelratoReplayScopeMemo;" & TempTableCreate &
            "#VelratoReplayScopeMemo(DocumentType bigint NOT NULL,FatoraID bigint NOT NULL,PRIMARY KEY(DocumentType,FatoraID));" &
            "IF OBJECT_ID(N'tempdb..#VelratoReplayScopeDocument') IS NOT NULL DROP TABLE #VelratoReplayScopeDocument;" & TempTableCreate &
            "#VelratoReplayScopeDocument(DocumentType bigint NOT NULL,FatoraID bigint NOT NULL,PRIMARY KEY(DocumentType,FatoraID));" &
            "IF OBJECT_ID(N'tempdb..#VelratoReplayScopeLedgerDocument') IS NOT NULL DROP TABLE #VelratoReplayScopeLedgerDocument;" & TempTableCreate &
            "#VelratoReplayScopeLedgerDocument(DocumentType bigint NOT NULL,FatoraID bigint NOT NULL,PRIMARY KEY(DocumentType,FatoraID));")
        ' Only a target header found exactly once seeds the scope; otherwise the sets stay empty
        ' and the ledger-document set holds just the target.
        If batch.Rows.Count = 1 Then sql.Append(LedgerScopeBatchSql())
        ' Ledger documents are all memos and documents in scope, every document with a line for an
        ' in-scope item (any date), and the target itself.
        sql.Append("INSERT #VelratoReplayScopeLedgerDocument(DocumentType,FatoraID) SELECT DocumentType,FatoraID FROM #VelratoReplayScopeMemo " &
                   "UNION SELECT DocumentType,FatoraID FROM #VelratoReplayScopeDocument " &
                   "UNION SELECT h.DocumentType,h.FatoraID FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) JOIN #VelratoReplayScopeItem si ON si.ItemID=h.ItemID " &
                   "UNION SELECT @sheet,@invoice;")
        Execute(con, tx, sql.ToString())
    End Sub

    ''' <summary>
    ''' Computes scope as a fixed point: the target's items seed the item set, and each pass adds
    ''' memos, their revision children, memo items and matching documents until a pass adds nothing.
    ''' </summary>
    Private Shared Function LedgerScopeBatchSql() As String
        Return "INSERT #VelratoReplayScopeItem(ItemID) SELECT DISTINCT h.ItemID FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) " &
               "WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet;" &
               "IF EXISTS(SELECT 1 FROM #VelratoReplayScopeItem) BEGIN DECLARE @added int; " &
               "WHILE 1=1 BEGIN SET @added=0;" &
               "INSERT #VelratoReplayScopeMemo(DocumentType,FatoraID) " &
               "SELECT DISTINCT f.DocumentType,f.FatoraID FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
               "WHERE s.DocumentType=14 AND ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,1)<>1 AND f.DocumentDate>=@start " &
               "AND NOT EXISTS(SELECT 1 FROM #VelratoReplayScopeMemo m WHERE m.DocumentType=f.DocumentType AND m.FatoraID=f.FatoraID) " &
               "AND ((f.FatoraID=@invoice AND f.DocumentType=@sheet) OR EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) " &
               "WHERE h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
               "AND EXISTS(SELECT 1 FROM #VelratoReplayScopeItem si WHERE si.ItemID=h.ItemID)));" &
               "SET @added=@added+@@ROWCOUNT;" &
               "IF OBJECT_ID(N'dbo.TblManufacturingSourceRevision',N'U') IS NOT NULL BEGIN INSERT #VelratoReplayScopeMemo(DocumentType,FatoraID) " &
               "SELECT DISTINCT mr.ChildDocumentType,mr.ChildFatoraID FROM dbo.TblManufacturingSourceRevision mr WITH(HOLDLOCK) " &
               "WHERE NOT EXISTS(SELECT 1 FROM #VelratoReplayScopeMemo m WHERE m.DocumentType=mr.ChildDocumentType AND m.FatoraID=mr.ChildFatoraID) " &
               "AND (EXISTS(SELECT 1 FROM #VelratoReplayScopeMemo rm WHERE rm.DocumentType=mr.RootDocumentType AND rm.FatoraID=mr.RootFatoraID) " &
               "OR EXISTS(SELECT 1 FROM #VelratoReplayScopeMemo pm WHERE pm.DocumentType=mr.ParentDocumentType AND pm.FatoraID=mr.ParentFatoraID));" &
               "SET @added=@added+@@ROWCOUNT; END;" &
               "INSERT #VelratoReplayScopeItem(ItemID) SELECT DISTINCT h.ItemID FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) " &
               "WHERE EXISTS(SELECT 1 FROM #VelratoReplayScopeMemo m WHERE m.DocumentType=h.DocumentType AND m.FatoraID=h.FatoraID) " &
               "AND NOT EXISTS(SELECT 1 FROM #VelratoReplayScopeItem si WHERE si.ItemID=h.ItemID);SET @added=@added+@@ROWCOUNT;" &
               "INSERT #VelratoReplayScopeDocument(DocumentType,FatoraID) SELECT DISTINCT f.DocumentType,f.FatoraID FROM dbo.TblFatora f " &
               "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE s.DocumentType IN(1,3) AND ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,1)<>1 " &
               "AND ISNULL(s.StopFatoraHaraka,0)<>1 AND f.DocumentDate>=@start " &
               "AND NOT EXISTS(SELECT 1 FROM #VelratoReplayScopeDocument d WHERE d.DocumentType=f.DocumentType AND d.FatoraID=f.FatoraID) " &
               "AND EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) WHERE h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
               "AND EXISTS(SELECT 1 FROM #VelratoReplayScopeItem si WHERE si.ItemID=h.ItemID));SET @added=@added+@@ROWCOUNT; " &
               "IF @added=0 BREAK; END; END;"
    End Function

    ''' <summary>
    ''' Records each problem as a text blocker on the preview instead of throwing, so one call can
    ''' report several conflicts.
    ''' </summary>
    Private Shared Sub ValidateValuationBoundaries(con As SqlConnection, tx As SqlTransaction, start As Date,
                                                   firstTargetPosition As Integer, affected As HashSet(Of Long),
                                                   rows As DataTable, preview As VelratoInventoryValuationPreview)
        ' A fiscal-year state row with StateID 1 and StateCode 2 blocks the replay.
        If Exists(con, tx, "TblFiscalYearDatabaseState") AndAlso
            Query(con, tx, "SELECT StateCode FROM dbo.TblFiscalYearDatabaseState WHERE StateID=1 AND StateCode=2").Rows.Count > 0 Then
            preview.Blockers.Add("قاعدة السنة المالية مؤرشفة ومقفلة.")
        End If
        ' Any undeleted period with TarheelCompleted set and ToDate on or after start blocks; for
        ' example, a period ending 31 March blocks a start of 15 March.
        If Exists(con, tx, "TblFinancialStatementPeriod") AndAlso
            Query(con, tx, "SELECT PeriodID FROM dbo.TblFinancialStatementPeriod WHERE Del=0 AND TarheelCompleted=1 AND ToDate>=@start",
                  "@start", start).Rows.Count > 0 Then
            preview.Blockers.Add("إعادة التكلفة تمر بفترة مالية مقفلة؛ لم تتغير المستندات.")
        End If
        If Exists(con, tx, "TblProgSetting") Then
            Dim settings = Query(con, tx, "SELECT TOP(1) YearStartDate FROM dbo.TblProgSetting")
            ' Only dates are compared, so a YearStartDate equal to start does not block.
            If settings.Rows.Count > 0 AndAlso Not settings.Rows(0).IsNull("YearStartDate") AndAlso CDate(settings.Rows(0)("YearStartDate")).Date > start.Date Then
                preview.Blockers.Add("تاريخ التصنيع يسبق بداية السنة المالية المفتوحة.")
            End If
        End If
        Dim inventoryDetails As New List(Of String)
        ' Relies on rows being in ledger order: with firstTargetPosition 4 and ten rows, indices 5
        ' to 9 are checked, which are the movements after the target.
        For index = firstTargetPosition + 1 To rows.Rows.Count - 1
            Dim row = rows.Rows(index)
            ' Only FormType 7 rows for affected items count.
            If L(row, "FormType") <> 7 OrElse Not affected.Contains(L(row, "ItemID")) Then Continue For
            ' Scalar subqueries always return one row, so Rows(0) exists even when the item or
            ' sheet is missing; Convert.ToString turns DBNull into an empty string.
            Dim names = Query(con, tx, "SELECT (SELECT TOP(1) ItemName FROM dbo.TblItem WHERE ItemID=@item) AS ItemName," &
                "(SELECT TOP(1) SheetName FROM dbo.TblSheet WHERE SheetID=@sheet) AS SheetName",
                "@item", L(row, "ItemID"), "@sheet", L(row, "SheetID"))
            Dim itemName = Convert.ToString(names.Rows(0)("ItemName")).Trim()
            Dim sheetName = Convert.ToString(names.Rows(0)("SheetName")).Trim()
            ' A blank item name falls back to the ItemID, and a blank sheet name leaves out the
            ' sheet part.
            inventoryDetails.Add("‏الصنف «" & If(itemName = "", L(row, "ItemID").ToString(), itemName) & "» عليه الجرد رقم " &
                L(row, "FatoraID").ToString() &
                If(sheetName = "", "", " في «" & sheetName & "»") & " بتاريخ " & CDate(row("DocumentDate")).ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture) & ".")
        Next
        If inventoryDetails.Count > 0 Then
            ' All conflicts are combined into one blocker, and Distinct drops repeated lines for
            ' the same item and document.
            preview.Blockers.Add("‏هذه المذكرة تقع قبل جرد معتمد، واعتمادها بهذا التاريخ يغيّر نتيجة الجرد." & Environment.NewLine &
                String.Join(Environment.NewLine, inventoryDetails.Distinct()) &
                Environment.NewLine & "‏الحل: اجعل تاريخ مذكرة التصنيع بعد تاريخ الجرد ثم احفظ.")
        End If
    End Sub


End Class
