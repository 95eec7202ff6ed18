' Builds the row tables behind two shift-close printouts: grouped hospital-close sections with
' header, data and total rows, and an 80*80 thermal summary of label/value rows. PrintThermal
' drives the thermal path. It captures the number format into _shiftNumberOutput, has
' BuildThermalCloseSummaryData fill a three-column table section by section, then builds, previews
' and logs the report. Every amount text, through Money or direct VelratoNumberOutputOnly.Text
' calls, reads _shiftNumberOutput, so that field must be set before any table is built. Section
' headers, separators and plain rows all go through AddThermalRow, so the table's row order is the
' printed order.
Imports DevExpress.XtraCharts
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraScheduler.Reporting
Imports EloamDllDemo
Imports ZaldaTor.Core
Imports TelvaBex.FrmQuickReportBuilder
Imports System.Data
Imports System.Drawing.Text
Imports System.Web.UI

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Writes one header row, then one data row per distinct key, then a total row. GroupBy keeps
    ''' keys in order of first appearance: keys A, B, A give data rows A (count 2) and B (count 1),
    ''' and a total count of 3. Totals are summed over all rows rather than over the groups. With no
    ''' rows, only the header and a total of count 0 and zero sums are written. withPayment picks
    ''' the seven-column layout (adds cash, card and discount) or the four-column layout.
    ''' </summary>
    Private Sub AddHospitalGroupSection(dt As DataTable,
                                    section As String,
                                    keyCaption As String,
                                    rows As List(Of DataRow),
                                    keySelector As Func(Of DataRow, String),
                                    withPayment As Boolean)

        ' The header, data and total arrays must keep the same length in each branch, because
        ' AddHospitalCloseRow stores each array's length as that row's ColumnCount.
        If withPayment Then
            AddHospitalCloseRow(dt, section, "Header", New String() {keyCaption, "العدد", "الصافي", "نقدي", "بطاقة", "الخصم", "المدفوع"})
        Else
            AddHospitalCloseRow(dt, section, "Header", New String() {keyCaption, "العدد", "الصافي", "المدفوع"})
        End If

        For Each g In rows.GroupBy(keySelector)

            If withPayment Then
                AddHospitalCloseRow(dt, section, "Data",
            New String() {
                g.Key,
                g.Count().ToString(),
                Money(g.Sum(Function(r) Amount(r, "Alsafy"))),
                Money(g.Sum(Function(r) Amount(r, "CashAmount"))),
                Money(g.Sum(Function(r) Amount(r, "CardAmount"))),
                Money(g.Sum(Function(r) Amount(r, "Alkhasm"))),
                Money(g.Sum(Function(r) Amount(r, "Almadfo")))
            })
            Else
                AddHospitalCloseRow(dt, section, "Data",
            New String() {
                g.Key,
                g.Count().ToString(),
                Money(g.Sum(Function(r) Amount(r, "Alsafy"))),
                Money(g.Sum(Function(r) Amount(r, "Almadfo")))
            })
            End If
        Next

        If withPayment Then
            AddHospitalCloseRow(dt, section, "Total",
        New String() {
            "الإجمالي",
            rows.Count.ToString(),
            Money(rows.Sum(Function(r) Amount(r, "Alsafy"))),
            Money(rows.Sum(Function(r) Amount(r, "CashAmount"))),
            Money(rows.Sum(Function(r) Amount(r, "CardAmount"))),
            Money(rows.Sum(Function(r) Amount(r, "Alkhasm"))),
            Money(rows.Sum(Function(r) Amount(r, "Almadfo")))
        })
        Else
            AddHospitalCloseRow(dt, section, "Total",
        New String() {
            "الإجمالي",
            rows.Count.ToString(),
            Money(rows.Sum(Function(r) Amount(r, "Alsafy"))),
            Money(rows.Sum(Function(r) Amount(r, "Almadfo")))
        })
        End If
    End Sub


    ''' <summary>
    ''' Relies on AddDesignedReportRow appending exactly one row at the end of dt, since ColumnCount
    ''' is then written to the last row. dt must already have a ColumnCount column.
    ''' </summary>
    Private Sub AddHospitalCloseRow(dt As DataTable,
                                section As String,
                                rowKind As String,
                                values As String())

        AddDesignedReportRow(dt, section, rowKind, values.ToList())
        dt.Rows(dt.Rows.Count - 1)("ColumnCount") = values.Length
    End Sub


    ''' <summary>
    ''' Returns "" for a missing row, a column the table lacks, or a DBNull value; otherwise returns
    ''' the value's text with surrounding spaces trimmed.
    ''' </summary>
    Private Function CellText(row As DataRow, column As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return ""
        Return Convert.ToString(row(column)).Trim

    End Function


    ''' <summary>
    ''' A missing row or absent column counts as 0, so sums over rows from tables without, for
    ''' example, CashAmount still succeed. Any other value, including DBNull, is left to OBJ.ToDec.
    ''' </summary>
    Private Function Amount(row As DataRow, column As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(column) Then Return 0D
        Return OBJ.ToDec(row(column))
    End Function

    ''' <summary>
    ''' Passes the raw value, plus its decimal form formatted with "n3", to
    ''' VelratoNumberOutputOnly.Text under the captured _shiftNumberOutput.
    ''' </summary>
    Private Function Money(value As Object) As String
        Return VelratoNumberOutputOnly.Text(_shiftNumberOutput,
                                         VelratoNumberKind.Amount,
                                         value,
                                         Convert.ToString(OBJ.ToDec(value, "n3")))
    End Function

    ''' <summary>
    ''' The capture must come first: every amount row built below is formatted through
    ''' _shiftNumberOutput.
    ''' </summary>
    Private Sub PrintThermal(scope As ShiftPrintScope)
        _shiftNumberOutput = VelratoNumberFormat.Capture(OBJ.SQLconn.ConnectionString)

        Dim rptTitle As String = "قفل وردية"
        Dim dt As DataTable = BuildThermalCloseSummaryData(scope)

        ' An empty or missing table ends here, so no report is shown and no history entry is
        ' written.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return
        End If

        Dim rpt = BuildThermalReport(rptTitle, dt)
        rpt.CreateDocument()
        ShowPrintPreview(rpt, rptTitle & " - 80*80")
        ' The history entry is recorded only after the preview call returns, and includes the
        ' shift number and the current time.
        SetUserHistory(0, GetHistoryShiftID(), "طباعة تقرير", "طباعة [ " & rptTitle & " - 80*80 ] وردية رقم [ " & TxtShiftNo.Text & " ] عند الساعة: " & Now)
    End Sub

    ''' <summary>
    ''' Sections are appended in print order: shift data, cash box, optional bank, account closes,
    ''' receipts, invoices. HasPrintableBank is read once from totals. It gates both the bank-name
    ''' row and the whole bank section. The bank-name row also needs non-empty bank text.
    ''' </summary>
    Private Function BuildThermalCloseSummaryData(scope As ShiftPrintScope) As DataTable
        Dim totals = BuildShiftCloseTotalsData()
        Dim dt As DataTable = CreateThermalTable()
        Dim khazenaText As String = GetPrintableKhazenaText()
        Dim bankText As String = GetPrintableBankText(False)
        Dim hasBank As Boolean = HasPrintableBank(totals)

        AddThermalSectionHeader(dt, "بيانات الوردية")
        AddThermalRow(dt, "رقم الوردية", TxtShiftNo.Text)
        AddThermalRow(dt, "المستخدم", TxtUser.Text)
        AddThermalRow(dt, "الخزينة", khazenaText)
        If hasBank AndAlso bankText <> "" Then AddThermalRow(dt, "المصرف", bankText)
        ' The shift count row appears only when several shifts are printed together.
        If IsMultiShiftScope() Then AddThermalRow(dt, "عدد الورديات", ActiveShiftIDs.Count.ToString())
        AddThermalRow(dt, "نوع التقرير", GetThermalScopeName(scope))
        AddThermalRow(dt, "فتح", TxtOpenDate.Text)
        AddThermalRow(dt, "إقفال", TxtCloseDate.Text)

        AddThermalSectionHeader(dt, "الخزينة")
        AddThermalRow(dt, "الرصيد السابق", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.OpeningCash, OBJ.ToDec(totals.OpeningCash, "n3")))
        AddThermalRow(dt, "وارد الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashOperatingDebit, OBJ.ToDec(totals.CashOperatingDebit, "n3")))
        AddThermalRow(dt, "صادر الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashOperatingCredit, OBJ.ToDec(totals.CashOperatingCredit, "n3")))
        AddThermalRow(dt, "دفتري الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashBookBalance, OBJ.ToDec(totals.CashBookBalance, "n3")))
        AddThermalRow(dt, "فعلي الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashActualBeforeSettlement, OBJ.ToDec(totals.CashActualBeforeSettlement, "n3")))
        AddThermalRow(dt, "باقي الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashRemainingAfterSettlement, OBJ.ToDec(totals.CashRemainingAfterSettlement, "n3")))
        AddThermalRow(dt, "مسلّم الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashActualBeforeSettlement, OBJ.ToDec(totals.CashActualBeforeSettlement, "n3")))
        AddThermalRow(dt, "عجز الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashAjezAmount, OBJ.ToDec(totals.CashAjezAmount, "n3")))
        AddThermalRow(dt, "زيادة الخزينة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashFaiedAmount, OBJ.ToDec(totals.CashFaiedAmount, "n3")))

        If hasBank Then
            AddThermalSectionHeader(dt, "المصرف / البطاقة")
            AddThermalRow(dt, "الرصيد السابق", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.OpeningBank, OBJ.ToDec(totals.OpeningBank, "n3")))
            AddThermalRow(dt, "وارد المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankOperatingDebit, OBJ.ToDec(totals.BankOperatingDebit, "n3")))
            AddThermalRow(dt, "صادر المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankOperatingCredit, OBJ.ToDec(totals.BankOperatingCredit, "n3")))
            AddThermalRow(dt, "دفتري المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankBookBalance, OBJ.ToDec(totals.BankBookBalance, "n3")))
            AddThermalRow(dt, "فعلي المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankActualBeforeSettlement, OBJ.ToDec(totals.BankActualBeforeSettlement, "n3")))
            AddThermalRow(dt, "باقي المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankRemainingAfterSettlement, OBJ.ToDec(totals.BankRemainingAfterSettlement, "n3")))
            AddThermalRow(dt, "مسلّم المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankActualBeforeSettlement, OBJ.ToDec(totals.BankActualBeforeSettlement, "n3")))
            AddThermalRow(dt, "عجز المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankAjezAmount, OBJ.ToDec(totals.BankAjezAmount, "n3")))
            AddThermalRow(dt, "زيادة المصرف", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankFaiedAmount, OBJ.ToDec(totals.BankFaiedAmount, "n3")))
        End If

        ' Adds its own section only when account close rows exist, so this point may add nothing.
        AddThermalAccountCloseRows(dt)

        AddThermalSectionHeader(dt, "الإيصالات")
        AddThermalRow(dt, "إيصالات قبض", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.ReceiptInTotal, OBJ.ToDec(totals.ReceiptInTotal, "n3")))
        AddThermalRow(dt, "إيصالات دفع", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.ReceiptOutTotal, OBJ.ToDec(totals.ReceiptOutTotal, "n3")))
        AddThermalRow(dt, "إيصالات تسوية", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.ReceiptSettlementTotal, OBJ.ToDec(totals.ReceiptSettlementTotal, "n3")))
        ' Audit counts follow the receipt totals inside the same receipts section, without a new
        ' header.
        AddThermalEsalAuditCountsRows(dt)

        AddThermalSectionHeader(dt, "الفواتير")
        AddThermalFatoraBreakdownRows(dt)
        AddThermalSoldItemRows(dt)

        Return dt
    End Function

    ''' <summary>
    ''' Any scope other than the two named ones, including future enum values, falls back to the
    ''' plain shift-close title.
    ''' </summary>
    Private Function GetThermalScopeName(scope As ShiftPrintScope) As String
        Select Case scope
            Case ShiftPrintScope.CurrentTab
                Return "ملخص التبويب"
            Case ShiftPrintScope.AllDetails
                Return "ملخص شامل"
            Case Else
                Return "قفل وردية"
        End Select
    End Function

    ''' <summary>
    ''' Merges account close rows from every active shift into one table, then writes a header and
    ''' book, actual, remaining and difference rows per account, followed by the net deficit or
    ''' surplus. An exception anywhere ends this section quietly, and rows already appended stay in
    ''' dt.
    ''' </summary>
    Private Sub AddThermalAccountCloseRows(dt As DataTable)
        Try
            Dim line As New DataTable()

            If ActiveShiftIDs IsNot Nothing Then
                For Each ShiftID As Long In ActiveShiftIDs
                    Dim shiftAccountRows As DataTable = SilaShiftService.GetShiftAccountCloseRows(ShiftID)
                    If shiftAccountRows Is Nothing Then Continue For

                    ' An empty column set means no result has been taken yet, so the first
                    ' non-null result supplies the schema that ImportRow needs for the later
                    ' shifts.
                    If line.Columns.Count = 0 Then
                        line = shiftAccountRows.Clone()
                    End If

                    For Each account As DataRow In shiftAccountRows.Rows
                        line.ImportRow(account)
                    Next
                Next
            End If

            ' Falls back to the single selected shift when there are no active shifts or when they
            ' returned no rows. A zero ID is treated as no selection.
            If line.Rows.Count = 0 AndAlso SelectedShiftID <> 0 Then
                line = SilaShiftService.GetShiftAccountCloseRows(SelectedShiftID)
            End If

            ' The service result may be Nothing, so the check covers both the fallback and the
            ' merged table.
            If line Is Nothing OrElse line.Rows.Count = 0 Then Exit Sub

            AddThermalSectionHeader(dt, "إقفال الخزائن والمصارف")

            Dim totalAjez As Decimal = 0D
            Dim totalFaied As Decimal = 0D

            For Each account As DataRow In line.Rows
                Dim accountName As String = CleanThermalAccountName(Convert.ToString(account("TreeName")))
                ' The account name is added after the type name only when the cleaned name is
                ' non-empty.
                AddThermalRow(dt, Convert.ToString(account("AccountTypeName")) & If(accountName <> "", " - " & accountName, ""), "", "Header")
                AddThermalRow(dt, "دفتري", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, account("BookBalance"), OBJ.ToDec(account("BookBalance"), "n3")), "InvoiceDetail")
                AddThermalRow(dt, "فعلي", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, account("ActualAmount"), OBJ.ToDec(account("ActualAmount"), "n3")), "InvoiceDetail")
                AddThermalRow(dt, "باقي", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, account("RemainingAmount"), OBJ.ToDec(account("RemainingAmount"), "n3")), "InvoiceDetail")
                AddThermalRow(dt, "فرق", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, account("DifferenceAmount"), OBJ.ToDec(account("DifferenceAmount"), "n3")), "InvoiceDetail")

                Dim AjezAmount = OBJ.ToDec(account("AjezAmount"))
                Dim FaiedAmount = OBJ.ToDec(account("FaiedAmount"))
                totalAjez += AjezAmount
                totalFaied += FaiedAmount

                ' Deficit and surplus lines are printed only when non-zero, but the running totals
                ' above include every account.
                If AjezAmount <> 0 Then
                    AddThermalRow(dt, "عجز", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, AjezAmount, OBJ.ToDec(AjezAmount, "n3")), "InvoiceDetail")
                End If
                If FaiedAmount <> 0 Then
                    AddThermalRow(dt, "زيادة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, FaiedAmount, OBJ.ToDec(FaiedAmount, "n3")), "InvoiceDetail")
                End If
            Next

            AddThermalNetAjezFaiedRows(dt, totalAjez, totalFaied)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Nets deficit against surplus. For example, deficit 5 and surplus 2 give net 3, shown as a
    ''' net deficit of 3. Deficit 1 and surplus 4 give -3, shown as a net surplus of 3 through
    ''' Math.Abs. Equal totals give a single row with an empty value.
    ''' </summary>
    Private Sub AddThermalNetAjezFaiedRows(dt As DataTable, totalAjez As Decimal, totalFaied As Decimal)
        Dim net = OBJ.ToDec(totalAjez) - OBJ.ToDec(totalFaied)

        If net > 0 Then
            AddThermalRow(dt, "صافي العجز", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, net, OBJ.ToDec(net, "n3")), "Header")
        ElseIf net < 0 Then
            AddThermalRow(dt, "صافي الزيادة", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, Math.Abs(net), OBJ.ToDec(Math.Abs(net), "n3")), "Header")
        Else
            AddThermalRow(dt, "لا يوجد صافي عجز أو زيادة", "", "Header")
        End If
    End Sub

    ''' <summary>
    ''' Bayan holds the label, Qema the value text, and RowKind a style tag. Values used here are
    ''' "", Header, InvoiceDetail, SectionHeader and Separator.
    ''' </summary>
    Private Function CreateThermalTable() As DataTable
        Dim dt As New DataTable("ThermalShiftReport")
        dt.Columns.Add("Bayan", GetType(String))
        dt.Columns.Add("Qema", GetType(String))
        dt.Columns.Add("RowKind", GetType(String))
        Return dt
    End Function

    ''' <summary>
    ''' Plain label/value rows keep the empty RowKind default.
    ''' </summary>
    Private Sub AddThermalRow(dt As DataTable, bayan As String, qema As String, Optional rowKind As String = "")
        Dim dr As DataRow = dt.NewRow()
        dr("Bayan") = bayan
        dr("Qema") = qema
        dr("RowKind") = rowKind
        dt.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Does nothing on an empty table, and does not add a second separator when the last row
    ''' already is one, so consecutive section breaks never stack.
    ''' </summary>
    Private Sub AddThermalSeparator(dt As DataTable)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub

        Dim lastKind As String = Convert.ToString(dt.Rows(dt.Rows.Count - 1)("RowKind")).Trim()
        If lastKind = "Separator" Then Exit Sub

        AddThermalRow(dt, "................................", "", "Separator")
    End Sub

    Private Sub AddThermalSectionHeader(dt As DataTable, title As String)
        If dt Is Nothing Then Exit Sub

        ' Only sections after the first get a separator, so the table never starts with one.
        If dt.Rows.Count > 0 Then
            AddThermalSeparator(dt)
        End If

        AddThermalRow(dt, title, "", "SectionHeader")
    End Sub

End Class
