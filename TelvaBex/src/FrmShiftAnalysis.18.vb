' Flattens the form's tab grids into string-only DataTables for printing, where each row is tagged
' by RowKind as a Header, Data or Total row. One path fills a caller-supplied "all details" table
' of up to twelve cells per row: it finds a tab through GetAllDetailsTabInfo, then adds the tab's
' rows with AddAllDetailsGridRows or AddAllDetailsFatoraItemsRows. The other path builds an
' eighteen-cell table that also carries SectionTitle, through BuildDesignedReportData. It then
' binds that table to an RptShiftGridReport in BuildDesignedGridReport. Both paths read the same
' tab list and share the _shiftNumberOutput number-formatting state.
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Finds the first entry in TabPages whose Kind matches the given part key. It returns Nothing
    ''' for an unrecognised key or when no tab of that kind exists, so callers must check the
    ''' result.
    ''' </summary>
    Private Function GetAllDetailsTabInfo(partKey As String) As ShiftTabInfo
        Select Case partKey
            Case "Summary" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.Summary)
            Case "Fatora" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.Fatora)
            Case "ReceiptIn" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.Esal)
            Case "ReceiptOut" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.UserHistory)
            Case "ReceiptSettlement" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.IncomeSummary)
            Case "Settlement" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.Settlement)
            Case "Khazena" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.Khazena)
            Case "BankMovement" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.BankMovement)
            Case "AccountMovement" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.AccountMovement)
            Case "JournalGroup" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.JournalGroup)
            Case "StockGroup" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.StockGroup)
            Case "ItemJard" : Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.ItemJard)
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Writes one tab's grid as a header row, then its data rows, then an optional totals row,
    ''' using at most maxColumnCount columns. For example, with 15 printable columns and
    ''' maxColumnCount 12, the header, each data row and the totals all hold 12 cells.
    ''' </summary>
    Private Sub AddAllDetailsGridRows(dt As DataTable, info As ShiftTabInfo, maxColumnCount As Integer)
        If dt Is Nothing OrElse info Is Nothing OrElse info.View Is Nothing Then Exit Sub
        ' These two calls run before the printable column list is read, so the list reflects
        ' whatever they change on the view.
        ProtectGridColumns(info.View)
        ApplyKindSpecificGridColumns(info)
        Dim columns As List(Of GridColumn) = GetPrintableGridColumns(info.View).Take(maxColumnCount).ToList()
        If columns.Count = 0 Then Exit Sub
        Dim gridData As DataTable = CreateGridSectionData(info.View, columns)
        If gridData.Rows.Count = 0 Then Exit Sub
        ' A caption that is blank or only whitespace falls back to GetArabicCaption of the
        ' column's field name.
        AddAllDetailsRow(dt, "Header", columns.Select(Function(col) If(col.Caption.Trim() <> "", col.Caption, GetArabicCaption(col.FieldName))).ToList())
        For Each dr As DataRow In gridData.Rows
            ' The columns of gridData are read by position as C0, C1 and so on, matching the order
            ' of the columns list.
            Dim rowValues As List(Of String) = Enumerable.Range(0, columns.Count).Select(Function(col) CellText(dr, "C" & col)).ToList()
            AddAllDetailsRow(dt, "Data", rowValues)
        Next
        Dim totals As List(Of String) = GetGridSectionTotals(info.View, columns)
        ' The totals row is skipped when every total is blank, so a grid with nothing to total
        ' ends with its last data row.
        If totals.Any(Function(value) value.Trim() <> "") Then AddAllDetailsRow(dt, "Total", totals.Take(maxColumnCount).ToList())
    End Sub

    ''' <summary>
    ''' Appends the line items behind the Fatora tab as a fixed ten-column block with its own
    ''' header. It adds nothing when that tab, its view or its item rows are missing.
    ''' </summary>
    Private Sub AddAllDetailsFatoraItemsRows(dt As DataTable)
        If dt Is Nothing Then Exit Sub
        Dim info As ShiftTabInfo = TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.Fatora)
        If info Is Nothing OrElse info.View Is Nothing Then Exit Sub
        Dim itemsTable As DataTable = CreateFatoraDetailsPrintData(info.View)
        If itemsTable.Rows.Count = 0 Then Exit Sub
        AddAllDetailsRow(dt, "Header", New List(Of String) From {"رقم المستند", "نوع المستند", "المستخدم", "اسم الحساب", "الصنف", "الوحدة", "الكمية", "السعر", "الإجمالي", "ملاحظات"})
        For Each dr As DataRow In itemsTable.Rows
            AddAllDetailsRow(dt, "Data", Enumerable.Range(0, 10).Select(Function(c) CellText(dr, "C" & c)).ToList())
        Next
        Dim totalsValues As New List(Of String) From {"", "", "", "", "", "", "", "", "", ""}
        ' The totals are summed from the hidden __Legacy_C6 and __Legacy_C8 columns of the item
        ' table. They are stored at indexes 6 and 8, under the seventh and ninth header cells.
        ' Every other total cell stays blank.
        Dim qtyTotal As Decimal = itemsTable.AsEnumerable().Sum(Function(r) CDec(TelvaBex.OBJ.ToDec(r("__Legacy_C6"), Nothing)))
        totalsValues(6) = VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Quantity, qtyTotal, CStr(TelvaBex.OBJ.ToDec(qtyTotal, "n3")))
        Dim netTotal As Decimal = itemsTable.AsEnumerable().Sum(Function(r) CDec(TelvaBex.OBJ.ToDec(r("__Legacy_C8"), Nothing)))
        totalsValues(8) = VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, netTotal, CStr(TelvaBex.OBJ.ToDec(netTotal, "n3")))
        AddAllDetailsRow(dt, "Total", totalsValues)
    End Sub

    ''' <summary>
    ''' Fills cells C0 to C11 of a new row and pads any missing values with "". Values past index 11
    ''' are dropped. The table must already have RowKind and C0 to C11 columns.
    ''' </summary>
    Private Sub AddAllDetailsRow(dt As DataTable, rowKind As String, values As List(Of String))
        Dim dr As DataRow = dt.NewRow()
        dr("RowKind") = rowKind
        For i As Integer = 0 To 11
            dr("C" & i) = If(i < values.Count, values(i), "")
        Next
        dt.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Binds the flattened table to the report by its TableName. Paper A5 is passed as "A5", and
    ''' any other value of paper falls back to "A4".
    ''' </summary>
    Private Function BuildDesignedGridReport(title As String, data As DataTable, paper As ShiftPrintPaper) As RptShiftGridReport
        Dim report As New RptShiftGridReport()
        report.DataSource = data
        report.DataMember = data.TableName
        ' The title and its newline are removed from the header text because the title is passed
        ' to the report as a separate argument.
        report.PrepareReport(title, BuildPrintableHeaderText(title).Replace(title & Environment.NewLine, ""), BuildPrintableFooterText(), If(paper = ShiftPrintPaper.A5, "A5", "A4"))
        If _shiftNumberOutput IsNot Nothing Then
            VelratoNumberOutputOnly.Prepare(report, _shiftNumberOutput, Nothing, Nothing)
        End If
        Return report
    End Function

    ''' <summary>
    ''' Adds each tab's section in list order. When includeFatoraDetails is set, a Fatora tab's item
    ''' details follow directly after its grid section. A Nothing entry in the list is passed over.
    ''' </summary>
    Private Function BuildDesignedReportData(infos As List(Of ShiftTabInfo), includeFatoraDetails As Boolean) As DataTable
        Dim dt As DataTable = CreateDesignedReportTable()
        For Each info In infos
            AddGridSectionRows(dt, info)
            If includeFatoraDetails AndAlso info IsNot Nothing AndAlso info.Kind = ShiftTabKind.Fatora Then
                AddFatoraDetailsSectionRows(dt, info)
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Every cell is stored as a string, so number formatting has to be done before rows are added.
    ''' </summary>
    Private Function CreateDesignedReportTable() As DataTable
        Dim dt As New DataTable("ShiftDesignedReport")
        dt.Columns.Add("SectionTitle", GetType(String))
        dt.Columns.Add("RowKind", GetType(String))
        For i As Integer = 0 To 17
            dt.Columns.Add("C" & i, GetType(String))
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Unlike the all-details path, this method has no column limit of its own. Data rows are
    ''' capped at 18 cells, and AddDesignedReportRow drops any header or total cell past index 17.
    ''' For example, a 20-column grid prints only its first 18 columns.
    ''' </summary>
    Private Sub AddGridSectionRows(dt As DataTable, info As ShiftTabInfo)
        If info Is Nothing OrElse info.View Is Nothing Then Exit Sub
        ProtectGridColumns(info.View)
        ApplyKindSpecificGridColumns(info)
        Dim columns As List(Of GridColumn) = GetPrintableGridColumns(info.View)
        If columns.Count = 0 Then Exit Sub
        Dim gridData As DataTable = CreateGridSectionData(info.View, columns)
        If gridData.Rows.Count = 0 Then Exit Sub
        AddDesignedReportRow(dt, info.Title, "Header", columns.Select(Function(col) If(col.Caption.Trim() <> "", col.Caption, GetArabicCaption(col.FieldName))).ToList())
        For Each dr As DataRow In gridData.Rows
            AddDesignedReportRow(dt, info.Title, "Data", Enumerable.Range(0, Math.Min(columns.Count, 18)).Select(Function(col) CellText(dr, "C" & col)).ToList())
        Next
        Dim totals As List(Of String) = GetGridSectionTotals(info.View, columns)
        If totals.Any(Function(value) value.Trim() <> "") Then AddDesignedReportRow(dt, info.Title, "Total", totals)
    End Sub

    Private Sub AddFatoraDetailsSectionRows(dt As DataTable, info As ShiftTabInfo)
        If info Is Nothing OrElse info.View Is Nothing Then Exit Sub
        Dim fatoraDetailsTable As DataTable = CreateFatoraDetailsPrintData(info.View)
        If fatoraDetailsTable.Rows.Count = 0 Then Exit Sub
        Dim headerValues As New List(Of String) From {"رقم المستند", "نوع المستند", "المستخدم", "اسم الحساب", "الصنف", "الوحدة", "الكمية", "السعر", "الإجمالي", "ملاحظات"}
        ' The suffix gives the item details a SectionTitle that differs from the grid section of
        ' the same tab.
        Dim sectionTitle As String = info.Title & " - تفاصيل الأصناف"
        AddDesignedReportRow(dt, sectionTitle, "Header", headerValues)
        For Each dr As DataRow In fatoraDetailsTable.Rows
            AddDesignedReportRow(dt, sectionTitle, "Data", Enumerable.Range(0, 10).Select(Function(c) CellText(dr, "C" & c)).ToList())
        Next
        Dim totalsValues As New List(Of String)
        For i As Integer = 0 To 9
            totalsValues.Add("")
        Next
        Dim qtyTotal As Decimal = fatoraDetailsTable.AsEnumerable().Sum(Function(r) CDec(TelvaBex.OBJ.ToDec(r("__Legacy_C6"), Nothing)))
        totalsValues(6) = VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Quantity, qtyTotal, CStr(TelvaBex.OBJ.ToDec(qtyTotal, "n3")))
        Dim netTotal As Decimal = fatoraDetailsTable.AsEnumerable().Sum(Function(r) CDec(TelvaBex.OBJ.ToDec(r("__Legacy_C8"), Nothing)))
        totalsValues(8) = VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, netTotal, CStr(TelvaBex.OBJ.ToDec(netTotal, "n3")))
        AddDesignedReportRow(dt, sectionTitle, "Total", totalsValues)
    End Sub

    ''' <summary>
    ''' Works like AddAllDetailsRow but also sets SectionTitle, and it fills C0 to C17 instead of C0
    ''' to C11.
    ''' </summary>
    Private Sub AddDesignedReportRow(dt As DataTable, sectionTitle As String, rowKind As String, values As List(Of String))
        Dim dr As DataRow = dt.NewRow()
        dr("SectionTitle") = sectionTitle
        dr("RowKind") = rowKind
        For i As Integer = 0 To 17
            dr("C" & i) = If(i < values.Count, values(i), "")
        Next
        dt.Rows.Add(dr)
    End Sub

End Class
