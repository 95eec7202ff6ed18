' Builds the close-totals and invoice breakdown data for the shift analysis form, either for the
' selected shift or combined across ActiveShiftIDs when IsMultiShiftScope() is true. Close totals
' are summed field by field from one service call per shift. The two breakdown loaders handle
' multi-shift scope differently: they hand themselves to GetScopedData, which runs them once per
' shift while LoadingScopedSingleShift is set, tags and merges the rows, and restores the form's
' shift fields. The merged rows are then regrouped by their text keys, with amounts summed.
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Close Totals"

    ''' <summary>
    ''' In multi-shift scope each amount is the sum over ActiveShiftIDs, so an empty list returns a
    ''' new ShiftCloseTotals with nothing added. Difference fields are summed as well, not
    ''' recomputed. CardKhazenaID and CardKhazenaName are only copied in the single-shift branch.
    ''' </summary>
    Private Function BuildShiftCloseTotalsData() As ShiftCloseTotals
        Dim Target As New ShiftCloseTotals()

        If IsMultiShiftScope() Then
            ' One GetShiftCloseTotals call per shift. For example, two shifts with OpeningCash 100
            ' and 250 give 350, and DifferenceBeforeSettlement values of -5 and 3 give -2.
            For Each tmpShiftID As Long In ActiveShiftIDs
                Dim tmpTotals As SilaShiftCashTotals = SilaShiftService.GetShiftCloseTotals(tmpShiftID)
                Target.OpeningCash += tmpTotals.OpeningCash
                Target.OpeningBank += tmpTotals.OpeningBank
                Target.OperatingDebit += tmpTotals.OperatingDebit
                Target.OperatingCredit += tmpTotals.OperatingCredit
                Target.CashOperatingDebit += tmpTotals.CashOperatingDebit
                Target.CashOperatingCredit += tmpTotals.CashOperatingCredit
                Target.BankOperatingDebit += tmpTotals.BankOperatingDebit
                Target.BankOperatingCredit += tmpTotals.BankOperatingCredit
                Target.SettlementDelivered += tmpTotals.SettlementDelivered
                Target.SettlementReceived += tmpTotals.SettlementReceived
                Target.SettlementRemaining += tmpTotals.SettlementRemaining
                Target.ExpectedBeforeSettlement += tmpTotals.ExpectedBeforeSettlement
                Target.ExpectedAfterSettlement += tmpTotals.ExpectedAfterSettlement
                Target.ActualBeforeSettlement += tmpTotals.ActualBeforeSettlement
                Target.ActualAfterSettlement += tmpTotals.ActualAfterSettlement
                Target.DifferenceBeforeSettlement += tmpTotals.DifferenceBeforeSettlement
                Target.DifferenceAfterSettlement += tmpTotals.DifferenceAfterSettlement
                Target.FatoraTotal += tmpTotals.FatoraTotal
                Target.FatoraCash += tmpTotals.FatoraCash
                Target.FatoraBank += tmpTotals.FatoraBank
                Target.FatoraDeferred += tmpTotals.FatoraDeferred
                Target.ReceiptInTotal += tmpTotals.ReceiptInTotal
                Target.ReceiptOutTotal += tmpTotals.ReceiptOutTotal
                Target.ReceiptSettlementTotal += tmpTotals.ReceiptSettlementTotal
                Target.AjezAmount += tmpTotals.AjezAmount
                Target.FaiedAmount += tmpTotals.FaiedAmount
                Target.CashAjezAmount += tmpTotals.CashAjezAmount
                Target.CashFaiedAmount += tmpTotals.CashFaiedAmount
                Target.BankAjezAmount += tmpTotals.BankAjezAmount
                Target.BankFaiedAmount += tmpTotals.BankFaiedAmount
                Target.CashExpectedBeforeSettlement += tmpTotals.CashExpectedBeforeSettlement
                Target.CashActualBeforeSettlement += tmpTotals.CashActualBeforeSettlement
                Target.CashRemainingAfterSettlement += tmpTotals.CashRemainingAfterSettlement
                Target.CashDifferenceBeforeSettlement += tmpTotals.CashDifferenceBeforeSettlement
                Target.BankExpectedBeforeSettlement += tmpTotals.BankExpectedBeforeSettlement
                Target.BankActualBeforeSettlement += tmpTotals.BankActualBeforeSettlement
                Target.BankRemainingAfterSettlement += tmpTotals.BankRemainingAfterSettlement
                Target.BankDifferenceBeforeSettlement += tmpTotals.BankDifferenceBeforeSettlement
            Next

            Return Target
        End If

        ' Single shift: a straight copy of SelectedShiftID's totals, including the card account id
        ' and name that the summed branch leaves unset.
        Dim Totals As SilaShiftCashTotals = SilaShiftService.GetShiftCloseTotals(SelectedShiftID)
        Target.OpeningCash = Totals.OpeningCash
        Target.OpeningBank = Totals.OpeningBank
        Target.OperatingDebit = Totals.OperatingDebit
        Target.OperatingCredit = Totals.OperatingCredit
        Target.CashOperatingDebit = Totals.CashOperatingDebit
        Target.CashOperatingCredit = Totals.CashOperatingCredit
        Target.BankOperatingDebit = Totals.BankOperatingDebit
        Target.BankOperatingCredit = Totals.BankOperatingCredit
        Target.SettlementDelivered = Totals.SettlementDelivered
        Target.SettlementReceived = Totals.SettlementReceived
        Target.SettlementRemaining = Totals.SettlementRemaining
        Target.ExpectedBeforeSettlement = Totals.ExpectedBeforeSettlement
        Target.ExpectedAfterSettlement = Totals.ExpectedAfterSettlement
        Target.ActualBeforeSettlement = Totals.ActualBeforeSettlement
        Target.ActualAfterSettlement = Totals.ActualAfterSettlement
        Target.DifferenceBeforeSettlement = Totals.DifferenceBeforeSettlement
        Target.DifferenceAfterSettlement = Totals.DifferenceAfterSettlement
        Target.FatoraTotal = Totals.FatoraTotal
        Target.FatoraCash = Totals.FatoraCash
        Target.FatoraBank = Totals.FatoraBank
        Target.FatoraDeferred = Totals.FatoraDeferred
        Target.ReceiptInTotal = Totals.ReceiptInTotal
        Target.ReceiptOutTotal = Totals.ReceiptOutTotal
        Target.ReceiptSettlementTotal = Totals.ReceiptSettlementTotal
        Target.AjezAmount = Totals.AjezAmount
        Target.FaiedAmount = Totals.FaiedAmount
        Target.CashAjezAmount = Totals.CashAjezAmount
        Target.CashFaiedAmount = Totals.CashFaiedAmount
        Target.BankAjezAmount = Totals.BankAjezAmount
        Target.BankFaiedAmount = Totals.BankFaiedAmount
        Target.CardKhazenaID = Totals.CardKhazenaID
        Target.CardKhazenaName = Totals.CardKhazenaName
        Target.CashExpectedBeforeSettlement = Totals.CashExpectedBeforeSettlement
        Target.CashActualBeforeSettlement = Totals.CashActualBeforeSettlement
        Target.CashRemainingAfterSettlement = Totals.CashRemainingAfterSettlement
        Target.CashDifferenceBeforeSettlement = Totals.CashDifferenceBeforeSettlement
        Target.BankExpectedBeforeSettlement = Totals.BankExpectedBeforeSettlement
        Target.BankActualBeforeSettlement = Totals.BankActualBeforeSettlement
        Target.BankRemainingAfterSettlement = Totals.BankRemainingAfterSettlement
        Target.BankDifferenceBeforeSettlement = Totals.BankDifferenceBeforeSettlement

        Return Target
    End Function

    ''' <summary>
    ''' Any exception from the service is turned into 0, so callers see a failed lookup the same as
    ''' a shift with no card account.
    ''' </summary>
    Private Function GetShiftCardKhazenaID() As Long
        Try
            Return SilaShiftService.GetShiftCardKhazenaID(SelectedShiftID)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's TreeNum and TreeName joined by a hyphen, trimmed. A zero id or any
    ''' exception gives an empty string.
    ''' </summary>
    Private Function GetTreeDisplayName(ByVal treeID As Long) As String
        Try
            ' A zero id skips the query entirely.
            If OBJ.ToDec(treeID) = 0 Then Return ""
            Return Convert.ToString(OBJ.GetValue("SELECT TreeNum + '-' + TreeName AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(treeID), "TreeName")).Trim()
        Catch
            Return ""
        End Try
    End Function

#End Region

#Region "Scoped Data Helpers"

    ''' <summary>
    ''' Runs a loader that reads the form's single-shift fields once for every active shift and
    ''' merges the results. The loader is called directly when not in multi-shift scope, or when
    ''' LoadingScopedSingleShift is already set. That second case is what lets a loader call
    ''' GetScopedData on itself without looping.
    ''' </summary>
    Private Function GetScopedData(ByVal loader As Func(Of DataTable)) As DataTable
        If Not IsMultiShiftScope() OrElse LoadingScopedSingleShift Then Return loader()

        Dim Aggregated As DataTable = Nothing
        ' The shift fields the per-shift loop may change are saved here so the form ends up on the
        ' same shift it started on.
        Dim savedShiftID As Long = SelectedShiftID
        Dim savedShiftRow As DataRow = CurrentShiftRow
        Dim savedKhazenaID As Long = CurrentKhazenaID
        Dim savedCardKhazenaID As Long = CurrentCardKhazenaID
        Dim savedCardKhazenaName As String = CurrentCardKhazenaName

        ' Set before the loop so that loaders which route back through GetScopedData take their
        ' single-shift path for each shift.
        LoadingScopedSingleShift = True
        Try
            For Each scopeShiftID As Long In ActiveShiftIDs
                ' Shifts for which SetSingleShiftContext returns False contribute nothing.
                If Not SetSingleShiftContext(scopeShiftID) Then Continue For

                Dim dt As DataTable = loader()
                ' Null or empty results are skipped, so the schema is taken from the first shift
                ' that actually returned rows.
                If dt Is Nothing OrElse dt.Rows.Count = 0 Then Continue For

                ' Rows are tagged while this shift's context is still current, before the merge
                ' loses track of which shift they came from.
                AddShiftScopeColumns(dt, scopeShiftID)

                If Aggregated Is Nothing Then
                    ' The clone copies only the schema. Merge with MissingSchemaAction.Add then
                    ' appends any extra columns a later shift's table brings.
                    Aggregated = dt.Clone()
                End If

                Aggregated.Merge(dt, True, MissingSchemaAction.Add)
            Next
        Finally
            ' Runs even if a loader throws, so the guard flag is cleared and the saved shift
            ' fields are put back in every case.
            LoadingScopedSingleShift = False
            SelectedShiftID = savedShiftID
            CurrentShiftRow = savedShiftRow
            CurrentKhazenaID = savedKhazenaID
            CurrentCardKhazenaID = savedCardKhazenaID
            CurrentCardKhazenaName = savedCardKhazenaName
        End Try

        ' When no shift produced rows, an empty table with no columns is returned instead of
        ' Nothing.
        If Aggregated Is Nothing Then Return New DataTable()
        Return Aggregated
    End Function

    ''' <summary>
    ''' Adds ShiftNo, ShiftUserName and ShiftKhazenaName if missing, and fills blank values from
    ''' CurrentShiftRow. Because it reads the form's current row, it has to run while the context
    ''' for shiftIDValue is active.
    ''' </summary>
    Private Sub AddShiftScopeColumns(ByVal dt As DataTable, ByVal shiftIDValue As Long)
        If dt Is Nothing Then Exit Sub

        If Not dt.Columns.Contains("ShiftNo") Then dt.Columns.Add("ShiftNo", GetType(String))
        If Not dt.Columns.Contains("ShiftUserName") Then dt.Columns.Add("ShiftUserName", GetType(String))
        If Not dt.Columns.Contains("ShiftKhazenaName") Then dt.Columns.Add("ShiftKhazenaName", GetType(String))

        ' The shift id is the fallback number. Shift 42 with no ShiftNo column, or a blank
        ' ShiftNo, is tagged "42".
        Dim baseNo As String = shiftIDValue.ToString()
        Dim baseUser As String = ""
        Dim baseKhazena As String = ""
        If CurrentShiftRow IsNot Nothing Then
            If CurrentShiftRow.Table.Columns.Contains("ShiftNo") Then
                Dim shiftNoText As String = Convert.ToString(CurrentShiftRow("ShiftNo")).Trim()
                If shiftNoText <> "" Then baseNo = shiftNoText
            End If
            If CurrentShiftRow.Table.Columns.Contains("UserName") Then
                baseUser = Convert.ToString(CurrentShiftRow("UserName")).Trim()
            End If
            If CurrentShiftRow.Table.Columns.Contains("KhazenaName") Then
                baseKhazena = Convert.ToString(CurrentShiftRow("KhazenaName")).Trim()
            End If
        End If

        ' Only blank cells are filled, so values the loader already returned in these columns are
        ' kept.
        For Each row As DataRow In dt.Rows
            If Convert.ToString(row("ShiftNo")).Trim() = "" Then row("ShiftNo") = baseNo
            If Convert.ToString(row("ShiftUserName")).Trim() = "" Then row("ShiftUserName") = baseUser
            If Convert.ToString(row("ShiftKhazenaName")).Trim() = "" Then row("ShiftKhazenaName") = baseKhazena
        Next
    End Sub

    ''' <summary>
    ''' In multi-shift scope this passes itself to GetScopedData. Each inner call sees
    ''' LoadingScopedSingleShift set and runs the SQL below for one shift. The merged result is then
    ''' regrouped, because the same document type and sheet appear once per shift.
    ''' </summary>
    Private Function GetFatoraBreakdownData() As DataTable
        If IsMultiShiftScope() AndAlso Not LoadingScopedSingleShift Then
            Return AggregateFatoraBreakdownData(GetScopedData(Function() GetFatoraBreakdownData()))
        End If

        ' Sums invoice amounts per document type and sheet for the selected shift. Rows with Del=1
        ' or DocumentWait=1 are excluded, and a null ShiftID is treated as 0. The inner join on
        ' TblSheet drops invoices with no matching sheet. The document type name falls back to the
        ' sheet name when the left join finds no type row.
        Dim sql = "
SELECT ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
       ISNULL(s.SheetName, N'بدون دفتر') AS SheetName,
       SUM(ISNULL(a.FatoraAlsafy,0)) AS FatoraTotal,
       SUM(ISNULL(a.FatoraAlmadfo,0)) AS FatoraCash,
       SUM(ISNULL(a.FatoraAlmadfoCard,0)) AS FatoraBank,
       SUM(ISNULL(a.FatoraAlbaqy,0)) AS FatoraDeferred
FROM TblFatora a
JOIN TblSheet s ON a.DocumentType=s.SheetID
LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
WHERE a.Del<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.ShiftID,0)=" & OBJ.ToDec(SelectedShiftID) & "
GROUP BY ISNULL(dt.DocumentTypeName, s.SheetName), ISNULL(s.SheetName, N'بدون دفتر')
ORDER BY ISNULL(dt.DocumentTypeName, s.SheetName), ISNULL(s.SheetName, N'بدون دفتر')"

        Return OBJ.GetDataTable(sql)
    End Function
    ''' <summary>
    ''' Regroups the merged per-shift rows by trimmed DocumentTypeName and SheetName and sums the
    ''' four amounts. Shift tag columns are not carried over. Each source row is matched by a linear
    ''' search of the grouped rows. For example, (Sales, Main, 100, 60, 40, 0) plus (Sales, Main,
    ''' 50, 50, 0, 0) becomes (Sales, Main, 150, 110, 40, 0).
    ''' </summary>
    Private Function AggregateFatoraBreakdownData(ByVal source As DataTable) As DataTable
        ' A null table, or the column-less empty table GetScopedData can return, is passed through
        ' unchanged.
        If source Is Nothing OrElse source.Rows.Count = 0 Then Return source
        Dim grouped As New DataTable("FatoraBreakdown")

        grouped.Columns.Add("DocumentTypeName", GetType(String))
        grouped.Columns.Add("SheetName", GetType(String))
        grouped.Columns.Add("FatoraTotal", GetType(Decimal))
        grouped.Columns.Add("FatoraCash", GetType(Decimal))
        grouped.Columns.Add("FatoraBank", GetType(Decimal))
        grouped.Columns.Add("FatoraDeferred", GetType(Decimal))

        For Each row As DataRow In source.Rows
            Dim documentTypeName As String = Convert.ToString(row("DocumentTypeName")).Trim()
            Dim sheetName As String = Convert.ToString(row("SheetName")).Trim()
            Dim target As DataRow = grouped.AsEnumerable().FirstOrDefault(Function(x) Convert.ToString(x("DocumentTypeName")).Trim() = documentTypeName AndAlso Convert.ToString(x("SheetName")).Trim() = sheetName)

            If target Is Nothing Then
                target = grouped.NewRow()
                target("DocumentTypeName") = documentTypeName
                target("SheetName") = sheetName
                target("FatoraTotal") = 0D
                target("FatoraCash") = 0D
                target("FatoraBank") = 0D
                target("FatoraDeferred") = 0D
                grouped.Rows.Add(target)
            End If

            target("FatoraTotal") = OBJ.ToDec(target("FatoraTotal")) + OBJ.ToDec(row("FatoraTotal"))
            target("FatoraCash") = OBJ.ToDec(target("FatoraCash")) + OBJ.ToDec(row("FatoraCash"))
            target("FatoraBank") = OBJ.ToDec(target("FatoraBank")) + OBJ.ToDec(row("FatoraBank"))
            target("FatoraDeferred") = OBJ.ToDec(target("FatoraDeferred")) + OBJ.ToDec(row("FatoraDeferred"))
        Next

        Return grouped
    End Function

    ''' <summary>
    ''' Uses the same self-call through GetScopedData as GetFatoraBreakdownData in multi-shift
    ''' scope. In single-shift scope it lists amounts per document type, sheet, payment kind and
    ''' account for the selected shift.
    ''' </summary>
    Private Function GetThermalFatoraBreakdownData() As DataTable
        If IsMultiShiftScope() AndAlso Not LoadingScopedSingleShift Then
            Return AggregateThermalFatoraBreakdownData(GetScopedData(Function() GetThermalFatoraBreakdownData()))
        End If

        ' Both ids pass through OBJ.ToDec before being concatenated into the SQL text.
        Dim shiftIDValue As Object = OBJ.ToDec(SelectedShiftID)
        Dim cashTreeID As Object = OBJ.ToDec(CurrentKhazenaID)

        ' Three UNION ALL branches, one per payment kind, each keeping only invoices whose amount
        ' for that kind is nonzero. Cash rows all use the form's current cash account, bank rows
        ' use each invoice's TreeID_Card, and deferred rows use each invoice's TreeID. Each branch
        ' has its own fallback label when the account is not found. The CASE orders the kinds
        ' cash, bank, then deferred within each sheet.
        Dim sql = "
SELECT DocumentTypeName,
       SheetName,
       PayKind,
       AccountName,
       SUM(Amount) AS Amount
FROM (
    SELECT ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName,
           N'نقدي' AS PayKind,
           ISNULL((SELECT TreeNum + N'-' + TreeName FROM TblTree WHERE TreeID=" & cashTreeID & "), N'خزينة غير محددة') AS AccountName,
           ISNULL(a.FatoraAlmadfo,0) AS Amount
    FROM TblFatora a
    JOIN TblSheet s ON a.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    WHERE a.Del<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.ShiftID,0)=" & shiftIDValue & " AND ISNULL(a.FatoraAlmadfo,0)<>0

    UNION ALL

    SELECT ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName,
           N'مصرف' AS PayKind,
           ISNULL((SELECT TreeNum + N'-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Card), N'مصرف غير محدد') AS AccountName,
           ISNULL(a.FatoraAlmadfoCard,0) AS Amount
    FROM TblFatora a
    JOIN TblSheet s ON a.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    WHERE a.Del<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.ShiftID,0)=" & shiftIDValue & " AND ISNULL(a.FatoraAlmadfoCard,0)<>0

    UNION ALL

    SELECT ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName,
           N'آجل' AS PayKind,
           ISNULL((SELECT TreeNum + N'-' + TreeName FROM TblTree WHERE TreeID=a.TreeID), N'حساب غير محدد') AS AccountName,
           ISNULL(a.FatoraAlbaqy,0) AS Amount
    FROM TblFatora a
    JOIN TblSheet s ON a.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    WHERE a.Del<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.ShiftID,0)=" & shiftIDValue & " AND ISNULL(a.FatoraAlbaqy,0)<>0
) x
GROUP BY DocumentTypeName, SheetName, PayKind, AccountName
ORDER BY DocumentTypeName, SheetName,
         CASE PayKind WHEN N'نقدي' THEN 1 WHEN N'مصرف' THEN 2 ELSE 3 END,
         AccountName"

        Return OBJ.GetDataTable(sql)
    End Function
    ''' <summary>
    ''' Regroups the merged thermal rows on all four trimmed text columns and sums Amount. Rows stay
    ''' in order of first appearance rather than the SQL ordering. Each shift's cash rows name that
    ''' shift's own cash account, so shifts with different accounts keep separate cash rows.
    ''' </summary>
    Private Function AggregateThermalFatoraBreakdownData(ByVal source As DataTable) As DataTable
        ' Null or empty input is returned as is, like AggregateFatoraBreakdownData.
        If source Is Nothing OrElse source.Rows.Count = 0 Then Return source
        Dim grouped As New DataTable("ThermalFatoraBreakdown")

        grouped.Columns.Add("DocumentTypeName", GetType(String))
        grouped.Columns.Add("SheetName", GetType(String))
        grouped.Columns.Add("PayKind", GetType(String))
        grouped.Columns.Add("AccountName", GetType(String))
        grouped.Columns.Add("Amount", GetType(Decimal))

        For Each row As DataRow In source.Rows
            Dim documentTypeName As String = Convert.ToString(row("DocumentTypeName")).Trim()
            Dim sheetName As String = Convert.ToString(row("SheetName")).Trim()
            Dim payKind As String = Convert.ToString(row("PayKind")).Trim()
            Dim accountName As String = Convert.ToString(row("AccountName")).Trim()
            Dim target As DataRow = grouped.AsEnumerable().FirstOrDefault(Function(x) Convert.ToString(x("DocumentTypeName")).Trim() = documentTypeName AndAlso Convert.ToString(x("SheetName")).Trim() = sheetName AndAlso Convert.ToString(x("PayKind")).Trim() = payKind AndAlso Convert.ToString(x("AccountName")).Trim() = accountName)

            If target Is Nothing Then
                target = grouped.NewRow()
                target("DocumentTypeName") = documentTypeName
                target("SheetName") = sheetName
                target("PayKind") = payKind
                target("AccountName") = accountName
                target("Amount") = 0D
                grouped.Rows.Add(target)
            End If

            ' Amounts are summed through OBJ.ToDec, so a row whose key was already seen just adds
            ' to the existing total.
            target("Amount") = OBJ.ToDec(target("Amount")) + OBJ.ToDec(row("Amount"))
        Next

        Return grouped
    End Function

#End Region

End Class
