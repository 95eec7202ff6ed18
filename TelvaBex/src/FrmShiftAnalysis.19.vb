' Builds the print output for the shift-analysis form: grid-based sections, per-invoice detail
' rows and a hospital close report. Grid printing first picks the visible columns with
' GetPrintableGridColumns, then feeds that one list to CreateGridSectionData and
' GetGridSectionTotals so that cells and totals line up by position. ResolveCloseReportRoute
' chooses between thermal, hospital-summary and generic-grid output. The hospital path captures
' the number format into _shiftNumberOutput, builds rows with BuildHospitalCloseData and header
' values with BuildHospitalCloseValues, then shows the result through ShowPrintPreview.
' _shiftNumberOutput is shared state: when it is set, both the hospital report and the invoice
' detail rows are formatted with it.
Imports DevExpress.Printing.Core
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Views.Grid
Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Produces one total string per printable column, stopping after the first 18. A column that
    ''' is not summable gets an empty string, so entry i still matches column i. For example, if
    ''' columns are [Name, Qty, Amount] and only Qty and Amount are summable, the result is ["",
    ''' qtyTotal, amountTotal].
    ''' </summary>
    Private Function GetGridSectionTotals(view As GridView, columns As List(Of DevExpress.XtraGrid.Columns.GridColumn)) As List(Of String)
        Dim totals As New List(Of String)
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In columns.Take(18)
            If IsSummableField(col.FieldName) Then
                Dim sum As Decimal = 0D
                ' Walks the view's data rows through GetRowHandle and skips negative handles and
                ' group rows, so only real data rows add to the sum.
                For rowHandle As Integer = 0 To view.DataRowCount - 1
                    Dim realHandle As Integer = view.GetRowHandle(rowHandle)
                    If realHandle >= 0 AndAlso Not view.IsGroupRow(realHandle) Then
                        sum += OBJ.ToDec(view.GetRowCellValue(realHandle, col), Nothing)
                    End If
                Next
                ' Both the raw sum and its "n3" text go to ShiftPrintTotal, which returns the
                ' string that is printed.
                totals.Add(ShiftPrintTotal(view, col.FieldName, sum, CStr(OBJ.ToDec(sum, "n3"))))
            Else
                totals.Add("")
            End If
        Next
        Return totals
    End Function

    ''' <summary>
    ''' Flattens the line items of every qualifying grid row into one string table. C0–C2 hold the
    ''' document number, type name and user, and C3–C9 hold up to seven columns from the detail
    ''' source. The "__Legacy" columns hold the plain text of C6 and C8 before any number formatting
    ''' replaces them.
    ''' </summary>
    Private Function CreateFatoraDetailsPrintData(view As GridView) As DataTable
        Dim table As New DataTable("ShiftFatoraDetails")
        For i As Integer = 0 To 9
            table.Columns.Add("C" & i, GetType(String))
        Next
        table.Columns.Add("__Legacy_C6", GetType(String))
        table.Columns.Add("__Legacy_C8", GetType(String))

        ' With no view, the caller still gets the empty table with its full column set.
        If view Is Nothing Then Return table

        For rowHandle As Integer = 0 To view.DataRowCount - 1
            Dim realHandle As Integer = view.GetRowHandle(rowHandle)
            If Not RowCanShowFatoraDetails(view, realHandle) Then Continue For

            Dim docId As Long = Convert.ToInt64(GetCellDecimal(view, realHandle, "DocumentID"))
            Dim docType As Long = Convert.ToInt64(GetCellDecimal(view, realHandle, "DocumentType"))
            ' When DocumentID is zero, FatoraID is tried next. A row that still has no id, or that
            ' has document type zero, is skipped.
            If docId = 0 Then docId = Convert.ToInt64(GetCellDecimal(view, realHandle, "FatoraID"))
            If docId = 0 OrElse docType = 0 Then Continue For

            ' The source of the detail rows depends on whether a captured number format exists.
            ' Only the number-details variant provides the "__Number_C6/C7/C8" columns that are
            ' read below.
            Dim details As DataTable = If(_shiftNumberOutput Is Nothing,
                GetFatoraDetailsData(docId, docType),
                GetFatoraNumberDetailsData(docId, docType))
            If details Is Nothing OrElse details.Rows.Count = 0 Then Continue For

            Dim docNo As String = GetBestCellText(view, realHandle, "DocumentNo")
            ' When the DocumentNo cell is empty, the numeric id is printed in its place.
            If docNo = "" Then docNo = docId.ToString
            Dim docTypeName As String = GetBestCellText(view, realHandle, "DocumentTypeName")
            Dim userName As String = GetBestCellText(view, realHandle, "UserName")

            For Each att As DataRow In details.Rows
                Dim row As DataRow = table.NewRow
                row("C0") = docNo
                row("C1") = docTypeName
                row("C2") = userName
                ' Copies detail column i into C(i+3), taking at most seven columns. For example, 9
                ' detail columns fill C3..C9, while 4 detail columns fill only C3..C6.
                For i As Integer = 0 To Math.Min(6, details.Columns.Count - 1)
                    row("C" & (i + 3)) = Convert.ToString(att(i)).Trim
                Next
                ' This copy must run before the formatted overrides below, so the legacy columns
                ' keep the unformatted text.
                row("__Legacy_C6") = row("C6")
                row("__Legacy_C8") = row("C8")
                If _shiftNumberOutput IsNot Nothing Then
                    ' The quantity, price and amount cells are re-rendered from the raw "__Number"
                    ' values with the captured format, and the existing text is passed in as well.
                    row("C6") = VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Quantity, att("__Number_C6"), CStr(row("C6")))
                    row("C7") = VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Price, att("__Number_C7"), CStr(row("C7")))
                    row("C8") = VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, att("__Number_C8"), CStr(row("C8")))
                End If
                table.Rows.Add(row)
            Next
        Next

        Return table
    End Function

    ''' <summary>
    ''' Keeps visible columns that have a non-negative VisibleIndex and are not hidden fields,
    ''' ordered by VisibleIndex. The printed column order therefore follows the on-screen order.
    ''' </summary>
    Private Function GetPrintableGridColumns(view As GridView) As List(Of DevExpress.XtraGrid.Columns.GridColumn)
        Return view.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)() _
            .Where(Function(col) col.Visible AndAlso col.VisibleIndex >= 0 AndAlso Not IsHiddenField(col.FieldName)) _
            .OrderBy(Function(col) col.VisibleIndex) _
            .ToList()
    End Function

    ''' <summary>
    ''' Builds one string column C0..Cn-1 per printable column and one row per data row, skipping
    ''' group rows and negative handles in the same way as the totals loop.
    ''' </summary>
    Private Function CreateGridSectionData(view As GridView, columns As List(Of DevExpress.XtraGrid.Columns.GridColumn)) As DataTable
        Dim table As New DataTable("ShiftGridSection")
        For i As Integer = 0 To columns.Count - 1
            table.Columns.Add("C" & i, GetType(String))
        Next

        For rowHandle As Integer = 0 To view.DataRowCount - 1
            Dim realHandle As Integer = view.GetRowHandle(rowHandle)
            If realHandle < 0 OrElse view.IsGroupRow(realHandle) Then Continue For

            Dim row As DataRow = table.NewRow
            For i As Integer = 0 To columns.Count - 1
                ' ShiftPrintCell renders each cell, so printed values can differ from the raw cell
                ' values.
                row("C" & i) = ShiftPrintCell(view, realHandle, columns(i))
            Next
            table.Rows.Add(row)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Loads the document into the shared FrmReport viewer and sets its header fields, then opens
    ''' it as a modal dialog. Execution returns here only after the preview closes.
    ''' </summary>
    Private Sub ShowPrintPreview(documentSource As Object, title As String)
        FrmReport.docViewer.DocumentSource = documentSource
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = title
        FrmReport.DocumentNo = TxtShiftNo.Text
        ' These two report fields are cleared to empty for shift prints.
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns True only when the Hospital scope is available and both tables have the shift
    ''' column. Any exception during these checks gives False, which sends printing to the generic
    ''' grid route.
    ''' </summary>
    Private Function HospitalCloseSummaryAvailable() As Boolean
        Try
            Return VelratoModuleAccessService.ScopeAvailable("Hospital") _
                   AndAlso VelratoHospitalShiftGuard.ShiftColumnExists("TblKhedma") _
                   AndAlso VelratoHospitalShiftGuard.ShiftColumnExists("TblAlamalyat")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Thermal80 paper always gives the thermal route, whatever the scope. The hospital summary is
    ''' chosen only for AllDetails on a single shift with hospital support. Every other case falls
    ''' to the generic grid.
    ''' </summary>
    Private Function ResolveCloseReportRoute(scope As ShiftPrintScope, paper As ShiftPrintPaper) As ShiftCloseReportRoute
        If paper = ShiftPrintPaper.Thermal80 Then Return ShiftCloseReportRoute.Thermal
        If scope = ShiftPrintScope.AllDetails AndAlso Not IsMultiShiftScope() AndAlso HospitalCloseSummaryAvailable() Then
            Return ShiftCloseReportRoute.HospitalSummary
        End If
        Return ShiftCloseReportRoute.GenericGrid
    End Function

    ''' <summary>
    ''' Returns False when no hospital movement exists, and quietWhenEmpty suppresses the
    ''' information message in that case. The user-history entry is written only after a preview has
    ''' been shown.
    ''' </summary>
    Private Function PrintHospitalCloseA4(paper As ShiftPrintPaper, Optional quietWhenEmpty As Boolean = False) As Boolean
        ' This capture must come before BuildHospitalCloseReport, which reads _shiftNumberOutput
        ' to prepare number output.
        _shiftNumberOutput = VelratoNumberFormat.Capture(OBJ.SQLconn.ConnectionString)
        Dim title As String = HospitalCloseReportTitle
        Dim report As RptShiftHospitalCloseA4 = BuildHospitalCloseReport(paper)
        If report Is Nothing Then
            If Not quietWhenEmpty Then XtraMessageBox.Show("لا توجد حركة مستشفى في هذه الوردية.", title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        report.CreateDocument()
        ' For A5 the document is first created and then fitted to page width. A4 is left as laid
        ' out.
        If paper = ShiftPrintPaper.A5 Then report.FitToPageWidth()
        ShowPrintPreview(report, title)
        SetUserHistory(0, GetHistoryShiftID(), "طباعة تقرير",
                       "طباعة [ " & title & " ] وردية رقم [ " & TxtShiftNo.Text & " ] عند الساعة: " & Now)
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when BuildHospitalCloseData yields no rows, and the caller treats that as an
    ''' empty shift.
    ''' </summary>
    Private Function BuildHospitalCloseReport(paper As ShiftPrintPaper) As RptShiftHospitalCloseA4
        Dim data As DataTable = BuildHospitalCloseData()
        If data Is Nothing OrElse data.Rows.Count = 0 Then Return Nothing

        Dim report As New RptShiftHospitalCloseA4()
        report.DataSource = data
        report.DataMember = data.TableName
        ' Any paper other than A5 is passed as "A4".
        report.PrepareReport(BuildHospitalCloseValues(), If(paper = ShiftPrintPaper.A5, "A5", "A4"))
        VelratoReportBranding.ApplyFooter(report)
        If _shiftNumberOutput IsNot Nothing Then VelratoNumberOutputOnly.Prepare(report, _shiftNumberOutput, Nothing, Nothing)
        Return report
    End Function

    ''' <summary>
    ''' Fills the report's header and summary fields from the shift-close totals and the form's text
    ''' boxes. All money values are turned into text through Money.
    ''' </summary>
    Private Function BuildHospitalCloseValues() As RptShiftHospitalCloseA4.HospitalCloseValues
        Dim totals As ShiftCloseTotals = BuildShiftCloseTotalsData()
        Dim values As New RptShiftHospitalCloseA4.HospitalCloseValues()
        ReadPrintFacility(values)
        values.Title = HospitalCloseReportTitle
        Dim shiftNo As String = TxtShiftNo.Text.Trim()
        ' When the shift number box is blank, a non-zero SelectedShiftID is used instead. For
        ' multi-shift scope the count is appended: with shift "15" and 3 active shifts the result
        ' is "15 (3 ورديات)".
        If shiftNo = "" AndAlso SelectedShiftID <> 0 Then shiftNo = SelectedShiftID.ToString()
        values.ShiftNo = shiftNo & If(IsMultiShiftScope(), " (" & ActiveShiftIDs.Count & " ورديات)", "")
        values.UserName = TxtUser.Text
        values.Khazena = GetPrintableKhazenaText()
        values.Bank = GetPrintableBankText(False)
        values.OpenDate = TxtOpenDate.Text
        values.CloseDate = TxtCloseDate.Text
        values.HasBank = HasPrintableBank(totals)
        ' The seven cash cells and the seven bank cells follow the same order: opening, operating
        ' debit, operating credit, book balance, actual before settlement, difference before
        ' settlement, remaining after settlement.
        values.CashCells = {Money(totals.OpeningCash), Money(totals.CashOperatingDebit), Money(totals.CashOperatingCredit),
                            Money(totals.CashBookBalance), Money(totals.CashActualBeforeSettlement),
                            Money(totals.CashDifferenceBeforeSettlement), Money(totals.CashRemainingAfterSettlement)}
        values.BankCells = {Money(totals.OpeningBank), Money(totals.BankOperatingDebit), Money(totals.BankOperatingCredit),
                            Money(totals.BankBookBalance), Money(totals.BankActualBeforeSettlement),
                            Money(totals.BankDifferenceBeforeSettlement), Money(totals.BankRemainingAfterSettlement)}
        values.CashAjez = Money(totals.CashAjezAmount)
        values.CashFaied = Money(totals.CashFaiedAmount)
        values.BankAjez = Money(totals.BankAjezAmount)
        values.BankFaied = Money(totals.BankFaiedAmount)
        Dim netCap As String = ""
        Dim netVal As String = ""
        ' ResolveNetAjezFaied fills both the caption and the value from the combined ajez and
        ' faied amounts.
        ResolveNetAjezFaied(totals.AjezAmount, totals.FaiedAmount, netCap, netVal)
        values.NetCaption = netCap
        values.NetValue = netVal
        values.FatoraTotal = Money(totals.FatoraTotal)
        ' The three invoice amounts are joined into one string in the order cash / bank /
        ' deferred.
        values.FatoraByPayKind = Money(totals.FatoraCash) & " / " & Money(totals.FatoraBank) & " / " & Money(totals.FatoraDeferred)
        values.ReceiptIn = Money(totals.ReceiptInTotal)
        values.ReceiptOut = Money(totals.ReceiptOutTotal)
        values.ReceiptSettlement = Money(totals.ReceiptSettlementTotal)
        values.PrintedBy = "طبع بواسطة: " & UserCaption & " | " & Format(Now, "yyyy/MM/dd HH:mm")
        Return values
    End Function

    ''' <summary>
    ''' Reads the facility name, subtitle, address and logo file name from the first TblInfo row.
    ''' Any failure is swallowed, so fields already assigned keep their values and the rest stay
    ''' unset.
    ''' </summary>
    Private Sub ReadPrintFacility(values As RptShiftHospitalCloseA4.HospitalCloseValues)
        Try
            Dim facilityName As String = Convert.ToString(OBJ.GetValue("SELECT TOP(1) Titel AS name1 FROM TblInfo", "name1")).Trim()
            ' A facility title equal to the database name, ignoring case, is blanked.
            If String.Equals(facilityName, OBJ.SQLconn.Database, StringComparison.OrdinalIgnoreCase) Then facilityName = ""
            values.FacilityName = facilityName
            values.FacilitySubtitle = Convert.ToString(OBJ.GetValue("SELECT TOP(1) SubTitel AS name2 FROM TblInfo", "name2")).Trim()
            values.FacilityAddress = Convert.ToString(OBJ.GetValue("SELECT TOP(1) Adress AS address FROM TblInfo", "address")).Trim()
            Dim logoName As String = Convert.ToString(OBJ.GetValue("SELECT TOP(1) ImagePath AS image_path FROM TblInfo", "image_path")).Trim()
            ' A non-empty logo name is resolved to a file under the "rsc" folder of the
            ' application's startup path. An empty name gives an empty path.
            values.LogoPath = If(logoName = "", "", Application.StartupPath & "\rsc\" & logoName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no hospital movement. Otherwise it appends rows, each tagged
    ''' with a section title and a row kind, in this order: four groupings of the movement, cash
    ''' accounts, document details with a total, invoices by payment kind with a total, and deleted
    ''' or pending counts.
    ''' </summary>
    Friend Function BuildHospitalCloseData() As DataTable
        Dim movement As DataTable = GetHospitalMovementData()
        If movement Is Nothing OrElse movement.Rows.Count = 0 Then Return Nothing

        Dim table As DataTable = CreateDesignedReportTable()
        table.Columns.Add("ColumnCount", GetType(Integer))
        ' The movement rows are materialized once and reused by every grouping and by the detail
        ' section.
        Dim rows As List(Of DataRow) = movement.AsEnumerable().ToList()

        AddHospitalGroupSection(table, "حركة المستشفى حسب النوع", "النوع", rows, Function(r) CellText(r, "DocumentKind"), True)
        ' Rows with an empty department, doctor or company value are grouped under a fixed
        ' placeholder label instead of an empty key.
        AddHospitalGroupSection(table, "حسب القسم", "القسم", rows, Function(r) If(CellText(r, "EiadaName") = "", "بدون قسم", CellText(r, "EiadaName")), False)
        AddHospitalGroupSection(table, "حسب الطبيب", "الطبيب", rows, Function(r) If(CellText(r, "DocName") = "", "بدون طبيب", CellText(r, "DocName")), False)
        AddHospitalGroupSection(table, "حسب شركة التأمين", "الشركة", rows, Function(r) If(CellText(r, "ComName") = "", "خاص / بدون تأمين", CellText(r, "ComName")), False)

        ' The account rows are fetched by SelectedShiftID alone, and the section is left out when
        ' nothing comes back.
        Dim accountsTable As DataTable = SilaShiftService.GetShiftAccountCloseRows(SelectedShiftID)
        If accountsTable IsNot Nothing AndAlso accountsTable.Rows.Count > 0 Then
            Dim cashTitle As String = "الحسابات النقدية"
            AddHospitalCloseRow(table, cashTitle, "Header", {"الحساب", "النوع", "افتتاحي", "وارد", "صادر", "دفتري", "فعلي", "الفرق"})
            For Each acc As DataRow In accountsTable.Rows
                AddHospitalCloseRow(table, cashTitle, "Data",
                    {CellText(acc, "TreeName"), CellText(acc, "AccountTypeName"),
                     Money(acc("OpeningBalance")), Money(acc("OperatingDebit")), Money(acc("OperatingCredit")),
                     Money(acc("BookBalance")), Money(acc("ActualAmount")), Money(acc("DifferenceAmount"))})
            Next
        End If

        Dim detailsTitle As String = "تفاصيل مستندات المستشفى"
        AddHospitalCloseRow(table, detailsTitle, "Header", {"النوع", "الرقم", "المريض", "القسم", "الطبيب", "الصافي", "المدفوع"})
        For Each row As DataRow In rows
            AddHospitalCloseRow(table, detailsTitle, "Data",
                {CellText(row, "DocumentKind"), CellText(row, "DocumentNo"), CellText(row, "SickName"),
                 CellText(row, "EiadaName"), CellText(row, "DocName"), Money(row("Alsafy")), Money(row("Almadfo"))})
        Next
        ' The total row shows the document count in the number column and sums Alsafy and Almadfo
        ' through Amount.
        AddHospitalCloseRow(table, detailsTitle, "Total", {"الإجمالي", rows.Count.ToString(), "", "", "", Money(rows.Sum(Function(r) Amount(r, "Alsafy"))), Money(rows.Sum(Function(r) Amount(r, "Almadfo")))})
        ' ── تفصيل الفواتير: نقدي / مصرف / آجل ──
        Dim fatoraBreakdown As DataTable = GetFatoraBreakdownData()
        If fatoraBreakdown IsNot Nothing AndAlso fatoraBreakdown.Rows.Count > 0 Then
            Dim fbTitle As String = "الفواتير حسب طريقة الدفع"
            AddHospitalCloseRow(table, fbTitle, "Header", {"النوع", "الدفتر", "الإجمالي", "نقدي", "مصرف", "آجل"})
            For Each fb As DataRow In fatoraBreakdown.Rows
                AddHospitalCloseRow(table, fbTitle, "Data",
                    {CellText(fb, "DocumentTypeName"), CellText(fb, "SheetName"),
                     Money(fb("FatoraTotal")), Money(fb("FatoraCash")),
                     Money(fb("FatoraBank")), Money(fb("FatoraDeferred"))})
            Next
            Dim fbRows As List(Of DataRow) = fatoraBreakdown.AsEnumerable().ToList()
            ' The breakdown total leaves the sheet column empty and sums each amount column
            ' separately.
            AddHospitalCloseRow(table, fbTitle, "Total", {"الإجمالي", "",
                Money(fbRows.Sum(Function(r) Amount(r, "FatoraTotal"))),
                Money(fbRows.Sum(Function(r) Amount(r, "FatoraCash"))),
                Money(fbRows.Sum(Function(r) Amount(r, "FatoraBank"))),
                Money(fbRows.Sum(Function(r) Amount(r, "FatoraDeferred")))})
        End If

        Dim auditTable As DataTable = BuildShiftAuditCountsData()
        If auditTable IsNot Nothing AndAlso auditTable.Rows.Count > 0 Then
            Dim auditTitle As String = "الحركات المحذوفة والمعلقة"
            ' The header row is added lazily, so the section appears only if at least one document
            ' type has pending or deleted rows.
            Dim hasAuditRows As Boolean = False
            For Each auditRow As DataRow In auditTable.Rows
                ' Both counts go through OBJ.ToDec and are then converted to Integer.
                Dim pending As Integer = CInt(OBJ.ToDec(auditRow("PendingCount"), Nothing))
                Dim removed As Integer = CInt(OBJ.ToDec(auditRow("DeletedCount"), Nothing))
                If pending = 0 AndAlso removed = 0 Then Continue For
                If Not hasAuditRows Then
                    AddHospitalCloseRow(table, auditTitle, "Header", {"المستند", "معلقة", "محذوفة"})
                    hasAuditRows = True
                End If
                Dim docName As String = CellText(auditRow, "DocumentTypeName")
                Dim sheetName As String = CellText(auditRow, "SheetName")
                ' The label falls back from DocumentTypeName to SheetName and then to SourceKind.
                ' A sheet name that differs from the label is appended: type "X" with sheet "Y"
                ' prints "X - Y", while an empty type with sheet "Y" prints just "Y".
                If docName = "" Then docName = sheetName
                If docName = "" Then docName = CellText(auditRow, "SourceKind")
                If sheetName <> "" AndAlso sheetName <> docName Then docName = docName & " - " & sheetName
                AddHospitalCloseRow(table, auditTitle, "Data",
                    {docName, pending.ToString(), removed.ToString()})
            Next
        End If

        Return table
    End Function

End Class
