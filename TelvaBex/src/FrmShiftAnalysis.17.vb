' Builds the printable header, footer and section data for shift close reports, and routes each
' print request to the matching report. PrintReport picks a route: thermal, hospital summary, or
' printing by scope through PrintSingleGrid or PrintAllGrids. The all-details path works in steps.
' It asks for parts, then normalizes them. It fills a DataSet with a one-row master table and one
' text table per known part key. It then hands the A4 report header and footer text built from
' BuildShiftCloseTotalsData. Both grid paths set _shiftNumberOutput before any amount is
' formatted, because every amount formatter here reads that field.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Variable "
#End Region

    ''' <summary>
    ''' The first line is the title itself, which PrintAllGrids later strips back off with Replace.
    ''' Every amount goes through VelratoNumberOutputOnly.Text with a fallback string formatted by
    ''' OBJ.ToDec as "n3". Totals are rebuilt on each call rather than shared with the footer.
    ''' </summary>
    Private Function BuildPrintableHeaderText(title As String) As String
        Dim totals As ShiftCloseTotals = BuildShiftCloseTotalsData()
        Dim cashboxText As String = GetPrintableKhazenaText()
        Dim bankText As String = GetPrintableBankText(False)
        Dim hasBank As Boolean = HasPrintableBank(totals)
        ' The shift-count segment appears only in multi-shift scope. The bank name segment needs
        ' both a printable bank and a non-empty bank text.
        Dim lines As New List(Of String) From {
            title,
            "رقم الوردية: " & TxtShiftNo.Text & If(IsMultiShiftScope(), " | عدد الورديات: " & ActiveShiftIDs.Count.ToString(), "") & " | المستخدم: " & TxtUser.Text,
            "الخزينة: " & cashboxText & If(hasBank AndAlso bankText <> "", " | المصرف / البطاقة: " & bankText, ""),
            "فتح الوردية: " & TxtOpenDate.Text & " | إقفال الوردية: " & TxtCloseDate.Text,
            "الخزينة: افتتاحي " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.OpeningCash, CStr(OBJ.ToDec(totals.OpeningCash, "n3"))) & " | وارد " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashOperatingDebit, CStr(OBJ.ToDec(totals.CashOperatingDebit, "n3"))) & " | صادر " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashOperatingCredit, CStr(OBJ.ToDec(totals.CashOperatingCredit, "n3"))) & " | دفتري " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashBookBalance, CStr(OBJ.ToDec(totals.CashBookBalance, "n3"))) & " | فعلي " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashActualBeforeSettlement, CStr(OBJ.ToDec(totals.CashActualBeforeSettlement, "n3"))) & " | باقي " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashRemainingAfterSettlement, CStr(OBJ.ToDec(totals.CashRemainingAfterSettlement, "n3")))
        }
        ' The bank movement line follows the same opening, in, out, book, actual, remaining order
        ' as the cashbox line, so the two read as columns.
        If hasBank Then
            lines.Add("المصرف: افتتاحي " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.OpeningBank, CStr(OBJ.ToDec(totals.OpeningBank, "n3"))) & " | وارد " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankOperatingDebit, CStr(OBJ.ToDec(totals.BankOperatingDebit, "n3"))) & " | صادر " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankOperatingCredit, CStr(OBJ.ToDec(totals.BankOperatingCredit, "n3"))) & " | دفتري " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankBookBalance, CStr(OBJ.ToDec(totals.BankBookBalance, "n3"))) & " | فعلي " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankActualBeforeSettlement, CStr(OBJ.ToDec(totals.BankActualBeforeSettlement, "n3"))) & " | باقي " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankRemainingAfterSettlement, CStr(OBJ.ToDec(totals.BankRemainingAfterSettlement, "n3"))))
        End If
        Return String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' Builds the footer by recomputing the totals and stacking the closing summary lines. Some
    ''' added pieces span several lines themselves, such as the audit counts, so the footer's line
    ''' count varies.
    ''' </summary>
    Private Function BuildPrintableFooterText() As String
        Dim totals As ShiftCloseTotals = BuildShiftCloseTotalsData()
        Dim hasBank As Boolean = HasPrintableBank(totals)

        Dim lines As New List(Of String) From {
            "ملخص الإقفال:"
        }
        Dim cashLine As String = "الخزينة: عجز " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashAjezAmount, CStr(OBJ.ToDec(totals.CashAjezAmount, "n3"))) & " | زيادة " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.CashFaiedAmount, CStr(OBJ.ToDec(totals.CashFaiedAmount, "n3")))
        ' Bank shortage and excess are appended to the same physical line as the cashbox,
        ' separated by spaces rather than a new line.
        If hasBank Then cashLine &= "    المصرف: عجز " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankAjezAmount, CStr(OBJ.ToDec(totals.BankAjezAmount, "n3"))) & " | زيادة " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.BankFaiedAmount, CStr(OBJ.ToDec(totals.BankFaiedAmount, "n3")))
        lines.Add(cashLine)
        ' The net line uses the overall AjezAmount and FaiedAmount totals, not the cash and bank
        ' figures shown above it.
        lines.Add(BuildNetAjezFaiedText(totals.AjezAmount, totals.FaiedAmount))
        lines.Add("الإيصالات: قبض " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.ReceiptInTotal, CStr(OBJ.ToDec(totals.ReceiptInTotal, "n3"))) & " | دفع " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.ReceiptOutTotal, CStr(OBJ.ToDec(totals.ReceiptOutTotal, "n3"))) & " | تسوية " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, totals.ReceiptSettlementTotal, CStr(OBJ.ToDec(totals.ReceiptSettlementTotal, "n3"))))
        lines.Add(BuildFatoraBreakdownText())
        lines.Add(BuildAuditCountsText())
        ' The stamp uses Now at build time, so each re-print shows a fresh time.
        lines.Add("طبع بواسطة: " & UserCaption & " | " & Format(Now, "yyyy/MM/dd HH:mm"))
        lines.Add("توقيع موظف الوردية: ____________________     توقيع المراجع: ____________________     توقيع الإدارة: ____________________")

        Return String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' When the net is zero the value is empty, and only the caption is returned so no dangling
    ''' colon is printed.
    ''' </summary>
    Private Function BuildNetAjezFaiedText(totalAjez As Decimal, totalFaied As Decimal) As String
        Dim caption As String = ""
        Dim value As String = ""
        ResolveNetAjezFaied(totalAjez, totalFaied, caption, value)
        If value = "" Then Return caption
        Return caption & ": " & value
    End Function

    ''' <summary>
    ''' Example: Ajez 10.5 and Faied 4 give net 6.5, which is above 0, so the shortage caption is
    ''' paired with Money(6.5). Ajez 2 and Faied 5 give net -3, so the excess caption is paired with
    ''' Money(3), the absolute value. Equal inputs give the neutral caption and an empty value.
    ''' </summary>
    Private Sub ResolveNetAjezFaied(totalAjez As Decimal, totalFaied As Decimal, ByRef caption As String, ByRef value As String)
        Dim net = OBJ.ToDec(totalAjez, Nothing) - OBJ.ToDec(totalFaied, Nothing)
        If net > 0 Then
            caption = "صافي العجز"
            value = Money(net)
        ElseIf net < 0 Then
            caption = "صافي الزيادة"
            value = Money(Math.Abs(net))
        Else
            caption = "لا يوجد صافي عجز أو زيادة"
            value = ""
        End If
    End Sub

    ''' <summary>
    ''' Turns BuildShiftAuditCountsData into one line per row that has pending or deleted entries,
    ''' in the form "label [pending: n / deleted: m]". The "none" line is returned when the table is
    ''' Nothing, when it is empty, or when every row has both counts at zero.
    ''' </summary>
    Private Function BuildAuditCountsText() As String
        Dim dt = BuildShiftAuditCountsData()
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return "الحركات المحذوفة والمعلقة: لا توجد"
        End If

        Dim lines As New List(Of String)()
        For Each r As DataRow In dt.Rows
            Dim pending As Integer = CInt(OBJ.ToDec(r("PendingCount"), Nothing))
            Dim deleted As Integer = CInt(OBJ.ToDec(r("DeletedCount"), Nothing))
            If pending = 0 AndAlso deleted = 0 Then Continue For

            ' Convert.ToString turns DBNull into an empty string, so missing names fall through to
            ' the next fallback instead of failing.
            Dim typeName As String = Convert.ToString(r("DocumentTypeName")).Trim()
            Dim sheetName As String = Convert.ToString(r("SheetName")).Trim()
            ' The label falls back from DocumentTypeName to SheetName to SourceKind. The sheet
            ' name is appended only when it differs from the chosen label. For example, type "X"
            ' with sheet "Y" gives "X - Y", while an empty type with sheet "Y" gives just "Y".
            If typeName = "" Then typeName = sheetName
            If typeName = "" Then typeName = Convert.ToString(r("SourceKind")).Trim()
            If sheetName <> "" AndAlso sheetName <> typeName Then typeName &= " - " & sheetName

            Dim stateParts As New List(Of String)()
            ' Only non-zero states are listed, so a row with 3 pending and 0 deleted prints just
            ' the pending part.
            If pending <> 0 Then stateParts.Add("معلقة: " & pending.ToString())
            If deleted <> 0 Then stateParts.Add("محذوفة: " & deleted.ToString())
            lines.Add(typeName & " [" & String.Join(" / ", stateParts) & "]")
        Next

        If lines.Count = 0 Then Return "الحركات المحذوفة والمعلقة: لا توجد"
        Return "الحركات المحذوفة والمعلقة:" & Environment.NewLine & String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' Stops when neither an active shift list nor a selected shift exists.
    ''' </summary>
    Private Sub PrintReport(scope As ShiftPrintScope, paper As ShiftPrintPaper)
        If ActiveShiftIDs.Count = 0 AndAlso SelectedShiftID = 0 Then Return

        ' The thermal route always ends here. The hospital summary route ends only when
        ' PrintHospitalCloseA4 returns True; otherwise it falls through to the scope-based
        ' printing below, as every other route does.
        Select Case ResolveCloseReportRoute(scope, paper)
            Case ShiftCloseReportRoute.Thermal
                PrintThermal(scope)
                Return
            Case ShiftCloseReportRoute.HospitalSummary
                If PrintHospitalCloseA4(paper, True) Then Return
        End Select

        Select Case scope
            Case ShiftPrintScope.CloseReport
                Dim tab As ShiftTabInfo = GetCloseReportTab()
                If tab Is Nothing Then Return
                PrintSingleGrid(tab, "قفل وردية", paper)
            Case ShiftPrintScope.CurrentTab
                Dim tab As ShiftTabInfo = GetActiveTabInfo()
                If tab Is Nothing Then Return
                PrintSingleGrid(tab, "حركة الوردية - " & tab.Title, paper)
            Case ShiftPrintScope.AllDetails
                PrintAllGrids(paper)
        End Select
    End Sub

    ''' <summary>
    ''' The number format is captured from the connection string on every call, before the null
    ''' check. With no rows, no preview opens and no history entry is written.
    ''' </summary>
    Private Sub PrintSingleGrid(info As ShiftTabInfo, title As String, paper As ShiftPrintPaper)
        _shiftNumberOutput = VelratoNumberFormat.Capture(OBJ.SQLconn.ConnectionString)
        If info Is Nothing Then Return

        Dim dt = BuildDesignedReportData(New List(Of ShiftTabInfo) From {info}, False)
        If dt.Rows.Count = 0 Then Return

        Dim rpt As RptShiftGridReport = BuildDesignedGridReport(title, dt, paper)
        rpt.CreateDocument()
        ShowPrintPreview(rpt, title)
        SetUserHistory(0, GetHistoryShiftID(), "طباعة تقرير", "طباعة [ " & title & " ] وردية رقم [ " & TxtShiftNo.Text & " ] عند الساعة: " & Now)
    End Sub

    ''' <summary>
    ''' Nothing is previewed or logged when the parts dialog is cancelled, when normalization
    ''' empties the list, or when the chosen parts have no rows. Only the no-data case shows a
    ''' message.
    ''' </summary>
    Private Sub PrintAllGrids(paper As ShiftPrintPaper)
        _shiftNumberOutput = VelratoNumberFormat.Capture(OBJ.SQLconn.ConnectionString)
        Dim title As String = "كل تفاصيل الوردية"
        Dim parts As List(Of String) = SelectAllDetailsPrintParts(paper)
        If parts Is Nothing OrElse parts.Count = 0 Then Return
        ' Passing False normalizes silently, so a ReceiptOut part may be dropped here without the
        ' user being told.
        parts = NormalizeAllDetailsPrintParts(parts, False)
        If parts.Count = 0 Then Return

        Dim ds As DataSet = BuildAllDetailsReportData(parts)
        If Not HasAllDetailsReportData(ds, parts) Then
            XtraMessageBox.Show("لا توجد بيانات في الأجزاء المختارة للطباعة.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim rpt As New RptShiftAllDetailsA4()
        rpt.DataSource = ds
        ' The header is passed without its title line. The paper string is "A5" only for A5, and
        ' "A4" for every other paper, Thermal80 included.
        DirectCast(rpt, IShiftAllDetailsReport).PrepareReport(title, BuildPrintableHeaderText(title).Replace(title & Environment.NewLine, ""), BuildPrintableFooterText(), parts, If(paper = ShiftPrintPaper.A5, "A5", "A4"))
        VelratoNumberOutputOnly.Prepare(rpt, _shiftNumberOutput, Nothing, Nothing)
        rpt.CreateDocument()
        ShowPrintPreview(rpt, title)
        SetUserHistory(0, GetHistoryShiftID(), "طباعة تقرير", "طباعة [ " & title & " ] وردية رقم [ " & TxtShiftNo.Text & " ] عند الساعة: " & Now)
    End Sub

    ''' <summary>
    ''' Thermal80 skips the dialog and uses the fixed defaults. Otherwise Nothing is returned on
    ''' cancel, and PrintAllGrids treats that as a stop.
    ''' </summary>
    Private Function SelectAllDetailsPrintParts(paper As ShiftPrintPaper) As List(Of String)
        If paper = ShiftPrintPaper.Thermal80 Then Return GetDefaultAllDetailsPrintParts()
        Using frm As New FrmShiftPrintParts()
            If frm.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            Return frm.SelectedParts.ToList()
        End Using
    End Function

    ''' <summary>
    ''' All six default keys appear in GetAllDetailsPartKeys, so each has a table to fill.
    ''' </summary>
    Private Function GetDefaultAllDetailsPrintParts() As List(Of String)
        Return New List(Of String) From {"Summary", "ReceiptIn", "Settlement", "AccountMovement", "JournalGroup", "StockGroup"}
    End Function

    ''' <summary>
    ''' Every known part gets an empty table whether or not it is selected, so the report can bind
    ''' to all sections; only selected parts are filled. Each selected key must therefore name one
    ''' of those tables.
    ''' </summary>
    Private Function BuildAllDetailsReportData(selectedParts As List(Of String)) As DataSet
        Dim ds As New DataSet("ShiftAllDetails")
        Dim master As New DataTable(AllDetailsMasterTableName)
        master.Columns.Add("ID", GetType(Integer))
        ' The single master row with ID 1 gives the report one master record.
        master.Rows.Add(1)
        ds.Tables.Add(master)

        For Each partKey In GetAllDetailsPartKeys()
            ds.Tables.Add(CreateAllDetailsSectionTable(partKey))
        Next

        For Each partKey In selectedParts
            If partKey = "FatoraItems" Then
                AddAllDetailsFatoraItemsRows(ds.Tables(partKey))
            Else
                AddAllDetailsGridRows(ds.Tables(partKey), GetAllDetailsTabInfo(partKey), GetAllDetailsColumnCount(partKey))
            End If
        Next

        Return ds
    End Function

    ''' <summary>
    ''' Drops blank entries and duplicates that differ only by case, keeping the first spelling.
    ''' ReceiptOut is removed when CanUseShiftUserHistory(showMessage) returns False. That check,
    ''' with any message it shows, runs only when ReceiptOut is present.
    ''' </summary>
    Private Function NormalizeAllDetailsPrintParts(selectedParts As List(Of String), showMessage As Boolean) As List(Of String)
        If selectedParts Is Nothing Then selectedParts = New List(Of String)()

        Dim cleanParts As List(Of String) = selectedParts.
            Where(Function(x) Not String.IsNullOrWhiteSpace(x)).
            Distinct(StringComparer.OrdinalIgnoreCase).
            ToList()

        If cleanParts.Any(Function(x) String.Equals(x, "ReceiptOut", StringComparison.OrdinalIgnoreCase)) AndAlso
           Not CanUseShiftUserHistory(showMessage) Then
            cleanParts.RemoveAll(Function(x) String.Equals(x, "ReceiptOut", StringComparison.OrdinalIgnoreCase))
        End If

        Return cleanParts
    End Function

    ''' <summary>
    ''' Returns True as soon as any selected part other than the master has a row. The master is
    ''' skipped because it always holds one row and would make the check pass on its own.
    ''' </summary>
    Private Function HasAllDetailsReportData(ds As DataSet, selectedParts As List(Of String)) As Boolean
        If ds Is Nothing OrElse selectedParts Is Nothing Then Return False

        For Each partKey In selectedParts
            If String.Equals(partKey, AllDetailsMasterTableName, StringComparison.OrdinalIgnoreCase) Then Continue For

            If ds.Tables.Contains(partKey) AndAlso ds.Tables(partKey).Rows.Count > 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function GetAllDetailsPartKeys() As List(Of String)
        Return New List(Of String) From {
            "Summary", "Fatora", "ReceiptIn", "ReceiptOut", "ReceiptSettlement", "Settlement",
            "Khazena", "BankMovement", "AccountMovement", "JournalGroup", "StockGroup",
            "ItemJard", "FatoraItems"
        }
    End Function

    ''' <summary>
    ''' Gives how many of the twelve text columns C0 to C11 a section uses; AddAllDetailsGridRows
    ''' receives it for filling. Sections not listed use 8.
    ''' </summary>
    Private Function GetAllDetailsColumnCount(partKey As String) As Integer
        Select Case partKey
            Case "Fatora", "ItemJard"
                Return 12
            Case "Summary", "AccountMovement"
                Return 10
            Case "FatoraItems"
                Return 10
            Case "StockGroup"
                Return 9
            Case Else
                Return 8
        End Select
    End Function

    ''' <summary>
    ''' All sections share one schema: RowKind plus twelve string columns, so every value is stored
    ''' as text whatever its source type.
    ''' </summary>
    Private Function CreateAllDetailsSectionTable(tableName As String) As DataTable
        Dim dt As New DataTable(tableName)
        dt.Columns.Add("RowKind", GetType(String))
        For i As Integer = 0 To 11
            dt.Columns.Add("C" & i.ToString(), GetType(String))
        Next
        Return dt
    End Function
End Class
