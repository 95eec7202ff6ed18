' Builds the shift summary and audit-count tables for the shift analysis form by running SQL
' against journal headers and lines, invoices and receipts, filtered by the shift id in
' SelectedShiftID. GetSummaryData classifies each journal header of the shift into a summary kind
' and totals its cash, bank, invoice and receipt amounts per kind, document type and sheet.
' BuildShiftAuditCountsData counts the shift's documents as approved, pending or deleted. In
' multi-shift scope it passes itself to GetScopedData and merges the returned table with
' AggregateShiftAuditCountsData. AppendAuditCountsToSummary adds pending and deleted rows to a
' summary table, after EnsureSummaryAuditColumns has given it the count columns that
' SetSummaryAuditCounts writes. GetAuditWhereClause supplies status filters with the same
' precedence as the counts.
Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The query runs in three stages. HeaderRows reduces each journal header of the shift to one
    ''' row of flags and sums. ClassifiedRows picks one SummaryKind per header in the CASE order
    ''' shown: invoice first, then receipt by base type 8, 9 or 12, then settlement, then the rest.
    ''' The final SELECT groups by kind, type and sheet. For example, take an invoice header of a
    ''' base type other than 11 or 12 whose cash-account lines debit 150, with net 200, paid cash
    ''' 150 and remaining 50. It yields FatoraTotal 200, FatoraCash 150, FatoraDeferred 50 and
    ''' OperatingDebit 150 in the invoice kind.
    ''' </summary>
    Private Function GetSummaryData() As DataTable
        ' The same shift id is inlined into the invoice and receipt lookups. A header counts as an
        ' invoice or receipt only when that document is not deleted and carries this same shift;
        ' otherwise it is classified by its base document type alone.
        Dim ShiftIDDec = OBJ.ToDec(SelectedShiftID, Nothing)
        ' Lines on this account feed CashDebit from ma and CashCredit from da. The operating cash
        ' columns and both settlement columns of the final SELECT are all taken from these two
        ' sums.
        Dim Khazena = OBJ.ToDec(CurrentKhazenaID, Nothing)
        ' Lines on this account feed BankDebit and BankCredit, which reach only the BankOperating
        ' columns. The settlement columns never read bank lines.
        Dim CardKhazena = OBJ.ToDec(CurrentCardKhazenaID, Nothing)
        ' This stays 0 when TreeDr or its column is missing, or when reading it fails. Then
        ' AjezAmount, FaiedAmount and the TreeID part of the settlement mark only match lines with
        ' TreeID 0.
        Dim AjezFaiedTreeID As Decimal = 0

        ' Any error while reading the row is swallowed, and the default of 0 is kept.
        Try
            ' The column check stops a row without that column from reaching the indexer, and
            ' TreeDr.Table is only read once TreeDr is known to be set.
            If TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains("TreeID_AjezFaied") Then
                AjezFaiedTreeID = OBJ.ToDec(TreeDr("TreeID_AjezFaied"), Nothing)
            End If
        Catch

        End Try

        ' HeaderRows has one row per journal header, grouped by QaidID. The invoice and receipt
        ' amounts are read once per header through TOP(1) subqueries. If they were summed over the
        ' TblQaid lines, a three-line entry would count the invoice three times.
        Dim SQL As String = "" _
& vbCrLf & "WITH HeaderRows AS (" _
& vbCrLf & "    SELECT n.QaidID," _
& vbCrLf & "           ISNULL(s.DocumentType,0) AS BaseDocumentType," _
& vbCrLf & "           ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName," _
& vbCrLf & "           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName," _
& vbCrLf & "           n.SaveTime," _
& vbCrLf & "           CASE WHEN EXISTS(" _
& vbLf & "               SELECT 1" _
& vbLf & "               FROM TblFatora f" _
& vbLf & "               WHERE f.Del<>1" _
& vbLf & "                 AND f.FatoraID=n.DocumentID" _
& vbLf & "                 AND f.DocumentType=n.DocumentType" _
& vbLf & "                 AND ISNULL(f.ShiftID,0)=" & ShiftIDDec _
& vbLf & "           ) THEN 1 ELSE 0 END AS IsFatora," _
& vbLf & "           CASE WHEN EXISTS(" _
& vbLf & "               SELECT 1" _
& vbLf & "               FROM TblEsal e" _
& vbLf & "               WHERE e.Del<>1" _
& vbLf & "                 AND e.EsalID=n.DocumentID" _
& vbLf & "                 AND e.DocumentType=n.DocumentType" _
& vbLf & "                 AND ISNULL(e.ShiftID,0)=" & ShiftIDDec _
& vbLf & "           ) THEN 1 ELSE 0 END AS IsEsal," _
& vbLf & "           MAX(CASE WHEN CONVERT(nvarchar(4000), ISNULL(n.QaidNote,N'')) LIKE N'%تسوية%'" _
& vbCrLf & "                         OR CONVERT(nvarchar(4000), ISNULL(n.QaidNote,N'')) LIKE N'%تسويه%' THEN 1 ELSE 0 END) AS HasSettlementHeader," _
& vbCrLf & "           MAX(CASE WHEN q.TreeID=" & AjezFaiedTreeID _
& vbCrLf & "                         OR ISNULL(q.Note,N'') LIKE N'%تسوية%'" _
& vbCrLf & "                         OR ISNULL(q.Note,N'') LIKE N'%تسويه%'" _
& vbCrLf & "                         OR ISNULL(q.Note,N'') LIKE N'%عجز%'" _
& vbCrLf & "                         OR ISNULL(q.Note,N'') LIKE N'%زيادة%'" _
& vbCrLf & "                         OR ISNULL(q.Note,N'') LIKE N'%زياده%' THEN 1 ELSE 0 END) AS HasSettlementMark," _
& vbCrLf & "           SUM(CASE WHEN q.TreeID=" & Khazena & " THEN ISNULL(q.ma,0) ELSE 0 END) AS CashDebit," _
& vbCrLf & "           SUM(CASE WHEN q.TreeID=" & Khazena & " THEN ISNULL(q.da,0) ELSE 0 END) AS CashCredit," _
& vbCrLf & "           SUM(CASE WHEN q.TreeID=" & CardKhazena & " THEN ISNULL(q.ma,0) ELSE 0 END) AS BankDebit," _
& vbCrLf & "           SUM(CASE WHEN q.TreeID=" & CardKhazena & " THEN ISNULL(q.da,0) ELSE 0 END) AS BankCredit," _
& vbCrLf & "           ISNULL((" _
& vbLf & "               SELECT TOP(1) ISNULL(f.FatoraAlsafy,0)" _
& vbLf & "               FROM TblFatora f" _
& vbLf & "               WHERE f.Del<>1" _
& vbLf & "                 AND f.FatoraID=n.DocumentID" _
& vbLf & "                 AND f.DocumentType=n.DocumentType" _
& vbLf & "                 AND ISNULL(f.ShiftID,0)=" & ShiftIDDec _
& vbLf & "           ),0) AS FatoraTotal," _
& vbLf & "           ISNULL((" _
& vbLf & "               SELECT TOP(1) ISNULL(f.FatoraAlmadfo,0)" _
& vbLf & "               FROM TblFatora f" _
& vbLf & "               WHERE f.Del<>1" _
& vbLf & "                 AND f.FatoraID=n.DocumentID" _
& vbLf & "                 AND f.DocumentType=n.DocumentType" _
& vbLf & "                 AND ISNULL(f.ShiftID,0)=" & ShiftIDDec _
& vbLf & "           ),0) AS FatoraCash," _
& vbLf & "           ISNULL((" _
& vbLf & "               SELECT TOP(1) ISNULL(f.FatoraAlmadfoCard,0)" _
& vbLf & "               FROM TblFatora f" _
& vbLf & "               WHERE f.Del<>1" _
& vbLf & "                 AND f.FatoraID=n.DocumentID" _
& vbLf & "                 AND f.DocumentType=n.DocumentType" _
& vbLf & "                 AND ISNULL(f.ShiftID,0)=" & ShiftIDDec _
& vbLf & "           ),0) AS FatoraBank," _
& vbLf & "           ISNULL((" _
& vbLf & "               SELECT TOP(1) ISNULL(f.FatoraAlbaqy,0)" _
& vbLf & "               FROM TblFatora f" _
& vbLf & "               WHERE f.Del<>1" _
& vbLf & "                 AND f.FatoraID=n.DocumentID" _
& vbLf & "                 AND f.DocumentType=n.DocumentType" _
& vbLf & "                 AND ISNULL(f.ShiftID,0)=" & ShiftIDDec _
& vbLf & "           ),0) AS FatoraDeferred," _
& vbLf & "           ISNULL((" _
& vbLf & "               SELECT TOP(1) ISNULL(e.EsalAlQema,0)-ISNULL(e.EsalAlkhasm,0)" _
& vbLf & "               FROM TblEsal e" _
& vbLf & "               WHERE e.Del<>1" _
& vbLf & "                 AND e.EsalID=n.DocumentID" _
& vbLf & "                 AND e.DocumentType=n.DocumentType" _
& vbLf & "                 AND ISNULL(e.ShiftID,0)=" & ShiftIDDec _
& vbLf & "           ),0) AS EsalTotal," _
& vbLf & "           SUM(CASE WHEN q.TreeID=" & AjezFaiedTreeID & " AND ISNULL(q.ma,0)<>0 THEN ISNULL(q.ma,0) ELSE 0 END) AS AjezAmount," _
& vbCrLf & "           SUM(CASE WHEN q.TreeID=" & AjezFaiedTreeID & " AND ISNULL(q.da,0)<>0 THEN ISNULL(q.da,0) ELSE 0 END) AS FaiedAmount" _
& vbCrLf & "    FROM TblQaidNo n" _
& vbCrLf & "    JOIN TblQaid q ON n.QaidID=q.QaidID" _
& vbCrLf & "    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID" _
& vbCrLf & "    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType" _
& vbCrLf & "    WHERE ISNULL(n.ShiftID,0)=" & ShiftIDDec _
& vbCrLf & "      AND n.Del<>1 AND q.Del<>1" _
& vbCrLf & "      AND n.DocumentWait<>1 AND q.DocumentWait<>1" _
& vbCrLf & "    GROUP BY n.QaidID, n.DocumentID, n.DocumentType, ISNULL(s.DocumentType,0), ISNULL(dt.DocumentTypeName, s.SheetName), ISNULL(s.SheetName, N'بدون دفتر'), n.SaveTime" _
& vbCrLf & "), ClassifiedRows AS (" _
& vbCrLf & "    SELECT CASE" _
& vbCrLf & "               WHEN IsFatora=1 THEN N'فواتير'" _
& vbCrLf & "               WHEN IsEsal=1 AND BaseDocumentType=8 THEN N'إيصالات قبض'" _
& vbCrLf & "               WHEN IsEsal=1 AND BaseDocumentType=9 THEN N'إيصالات دفع'" _
& vbCrLf & "               WHEN IsEsal=1 AND BaseDocumentType=12 THEN N'إيصالات تسوية'" _
& vbCrLf & "               WHEN BaseDocumentType=12 OR (BaseDocumentType=11 AND (HasSettlementHeader=1 OR HasSettlementMark=1)) THEN N'تسوية خزينة'" _
& vbCrLf & "               ELSE N'قيود تشغيلية'" _
& vbCrLf & "           END AS SummaryKind," _
& vbCrLf & "           DocumentTypeName," _
& vbCrLf & "           SheetName," _
& vbCrLf & "           SaveTime," _
& vbCrLf & "           CashDebit," _
& vbCrLf & "           CashCredit," _
& vbCrLf & "           BankDebit," _
& vbCrLf & "           BankCredit," _
& vbCrLf & "           FatoraTotal," _
& vbCrLf & "           FatoraCash," _
& vbCrLf & "           FatoraBank," _
& vbCrLf & "           FatoraDeferred," _
& vbCrLf & "           EsalTotal," _
& vbCrLf & "           AjezAmount," _
& vbCrLf & "           FaiedAmount," _
& vbCrLf & "           CASE WHEN BaseDocumentType=12 OR (BaseDocumentType=11 AND (HasSettlementHeader=1 OR HasSettlementMark=1)) THEN 1 ELSE 0 END AS IsSettlement," _
& vbCrLf & "           IsFatora," _
& vbCrLf & "           IsEsal," _
& vbCrLf & "           QaidID" _
& vbCrLf & "    FROM HeaderRows" _
& vbCrLf & ")" _
& vbCrLf & "SELECT SummaryKind," _
& vbCrLf & "       DocumentTypeName," _
& vbCrLf & "       SheetName," _
& vbCrLf & "       COUNT(DISTINCT QaidID) AS DocumentCount," _
& vbCrLf & "       CASE WHEN SUM(IsFatora)>0 THEN SUM(FatoraTotal) WHEN SUM(IsEsal)>0 THEN SUM(EsalTotal) ELSE NULL END AS FatoraTotal," _
& vbCrLf & "       CASE WHEN SUM(IsFatora)>0 THEN SUM(FatoraCash) ELSE NULL END AS FatoraCash," _
& vbCrLf & "       CASE WHEN SUM(IsFatora)>0 THEN SUM(FatoraBank) ELSE NULL END AS FatoraBank," _
& vbCrLf & "       CASE WHEN SUM(IsFatora)>0 THEN SUM(FatoraDeferred) ELSE NULL END AS FatoraDeferred," _
& vbCrLf & "       CASE WHEN SummaryKind<>N'تسوية خزينة' THEN SUM(CASE WHEN IsSettlement=0 THEN CashDebit ELSE 0 END) ELSE NULL END AS OperatingDebit," _
& vbCrLf & "       CASE WHEN SummaryKind<>N'تسوية خزينة' THEN SUM(CASE WHEN IsSettlement=0 THEN CashCredit ELSE 0 END) ELSE NULL END AS OperatingCredit," _
& vbCrLf & "       CASE WHEN SummaryKind<>N'تسوية خزينة' THEN SUM(CASE WHEN IsSettlement=0 THEN BankDebit ELSE 0 END) ELSE NULL END AS BankOperatingDebit," _
& vbCrLf & "       CASE WHEN SummaryKind<>N'تسوية خزينة' THEN SUM(CASE WHEN IsSettlement=0 THEN BankCredit ELSE 0 END) ELSE NULL END AS BankOperatingCredit," _
& vbCrLf & "       CASE WHEN SummaryKind=N'تسوية خزينة' THEN SUM(CASE WHEN IsSettlement=1 THEN CashCredit ELSE 0 END) ELSE NULL END AS SettlementDelivered," _
& vbCrLf & "       CASE WHEN SummaryKind=N'تسوية خزينة' THEN SUM(CASE WHEN IsSettlement=1 THEN CashDebit ELSE 0 END) ELSE NULL END AS SettlementReceived," _
& vbCrLf & "       CASE WHEN SUM(AjezAmount)<>0 THEN SUM(AjezAmount) ELSE NULL END AS AjezAmount," _
& vbCrLf & "       CASE WHEN SUM(FaiedAmount)<>0 THEN SUM(FaiedAmount) ELSE NULL END AS FaiedAmount," _
& vbCrLf & "       CONVERT(varchar(8), MIN(SaveTime), 108) AS FirstSaveTime," _
& vbCrLf & "       CONVERT(varchar(8), MAX(SaveTime), 108) AS LastSaveTime" _
& vbCrLf & "FROM ClassifiedRows" _
& vbCrLf & "GROUP BY SummaryKind, DocumentTypeName, SheetName" _
& vbCrLf & "ORDER BY SheetName, SummaryKind, DocumentTypeName"

        ' n.DocumentID and n.DocumentType sit in the HeaderRows GROUP BY because the correlated
        ' subqueries read them. IsSettlement is computed apart from SummaryKind, so an invoice or
        ' receipt header of base type 12 is listed under its own kind but left out of that kind's
        ' operating sums. Its settlement columns stay NULL because the kind is not the settlement
        ' one. Receipts of base type 12 therefore show 0 in the operating columns. First and last
        ' save times are found on full SaveTime values but shown as hh:mm:ss only (style 108).
        ' There is no Nothing check on the result here.
        Return OBJ.GetDataTable(SQL)
    End Function

    ''' <summary>
    ''' A single-shift call unions three sources, tagging each row with a source kind and a
    ''' StatusNo: invoices, receipts, and journal headers of the shift that have no invoice or
    ''' receipt with the same id, type and shift. Those NOT EXISTS checks ignore Del. So a header
    ''' whose invoice is deleted stays out of the journal count, and the deleted invoice is counted
    ''' once, under invoices. For example, three invoices of one type and sheet, two approved and
    ''' one deleted, give ApprovedCount 2, DeletedCount 1 and TotalCount 3.
    ''' </summary>
    Private Function BuildShiftAuditCountsData() As DataTable
        ' In multi-shift scope the per-shift tables are built through this same method and then
        ' merged. LoadingScopedSingleShift must be True during those calls, or this branch is
        ' taken again.
        If IsMultiShiftScope() AndAlso Not LoadingScopedSingleShift Then
            ' The callback re-enters this method. Whatever table GetScopedData returns is merged
            ' by kind, type and sheet, so a key that appears in several shifts ends as one row.
            Return AggregateShiftAuditCountsData(GetScopedData(Function() BuildShiftAuditCountsData()))
        End If

        ' ShiftNo is inlined into every WHERE and NOT EXISTS of the query below.
        Dim ShiftNo = OBJ.ToDec(SelectedShiftID, Nothing)
        ' ISNULL(ShiftID,0)=0 would match every document that has no shift. So a zero shift
        ' returns the empty table instead.
        If ShiftNo = 0 Then
            Return CreateShiftAuditCountsTable()
        End If

        ' Status precedence is deleted (2) over pending (1) over approved (0). A row that is both
        ' deleted and waiting counts only as deleted. GetAuditWhereClause uses the same order.
        Dim sql As String = "" _
        & vbLf & "WITH SourceRows AS (" _
        & vbLf & "    SELECT N'فواتير' AS SourceKind," _
        & vbLf & "           ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName," _
        & vbLf & "           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName," _
        & vbLf & "           CASE WHEN ISNULL(a.Del,0)=1 THEN 2 WHEN ISNULL(a.DocumentWait,0)=1 THEN 1 ELSE 0 END AS StatusNo" _
        & vbLf & "    FROM TblFatora a" _
        & vbLf & "    LEFT JOIN TblSheet s ON a.DocumentType=s.SheetID" _
        & vbLf & "    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType" _
        & vbLf & "    WHERE ISNULL(a.ShiftID,0)=" & ShiftNo _
        & vbLf & vbLf & "    UNION ALL" _
        & vbLf & vbLf & "    SELECT N'إيصالات' AS SourceKind," _
        & vbLf & "           ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName," _
        & vbLf & "           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName," _
        & vbLf & "           CASE WHEN ISNULL(a.Del,0)=1 THEN 2 WHEN ISNULL(a.DocumentWait,0)=1 THEN 1 ELSE 0 END AS StatusNo" _
        & vbLf & "    FROM TblEsal a" _
        & vbLf & "    LEFT JOIN TblSheet s ON a.DocumentType=s.SheetID" _
        & vbLf & "    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType" _
        & vbLf & "    WHERE ISNULL(a.ShiftID,0)=" & ShiftNo _
        & vbLf & vbLf & "    UNION ALL" _
        & vbLf & vbLf & "    SELECT N'قيود مالية' AS SourceKind," _
        & vbLf & "           ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName," _
        & vbLf & "           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName," _
        & vbLf & "           CASE WHEN ISNULL(n.Del,0)=1 THEN 2 WHEN ISNULL(n.DocumentWait,0)=1 THEN 1 ELSE 0 END AS StatusNo" _
        & vbLf & "    FROM TblQaidNo n" _
        & vbLf & "    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID" _
        & vbLf & "    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType" _
        & vbLf & "    WHERE ISNULL(n.ShiftID,0)=" & ShiftNo _
        & vbLf & "      AND NOT EXISTS (SELECT 1 FROM TblFatora f WHERE ISNULL(f.ShiftID,0)=" & ShiftNo & " AND f.FatoraID=n.DocumentID AND f.DocumentType=n.DocumentType)" _
        & vbLf & "      AND NOT EXISTS (SELECT 1 FROM TblEsal e WHERE ISNULL(e.ShiftID,0)=" & ShiftNo & " AND e.EsalID=n.DocumentID AND e.DocumentType=n.DocumentType)" _
        & vbLf & ")" _
        & vbLf & "SELECT SourceKind," _
        & vbLf & "       DocumentTypeName," _
        & vbLf & "       SheetName," _
        & vbLf & "       SUM(CASE WHEN StatusNo=0 THEN 1 ELSE 0 END) AS ApprovedCount," _
        & vbLf & "       SUM(CASE WHEN StatusNo=1 THEN 1 ELSE 0 END) AS PendingCount," _
        & vbLf & "       SUM(CASE WHEN StatusNo=2 THEN 1 ELSE 0 END) AS DeletedCount," _
        & vbLf & "       COUNT(*) AS TotalCount" _
        & vbLf & "FROM SourceRows" _
        & vbLf & "GROUP BY SourceKind, DocumentTypeName, SheetName" _
        & vbLf & "ORDER BY SourceKind, DocumentTypeName, SheetName"

        Dim dt = OBJ.GetDataTable(sql)
        ' A Nothing result still gives callers the expected column set.
        If dt Is Nothing Then Return CreateShiftAuditCountsTable()
        Return dt
    End Function

    ''' <summary>
    ''' AggregateShiftAuditCountsData and AppendAuditCountsToSummary read these column names, and
    ''' the SQL in BuildShiftAuditCountsData produces the same ones.
    ''' </summary>
    Private Function CreateShiftAuditCountsTable() As DataTable
        ' The empty tables from the zero-shift and Nothing paths, and the merge target, all use
        ' this schema, with the four counts typed as Integer.
        Dim dt As New DataTable("ShiftAuditCounts")
        dt.Columns.Add("SourceKind", GetType(String))
        dt.Columns.Add("DocumentTypeName", GetType(String))
        dt.Columns.Add("SheetName", GetType(String))
        dt.Columns.Add("ApprovedCount", GetType(Integer))
        dt.Columns.Add("PendingCount", GetType(Integer))
        dt.Columns.Add("DeletedCount", GetType(Integer))
        dt.Columns.Add("TotalCount", GetType(Integer))
        Return dt
    End Function

    ''' <summary>
    ''' Rows with the same trimmed kind, type and sheet are merged by summing each count column
    ''' separately. For example, approved 4 and pending 1 from one shift, plus approved 2 and
    ''' deleted 3 from another, give 6, 1, 3 and total 10. Groups appear in the order their keys
    ''' first occur in the source.
    ''' </summary>
    Private Function AggregateShiftAuditCountsData(ByVal source As DataTable) As DataTable
        Dim result As DataTable = CreateShiftAuditCountsTable()
        ' A Nothing or empty source yields the empty schema table rather than Nothing.
        If source Is Nothing OrElse source.Rows.Count = 0 Then Return result

        ' Keys are trimmed, and Convert.ToString turns DBNull into "". So NULL and blank names
        ' from different shifts fall into one group.
        For Each group In source.AsEnumerable() _
            .GroupBy(Function(r) New With {
                Key .SourceKind = Convert.ToString(r("SourceKind")).Trim(),
                Key .DocumentTypeName = Convert.ToString(r("DocumentTypeName")).Trim(),
                Key .SheetName = Convert.ToString(r("SheetName")).Trim()
            }).ToList()

            ' The trimmed key values, not the raw source text, are written to the merged row.
            Dim row As DataRow = result.NewRow()
            row("SourceKind") = group.Key.SourceKind
            row("DocumentTypeName") = group.Key.DocumentTypeName
            row("SheetName") = group.Key.SheetName
            ' Counts are summed as Integer. A total above Integer.MaxValue throws
            ' OverflowException.
            row("ApprovedCount") = group.Sum(Function(r) CInt(OBJ.ToDec(r("ApprovedCount"), Nothing)))
            row("PendingCount") = group.Sum(Function(r) CInt(OBJ.ToDec(r("PendingCount"), Nothing)))
            row("DeletedCount") = group.Sum(Function(r) CInt(OBJ.ToDec(r("DeletedCount"), Nothing)))
            ' TotalCount is summed from the source column, not recomputed from the other three
            ' counts.
            row("TotalCount") = group.Sum(Function(r) CInt(OBJ.ToDec(r("TotalCount"), Nothing)))
            result.Rows.Add(row)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Each audit row adds up to two summary rows, one per non-zero status. For example, pending 2
    ''' and deleted 1 give a pending row with counts 2, 0, 2 and a deleted row with 0, 1, 1.
    ''' DocumentCount and the amount columns of the added rows are left DBNull.
    ''' </summary>
    Private Sub AppendAuditCountsToSummary(ByVal summary As DataTable, ByVal audit As DataTable)
        ' With no summary table nothing is added, not even the columns.
        If summary Is Nothing Then Return

        ' Columns are added even when there are no audit rows, so the summary always has the same
        ' schema.
        EnsureSummaryAuditColumns(summary)

        If audit Is Nothing OrElse audit.Rows.Count = 0 Then Return

        ' Rows follow the audit table's order. For each audit row, its pending row is added before
        ' its deleted row.
        For Each auditRow As DataRow In audit.Rows
            ' The Decimal is narrowed to Integer on assignment.
            Dim pendingCount As Integer = OBJ.ToDec(auditRow("PendingCount"), Nothing)
            Dim deletedCount As Integer = OBJ.ToDec(auditRow("DeletedCount"), Nothing)

            ' Approved counts are not added here. Only pending and deleted rows are appended to
            ' the summary.
            If pendingCount = 0 AndAlso deletedCount = 0 Then Continue For

            Dim documentTypeName As String = Convert.ToString(auditRow("DocumentTypeName")).Trim()
            ' The label falls back from type name to sheet name to source kind, so a row never
            ' carries an empty label while any of them is set.
            If documentTypeName = "" Then documentTypeName = Convert.ToString(auditRow("SheetName")).Trim()
            If documentTypeName = "" Then documentTypeName = Convert.ToString(auditRow("SourceKind")).Trim()

            If pendingCount <> 0 Then
                Dim pendingRow As DataRow = summary.NewRow()
                pendingRow("SummaryKind") = "ملخص الحركات المعلقة"
                pendingRow("DocumentTypeName") = documentTypeName
                ' SheetName keeps the sheet even when the sheet was also used as the label, so
                ' both columns can hold the same text.
                pendingRow("SheetName") = Convert.ToString(auditRow("SheetName")).Trim()
                ' Each appended row carries a single status. AuditTotalCount equals that one
                ' count, and DocumentCount stays DBNull.
                SetSummaryAuditCounts(pendingRow, pendingCount, 0, pendingCount)
                summary.Rows.Add(pendingRow)
            End If

            If deletedCount <> 0 Then
                Dim deletedRow As DataRow = summary.NewRow()
                deletedRow("SummaryKind") = "ملخص الحركات المحذوفة"
                deletedRow("DocumentTypeName") = documentTypeName
                deletedRow("SheetName") = Convert.ToString(auditRow("SheetName")).Trim()
                SetSummaryAuditCounts(deletedRow, 0, deletedCount, deletedCount)
                summary.Rows.Add(deletedRow)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only missing columns are added; an existing column keeps its type and data. This must run
    ''' before SetSummaryAuditCounts, because assigning to a missing column through the DataRow
    ''' indexer throws ArgumentException.
    ''' </summary>
    Private Sub EnsureSummaryAuditColumns(ByVal summary As DataTable)
        If Not summary.Columns.Contains("SummaryKind") Then summary.Columns.Add("SummaryKind", GetType(String))
        If Not summary.Columns.Contains("DocumentTypeName") Then summary.Columns.Add("DocumentTypeName", GetType(String))
        If Not summary.Columns.Contains("SheetName") Then summary.Columns.Add("SheetName", GetType(String))
        If Not summary.Columns.Contains("DocumentCount") Then summary.Columns.Add("DocumentCount", GetType(Integer))
        If Not summary.Columns.Contains("PendingCount") Then summary.Columns.Add("PendingCount", GetType(Integer))
        If Not summary.Columns.Contains("DeletedCount") Then summary.Columns.Add("DeletedCount", GetType(Integer))
        If Not summary.Columns.Contains("AuditTotalCount") Then summary.Columns.Add("AuditTotalCount", GetType(Integer))
    End Sub

    ''' <summary>
    ''' Writes the three audit count columns as given, with no check that the total matches the
    ''' other two.
    ''' </summary>
    Private Sub SetSummaryAuditCounts(ByVal row As DataRow, ByVal pendingCount As Integer, ByVal deletedCount As Integer, ByVal totalCount As Integer)
        row("PendingCount") = pendingCount
        row("DeletedCount") = deletedCount
        row("AuditTotalCount") = totalCount
    End Sub

    ''' <summary>
    ''' These three filters do not overlap and follow the StatusNo precedence. Any mode other than
    ''' Deleted or Pending gives the approved filter. aliasName is inserted into the SQL text as
    ''' given.
    ''' </summary>
    Private Function GetAuditWhereClause(ByVal aliasName As String, ByVal mode As ShiftAuditViewMode) As String
        Select Case mode
            Case ShiftAuditViewMode.Deleted
                Return "ISNULL(" & aliasName & ".Del,0)=1"
            Case ShiftAuditViewMode.Pending
                Return "ISNULL(" & aliasName & ".Del,0)<>1 AND ISNULL(" & aliasName & ".DocumentWait,0)=1"
            Case Else
                ' NULL flags count as 0, so a row with both flags NULL falls under this approved
                ' filter.
                Return "ISNULL(" & aliasName & ".Del,0)<>1 AND ISNULL(" & aliasName & ".DocumentWait,0)<>1"
        End Select
    End Function

End Class
