' Builds a report body from a DevExpress GridView: the visible grid columns become a caption row,
' a data-bound detail row and an optional totals row, each spread across the report's printable
' width. FillDetailsFromGridView copies the grid's data rows into a DataTable, using display text
' for ordinary columns and raw values for image columns. It merges each row with the first row of
' a separate header table and binds the report to the result. Cell widths are proportional weights
' taken from grid column widths, with image columns widened, and BeforePrint handlers resize rows,
' pictures and tables at print time. FixTotals separately repositions named total and caption
' controls inside their table cell, and bands, styles and handlers are found by name or Tag marker
' so a repeated fill reuses them.
Imports System.Data
Imports System.Drawing
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.Data
Imports System.ComponentModel
Imports System.Globalization

Public Module RptFatoraFromGrid

    ''' <summary>
    ''' Integer column added to the summary copy of the grid data; the group header band groups on
    ''' this field name.
    ''' </summary>
    Private Const GroupKeyField As String = "__grp__"

    ''' <summary>
    ''' Multiplier applied to an image column's grid width when computing cell weights, so pictures
    ''' get more of the row than their grid width alone would give.
    ''' </summary>
    Private ReadOnly ImageWeightBoost As Double = 2.2

    ''' <summary>
    ''' Row heights in report units used by DetailBand_BeforePrint: the taller one when the current
    ''' record holds any image value, the shorter one otherwise.
    ''' </summary>
    Private ReadOnly ImageMinRowHeight As Single = 110.0!
    Private ReadOnly DetailMinRowHeight As Single = 28.0!
    ''' <summary>
    ''' Fixed row heights for the caption and totals tables; each band takes its height from its
    ''' table.
    ''' </summary>
    Private ReadOnly HeaderMinHeight As Single = 40.0!
    Private ReadOnly FooterMinHeight As Single = 34.0!

    ''' <summary>
    ''' Rebuilds the report's grid header, detail and footer bands from gridView1's visible columns
    ''' and data rows, and binds the report to those rows merged with the first row of
    ''' ReportDetailsDT. Entries of hideColumnsByName are matched, trimmed and case-insensitively,
    ''' against each column's Name, FieldName or derived data column name. Existing bands are found
    ''' by name and emptied before they are refilled.
    ''' </summary>
    Public Sub FillDetailsFromGridView(
        rpt As XtraReport,
        gridView1 As GridView,
        ReportDetailsDT As DataTable,
        Optional hideColumnsByName As String() = Nothing)

        If rpt Is Nothing Then Throw New ArgumentNullException(NameOf(rpt))
        If gridView1 Is Nothing Then Throw New ArgumentNullException(NameOf(gridView1))
        If gridView1.GridControl Is Nothing Then Throw New InvalidOperationException("gridView1.GridControl = Nothing")
        If ReportDetailsDT Is Nothing Then Throw New ArgumentNullException(NameOf(ReportDetailsDT))

        ' Detail bands are set to a single column before any width is used, so the detail table
        ' spans the whole printable width rather than one column slot.
        ForceSingleColumnEverywhere(rpt)

        Dim printableW As Single = GetPrintableWidthSafe(rpt)
        ' Narrow pages shrink all fonts by a quarter: with the 500 fallback width, header and
        ' footer go from 11 to 8.25 and detail from 10 to 7.5.
        Dim fontScale As Single = If(printableW < 550, 0.75F, 1.0F)

        Dim cols As List(Of GridColumn) = GetVisibleColumns(gridView1, hideColumnsByName)
        If cols.Count = 0 Then Throw New InvalidOperationException("لا توجد أعمدة ظاهرة في GridView.")

        Dim headerFont As Single = 11.0F * fontScale
        Dim detailFont As Single = 10.0F * fontScale
        Dim footerFont As Single = 11.0F * fontScale

        ' More than nine columns takes 0.8 more off each size, floored at 7 for header and footer
        ' and 6.5 for detail; at 0.75 scale the detail size becomes 6.7, still above its floor.
        If cols.Count > 9 Then
            headerFont = Math.Max(7.0F, headerFont - 0.8F)
            detailFont = Math.Max(6.5F, detailFont - 0.8F)
            footerFont = Math.Max(7.0F, footerFont - 0.8F)
        End If

        ' Image detection runs before the tables are built because it decides both the DataTable
        ' column types and which cells get picture boxes.
        Dim imageCols As HashSet(Of String) = DetectImageColumns(gridView1, cols)

        ' Two copies are built: the one with the group key only feeds the footer totals, and the
        ' plain one is merged into the report's data source.
        Dim gridSummaryDT As DataTable = BuildDataTableFromGrid(gridView1, cols, imageCols, addGroupKey:=True)
        Dim gridDT As DataTable = BuildDataTableFromGrid(gridView1, cols, imageCols, addGroupKey:=False)
        ' Names are recorded before merging because MergeHeaderAndGrid renames clashing columns
        ' inside gridDT itself; comparing position by position afterwards yields the old-to-new
        ' map, e.g. Total to Total_Grid.
        Dim gridNames As New List(Of String)
        For Each dc As DataColumn In gridDT.Columns
            gridNames.Add(dc.ColumnName)
        Next
        Dim mergedDT As DataTable = MergeHeaderAndGrid(ReportDetailsDT, gridDT)
        Dim renamed As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To gridNames.Count - 1
            If gridDT.Columns(i).ColumnName <> gridNames(i) Then renamed(gridNames(i)) = gridDT.Columns(i).ColumnName
        Next

        ' The merged table, not the grid, is the data source, so every detail record also carries
        ' the header table's first-row values.
        rpt.DataSource = mergedDT
        rpt.DataMember = mergedDT.TableName

        EnsureZebraStyles(rpt)

        ' An existing band named GridColumnsHeaderBand is reused and cleared, so repeated calls do
        ' not stack caption tables.
        Dim ghBand As GroupHeaderBand = EnsureGridColumnsHeaderBand(rpt)
        ghBand.Controls.Clear()
        ghBand.CanGrow = True
        ' RepeatEveryPage reprints the column captions at the top of each page the detail rows run
        ' onto.
        ghBand.RepeatEveryPage = True
        ghBand.Padding = New PaddingInfo(0, 0, 0, 0, 100.0F)

        ghBand.GroupFields.Clear()
        ghBand.GroupFields.Add(New GroupField(GroupKeyField, XRColumnSortOrder.Ascending))

        Dim headerTable As XRTable = CreateHeaderTable_Modern(printableW, cols, headerFont, imageCols)
        headerTable.LocationF = New PointF(0, 0)
        headerTable.WidthF = printableW
        ghBand.HeightF = headerTable.HeightF
        ghBand.Controls.Add(headerTable)

        Dim det As DetailBand = GetPreferredDetailBand(rpt)
        det.Controls.Clear()
        det.CanGrow = True
        det.KeepTogether = False
        det.Padding = New PaddingInfo(0, 0, 0, 0, 100.0F)

        ' The per-row height check reads values from the merged data source, so image column names
        ' must be translated to their renamed form as well.
        Dim rowImageCols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each ic As String In imageCols
            rowImageCols.Add(If(renamed.ContainsKey(ic), renamed(ic), ic))
        Next
        Dim ctx = New DynamicRowContext(rowImageCols)
        ' The detail table is built with the grid's own names in its bindings and then rebound,
        ' which keeps the table builder independent of merge renaming.
        Dim detailTable As XRTable = CreateDetailTable_Modern(printableW, cols, detailFont, imageCols, ctx)
        RebindRenamedColumns(detailTable, renamed)
        detailTable.LocationF = New PointF(0, 0)
        detailTable.WidthF = printableW

        ' These names refer to the styles EnsureZebraStyles added above, giving alternating row
        ' backgrounds.
        detailTable.OddStyleName = "SAP_OddRow"
        detailTable.EvenStyleName = "SAP_EvenRow"

        det.Controls.Add(detailTable)

        ' The band's BeforePrint handler resizes the row for each record, using the table that
        ' CreateDetailTable_Modern stored in ctx.
        AttachDynamicRowHeight(det, ctx)

        Dim gf As GroupFooterBand = EnsureGridFooterBand(rpt)
        gf.Controls.Clear()
        gf.CanGrow = True
        gf.KeepTogether = True
        ' The footer gets the header's Level so both bands belong to the same group.
        gf.Level = ghBand.Level
        gf.Padding = New PaddingInfo(0, 0, 0, 0, 100.0F)

        ' Nothing comes back when the grid has no data rows or no visible column has an active
        ' summary; the footer is then hidden and collapsed to zero height.
        Dim footerTable As XRTable = CreateGridFooterTable_FromDataTable(printableW, cols, footerFont, imageCols, gridSummaryDT)
        If footerTable IsNot Nothing Then
            footerTable.LocationF = New PointF(0, 0)
            footerTable.WidthF = printableW
            gf.Visible = True
            gf.HeightF = footerTable.HeightF
            gf.Controls.Add(footerTable)
        Else
            gf.Visible = False
            gf.HeightF = 0
        End If

        ' Widths set above use the page size at build time; these handlers move each table to x 0
        ' and the printable width current when it prints.
        AttachTableFullWidth(rpt, headerTable)
        AttachTableFullWidth(rpt, detailTable)
        If footerTable IsNot Nothing Then AttachTableFullWidth(rpt, footerTable)

        ' Fonts are applied again to every cell after building, replacing the builders'
        ' table-level fonts with the final sizes.
        ApplyTableFont(headerTable, headerFont, bold:=True)
        ApplyTableFont(detailTable, detailFont, bold:=False)
        If footerTable IsNot Nothing Then ApplyTableFont(footerTable, footerFont, bold:=True)

        ' Final pass pulls every control in every band, designer-placed ones included, back inside
        ' the printable width.
        ClampAllBandsToPrintableWidth(rpt)
    End Sub

    ''' <summary>
    ''' Public entry point for laying out the total value and caption controls; a null report does
    ''' nothing.
    ''' </summary>
    Public Sub FixTotals(rpt As XtraReport)
        If rpt Is Nothing Then Return
        FixTotalsInsideTableCell(rpt)
    End Sub

    Private Sub FixTotalsInsideTableCell(rpt As XtraReport)
        If rpt Is Nothing Then Return

        ' Values and captions are paired by position in these arrays, and again by the explicit
        ' mapping inside FixTotalsLayoutInsideCell.
        Dim totalValueNames() As String = {"XrFatoraTotal", "XrAlkhasm", "XrFatoraAlsafy"}
        Dim totalCaptionNames() As String = {"XrLabel14", "XrLabelAlkhasm", "XrLabelAlsafy"}

        ' The totals cell is found by its own name first, then as the table cell that directly
        ' holds XrFatoraTotal; if neither exists the method does nothing.
        Dim cell As XRTableCell =
            TryCast(FindControlDeep(rpt, "XrTableTotal"), XRTableCell)

        If cell Is Nothing Then
            Dim v = FindControlDeep(rpt, "XrFatoraTotal")
            If v IsNot Nothing Then cell = TryCast(v.Parent, XRTableCell)
        End If

        If cell Is Nothing Then Exit Sub

        ' A width of 5 or less is treated as not yet laid out, so layout waits for the cell's
        ' BeforePrint; the FIX_TOTALS tag keeps it to one handler however often FixTotals runs.
        If cell.WidthF <= 5 Then
            If cell.Tag Is Nothing OrElse Not String.Equals(Convert.ToString(cell.Tag), "FIX_TOTALS", StringComparison.OrdinalIgnoreCase) Then
                cell.Tag = "FIX_TOTALS"
                AddHandler cell.BeforePrint,
                Sub(s, e)
                    FixTotalsLayoutInsideCell(DirectCast(s, XRTableCell), totalValueNames, totalCaptionNames)
                End Sub
            End If
        Else
            FixTotalsLayoutInsideCell(cell, totalValueNames, totalCaptionNames)
        End If
    End Sub

    ''' <summary>
    ''' Stacks the three value controls at fixed tops of 0, 25 and 50 units times the scale,
    ''' right-aligns each inside the cell, then puts each caption just left of its paired value.
    ''' Example: a 600-wide cell gives scale 1 and right padding 6, so a 100-wide value lands at x
    ''' 494 and an 80-wide caption at 494 - 2 - 80 = 412.
    ''' </summary>
    Private Sub FixTotalsLayoutInsideCell(
    cell As XRTableCell,
    valueNames() As String,
    capNames() As String)

        If cell Is Nothing Then Exit Sub

        Dim cellW As Single = cell.WidthF
        If cellW <= 5 Then Exit Sub

        ' The scale comes from the cell width, with the same 550 threshold FillDetailsFromGridView
        ' applies to the page width.
        Dim fontScale As Single = If(cellW < 550, 0.75F, 1.0F)
        Dim rightPad As Single = 6.0F * fontScale

        Dim totalTopByName As New Dictionary(Of String, Single)(StringComparer.OrdinalIgnoreCase) From {
        {"XrFatoraTotal", 0},
        {"XrAlkhasm", 25 * fontScale},
        {"XrFatoraAlsafy", 50 * fontScale}
    }

        Dim capTopByName As New Dictionary(Of String, Single)(StringComparer.OrdinalIgnoreCase) From {
        {"XrLabel14", 0},
        {"XrLabelAlkhasm", 25 * fontScale},
        {"XrLabelAlsafy", 50 * fontScale}
    }

        For Each nm In valueNames

            Dim v As XRControl = FindChildByName(cell, nm)
            If v Is Nothing Then Continue For

            ' Only the top comes from the table; x is always computed from the cell's right edge
            ' and clamped at 0 when the control is wider than the space left.
            If totalTopByName.ContainsKey(nm) Then
                v.LocationFloat = New PointF(v.LocationFloat.X, totalTopByName(nm))
            End If

            Dim newX As Single = cellW - rightPad - v.WidthF
            If newX < 0 Then newX = 0
            v.LocationFloat = New PointF(newX, v.LocationFloat.Y)
            v.Visible = True
        Next

        For Each nm In capNames

            Dim cap As XRControl = FindChildByName(cell, nm)
            If cap Is Nothing Then Continue For

            If capTopByName.ContainsKey(nm) Then
                cap.LocationFloat = New PointF(cap.LocationFloat.X, capTopByName(nm))
            End If

            Dim pairName As String

            ' Any caption name other than the first two pairs with XrFatoraAlsafy.
            If String.Equals(nm, "XrLabel14", StringComparison.OrdinalIgnoreCase) Then
                pairName = "XrFatoraTotal"
            ElseIf String.Equals(nm, "XrLabelAlkhasm", StringComparison.OrdinalIgnoreCase) Then
                pairName = "XrAlkhasm"
            Else
                pairName = "XrFatoraAlsafy"
            End If

            Dim total As XRControl = FindChildByName(cell, pairName)

            If total IsNot Nothing Then
                Dim newX As Single = total.LocationFloat.X - (2.0F * fontScale) - cap.WidthF
                If newX < 0 Then newX = 0
                cap.LocationFloat = New PointF(newX, cap.LocationFloat.Y)
            Else
                ' With no paired value present, the caption keeps clear of a scaled 110-unit strip
                ' on the right where the value would sit; Max keeps x from going negative.
                Dim pctW As Single = 110.0F * fontScale
                Dim newX2 As Single = Math.Max(0, cellW - rightPad - cap.WidthF - pctW)
                cap.LocationFloat = New PointF(newX2, cap.LocationFloat.Y)
            End If

            cap.Visible = True
        Next

        ' Last step fits every control inside the cell width, narrowing any that is wider than the
        ' cell rather than leaving it overflowing.
        For Each c As XRControl In cell.Controls
            ClampControlRecursive(c, cellW, fontScale)
        Next

    End Sub

    ''' <summary>
    ''' Searches only the direct children of parent, case-insensitively by name, and returns the
    ''' first match.
    ''' </summary>
    Private Function FindChildByName(parent As XRControl, name As String) As XRControl
        If parent Is Nothing OrElse parent.Controls Is Nothing Then Return Nothing
        For Each c As XRControl In parent.Controls
            If c IsNot Nothing AndAlso String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) Then
                Return c
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first search over every band and its nested controls in band order; the first
    ''' case-insensitive name match wins, so a duplicate name in a later band is never reached.
    ''' </summary>
    Private Function FindControlDeep(report As XtraReport, name As String) As XRControl
        If report Is Nothing Then Return Nothing
        For Each b As Band In report.Bands
            Dim found As XRControl = FindControlDeepInContainer(b, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only bands are searched; any other argument yields Nothing.
    ''' </summary>
    Private Function FindControlDeepInContainer(container As Object, name As String) As XRControl
        Dim b As Band = TryCast(container, Band)
        If b Is Nothing OrElse b.Controls Is Nothing Then Return Nothing

        For Each c As XRControl In b.Controls
            Dim found As XRControl = FindControlDeepInControl(c, name)
            If found IsNot Nothing Then Return found
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The control itself is checked before its children, so a matching container is returned ahead
    ''' of any matching descendant.
    ''' </summary>
    Private Function FindControlDeepInControl(ctrl As XRControl, name As String) As XRControl
        If ctrl Is Nothing Then Return Nothing
        If String.Equals(ctrl.Name, name, StringComparison.OrdinalIgnoreCase) Then Return ctrl
        If ctrl.Controls Is Nothing OrElse ctrl.Controls.Count = 0 Then Return Nothing

        For Each cc As XRControl In ctrl.Controls
            Dim found As XRControl = FindControlDeepInControl(cc, name)
            If found IsNot Nothing Then Return found
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The FULLWIDTH tag keeps a second call for the same table from adding a second handler; the
    ''' handler reads the printable width from rpt each time the table prints.
    ''' </summary>
    Private Sub AttachTableFullWidth(rpt As XtraReport, t As XRTable)
        If rpt Is Nothing OrElse t Is Nothing Then Return
        If t.Tag IsNot Nothing AndAlso String.Equals(Convert.ToString(t.Tag), "FULLWIDTH", StringComparison.OrdinalIgnoreCase) Then Return
        t.Tag = "FULLWIDTH"
        AddHandler t.BeforePrint,
         Sub(s, e)
             Dim tbl As XRTable = DirectCast(s, XRTable)
             Dim w As Single = GetPrintableWidthSafe(rpt)
             tbl.LocationF = New PointF(0, tbl.LocationF.Y)
             tbl.WidthF = w
         End Sub
    End Sub

    ''' <summary>
    ''' Computes the printable width once and pushes it into every detail band found at any depth.
    ''' </summary>
    Private Sub ForceSingleColumnEverywhere(rpt As XtraReport)
        If rpt Is Nothing Then Return
        Dim w As Single = GetPrintableWidthSafe(rpt)

        For Each b As Band In rpt.Bands
            ApplySingleColumnOnBandRecursive(b, w)
        Next
    End Sub

    Private Sub ApplySingleColumnOnBandRecursive(b As Band, printableW As Single)
        If b Is Nothing Then Return

        Dim d As DetailBand = TryCast(b, DetailBand)
        If d IsNot Nothing Then
            ' An exception from any setting is swallowed, and the assignments after it in this
            ' block are then skipped.
            Try
                d.MultiColumn.Mode = MultiColumnMode.None
                d.MultiColumn.ColumnCount = 1
                d.MultiColumn.ColumnSpacing = 0
                d.MultiColumn.ColumnWidth = printableW
            Catch
            End Try
        End If

        ' Detail bands inside a nested detail report and inside sub-bands are reached by
        ' recursion.
        Dim drb As DetailReportBand = TryCast(b, DetailReportBand)
        If drb IsNot Nothing AndAlso drb.Bands IsNot Nothing Then
            For Each sb As Band In drb.Bands
                ApplySingleColumnOnBandRecursive(sb, printableW)
            Next
        End If

        If b.SubBands IsNot Nothing AndAlso b.SubBands.Count > 0 Then
            For Each sb As SubBand In b.SubBands
                ApplySingleColumnOnBandRecursive(sb, printableW)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Page width minus left and right margins, e.g. 850 - 100 - 100 = 650; a null report or a
    ''' non-positive result falls back to 500.
    ''' </summary>
    Private Function GetPrintableWidthSafe(rpt As XtraReport) As Single
        If rpt Is Nothing Then Return 500.0F
        Dim w As Single = CSng(rpt.PageWidth - rpt.Margins.Left - rpt.Margins.Right)
        If w <= 0 Then w = 500.0F
        Return w
    End Function

    ''' <summary>
    ''' A new font is built for the table and for each cell; null rows or cells are skipped.
    ''' </summary>
    Private Sub ApplyTableFont(t As XRTable, fontSize As Single, bold As Boolean)
        If t Is Nothing Then Return
        t.Font = New Font("Segoe UI", fontSize, If(bold, FontStyle.Bold, FontStyle.Regular))
        If t.Rows Is Nothing Then Return
        For Each r As XRTableRow In t.Rows
            If r Is Nothing OrElse r.Cells Is Nothing Then Continue For
            For Each c As XRTableCell In r.Cells
                If c Is Nothing Then Continue For
                c.Font = New Font("Segoe UI", fontSize, If(bold, FontStyle.Bold, FontStyle.Regular))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Starts from view.VisibleColumns and drops any column that is hidden, has a negative visible
    ''' index, or whose trimmed Name, FieldName or SafeColumnName is in the hide list; blank hide
    ''' entries are ignored. The result is ordered by VisibleIndex, which sets the left-to-right
    ''' cell order in all three tables.
    ''' </summary>
    Private Function GetVisibleColumns(view As GridView, hideCols As IEnumerable(Of String)) As List(Of GridColumn)
        Dim hide As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If hideCols IsNot Nothing Then
            For Each h As String In hideCols
                Dim key As String = NormalizeKey(h)
                If key <> "" Then hide.Add(key)
            Next
        End If

        Dim result As New List(Of GridColumn)
        For Each c As GridColumn In view.VisibleColumns
            If c Is Nothing OrElse (Not c.Visible) OrElse c.VisibleIndex < 0 Then Continue For

            Dim n1 = NormalizeKey(c.Name)
            Dim n2 = NormalizeKey(c.FieldName)
            Dim n3 = NormalizeKey(SafeColumnName(c))

            If hide.Contains(n1) OrElse hide.Contains(n2) OrElse hide.Contains(n3) Then Continue For
            result.Add(c)
        Next

        result.Sort(Function(a, b2) a.VisibleIndex.CompareTo(b2.VisibleIndex))
        Return result
    End Function

    ''' <summary>
    ''' Only expressions that are one bracketed field name match: brackets are trimmed from both
    ''' ends and the rest looked up, so [Total] becomes [Total_Grid] when that rename was made. The
    ''' cell and its direct children are checked, which covers the picture boxes in image cells.
    ''' </summary>
    Private Sub RebindRenamedColumns(t As XRTable, renamed As Dictionary(Of String, String))
        If renamed.Count = 0 Then Return
        For Each row As XRTableRow In t.Rows
            For Each cell As XRTableCell In row.Cells
                Dim targets As New List(Of XRControl) From {cell}
                For Each child As XRControl In cell.Controls
                    targets.Add(child)
                Next
                For Each c As XRControl In targets
                    For Each eb As ExpressionBinding In c.ExpressionBindings
                        Dim key As String = eb.Expression.Trim("["c, "]"c)
                        If renamed.ContainsKey(key) Then eb.Expression = "[" & renamed(key) & "]"
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Null becomes an empty string, which never matches a hide entry because blank entries are not
    ''' added.
    ''' </summary>
    Private Function NormalizeKey(s As String) As String
        If s Is Nothing Then Return ""
        Return s.Trim()
    End Function

    ''' <summary>
    ''' Data column name for a grid column: FieldName, else Name, else Col plus the absolute index,
    ''' e.g. Col3. Every DataTable, weight lookup and binding in this module uses this name.
    ''' </summary>
    Private Function SafeColumnName(c As GridColumn) As String
        Dim n As String = If(String.IsNullOrWhiteSpace(c.FieldName), c.Name, c.FieldName)
        If String.IsNullOrWhiteSpace(n) Then n = "Col" & c.AbsoluteIndex.ToString(CultureInfo.InvariantCulture)
        Return n
    End Function

    ''' <summary>
    ''' Returns the group header band named GridColumnsHeaderBand, or adds a new one at level 0.
    ''' </summary>
    Private Function EnsureGridColumnsHeaderBand(rpt As XtraReport) As GroupHeaderBand
        For Each b As Band In rpt.Bands
            Dim g As GroupHeaderBand = TryCast(b, GroupHeaderBand)
            If g IsNot Nothing AndAlso g.Name = "GridColumnsHeaderBand" Then Return g
        Next

        Dim nb As New GroupHeaderBand()
        nb.Name = "GridColumnsHeaderBand"
        nb.Level = 0
        rpt.Bands.Add(nb)
        Return nb
    End Function

    ''' <summary>
    ''' Same find-or-create pattern for the footer band named GridFooterBand; its Level is set later
    ''' by the caller.
    ''' </summary>
    Private Function EnsureGridFooterBand(rpt As XtraReport) As GroupFooterBand
        For Each b As Band In rpt.Bands
            Dim g As GroupFooterBand = TryCast(b, GroupFooterBand)
            If g IsNot Nothing AndAlso g.Name = "GridFooterBand" Then Return g
        Next

        Dim nb As New GroupFooterBand()
        nb.Name = "GridFooterBand"
        rpt.Bands.Add(nb)
        Return nb
    End Function

    ''' <summary>
    ''' Prefers a detail band named Detail1 in any case, then any detail band, and creates Detail1
    ''' only when the report has none.
    ''' </summary>
    Private Function GetPreferredDetailBand(rpt As XtraReport) As DetailBand
        For Each b As Band In rpt.Bands
            Dim d As DetailBand = TryCast(b, DetailBand)
            If d IsNot Nothing AndAlso String.Equals(d.Name, "Detail1", StringComparison.OrdinalIgnoreCase) Then
                Return d
            End If
        Next
        Dim existing As DetailBand = TryCast(rpt.Bands.GetBandByType(GetType(DetailBand)), DetailBand)
        If existing IsNot Nothing Then Return existing

        Dim nd As New DetailBand()
        nd.Name = "Detail1"
        rpt.Bands.Add(nd)
        Return nd
    End Function


    ''' <summary>
    ''' Adds the odd and even row styles only when absent, so repeated fills do not grow the style
    ''' sheet; odd rows are white and even rows faintly grey, both with dark grey text.
    ''' </summary>
    Private Sub EnsureZebraStyles(rpt As XtraReport)
        If Not StyleExists(rpt, "SAP_OddRow") Then
            Dim s1 As New XRControlStyle()
            s1.Name = "SAP_OddRow"
            s1.BackColor = Color.White
            s1.ForeColor = Color.FromArgb(35, 35, 35)
            rpt.StyleSheet.Add(s1)
        End If

        If Not StyleExists(rpt, "SAP_EvenRow") Then
            Dim s2 As New XRControlStyle()
            s2.Name = "SAP_EvenRow"
            s2.BackColor = Color.FromArgb(250, 251, 252)
            s2.ForeColor = Color.FromArgb(35, 35, 35)
            rpt.StyleSheet.Add(s2)
        End If
    End Sub

    Private Function StyleExists(rpt As XtraReport, styleName As String) As Boolean
        For Each st As XRControlStyle In rpt.StyleSheet
            If String.Equals(st.Name, styleName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Carries state from build time to print time: the image column names as they appear in the
    ''' data source, and the detail table whose height changes per record. It rides on the detail
    ''' band's Tag.
    ''' </summary>
    Private Class DynamicRowContext
        Public Property Table As XRTable
        Public ReadOnly ImageCols As HashSet(Of String)
        Public Sub New(imgs As HashSet(Of String))
            ImageCols = imgs
        End Sub
    End Class

    ''' <summary>
    ''' Removing the handler before adding it keeps one subscription when the same band is filled
    ''' more than once; the new context replaces the old one in Tag.
    ''' </summary>
    Private Sub AttachDynamicRowHeight(band As DetailBand, ctx As DynamicRowContext)
        RemoveHandler band.BeforePrint, AddressOf DetailBand_BeforePrint
        band.Tag = ctx
        AddHandler band.BeforePrint, AddressOf DetailBand_BeforePrint
    End Sub

    ''' <summary>
    ''' Runs for each detail record and sets band, table and first row to the same height, 110 when
    ''' any image column holds a value and 28 otherwise.
    ''' </summary>
    Private Sub DetailBand_BeforePrint(sender As Object, e As CancelEventArgs)
        Dim band As DetailBand = DirectCast(sender, DetailBand)
        Dim ctx As DynamicRowContext = TryCast(band.Tag, DynamicRowContext)
        If ctx Is Nothing OrElse ctx.Table Is Nothing Then Return

        Dim hasImage As Boolean = False

        If ctx.ImageCols IsNot Nothing AndAlso ctx.ImageCols.Count > 0 Then
            For Each imgCol As String In ctx.ImageCols
                Dim v As Object = band.Report.GetCurrentColumnValue(imgCol)
                If v IsNot Nothing AndAlso v IsNot DBNull.Value Then
                    ' Byte arrays count only when non-empty; any other non-null value, such as an
                    ' Image, counts as an image.
                    If TypeOf v Is Byte() Then
                        If DirectCast(v, Byte()).Length > 0 Then
                            hasImage = True
                            Exit For
                        End If
                    Else
                        hasImage = True
                        Exit For
                    End If
                End If
            Next
        End If

        Dim hF As Single = If(hasImage, ImageMinRowHeight, DetailMinRowHeight)

        band.HeightF = hF
        ctx.Table.HeightF = hF

        If ctx.Table.Rows.Count > 0 Then
            ctx.Table.Rows(0).HeightF = hF
        End If
    End Sub


    ''' <summary>
    ''' Samples at most the first 30 data rows; a column is an image column if any sampled cell
    ''' holds an Image or byte array. With no data rows the upper bound is -1 and the set stays
    ''' empty.
    ''' </summary>
    Private Function DetectImageColumns(view As GridView, cols As List(Of GridColumn)) As HashSet(Of String)
        Dim imgs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim maxR As Integer = Math.Min(30, view.DataRowCount) - 1

        For r As Integer = 0 To maxR
            For Each c As GridColumn In cols
                If IsImageValue(view.GetRowCellValue(r, c)) Then imgs.Add(SafeColumnName(c))
            Next
        Next
        Return imgs
    End Function

    Private Function IsImageValue(v As Object) As Boolean
        If v Is Nothing OrElse v Is DBNull.Value Then Return False
        If TypeOf v Is Image Then Return True
        If TypeOf v Is Byte() Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Copies the grid's data rows into a table with one column per SafeColumnName: image columns
    ''' keep raw values as Object, and all others hold the grid's display text, so the grid's
    ''' formatting is what prints. Grid columns sharing a name share one data column, and the later
    ''' one's value is written last.
    ''' </summary>
    Private Function BuildDataTableFromGrid(view As GridView, cols As List(Of GridColumn), imageCols As HashSet(Of String), addGroupKey As Boolean) As DataTable
        Dim dt As New DataTable("GridDT")
        If addGroupKey Then dt.Columns.Add(GroupKeyField, GetType(Integer))

        For Each c As GridColumn In cols
            Dim cn As String = SafeColumnName(c)
            If Not dt.Columns.Contains(cn) Then
                dt.Columns.Add(cn, If(imageCols.Contains(cn), GetType(Object), GetType(String)))
            End If
        Next

        ' Data row handles run from 0 to DataRowCount - 1, so only data rows become report rows.
        For r As Integer = 0 To view.DataRowCount - 1
            Dim row As DataRow = dt.NewRow()
            ' Every row gets key 1, so all rows fall into a single group.
            If addGroupKey Then row(GroupKeyField) = 1

            For Each c As GridColumn In cols
                Dim cn As String = SafeColumnName(c)

                If imageCols.Contains(cn) Then
                    Dim v As Object = view.GetRowCellValue(r, c)
                    ' A null raw image value is stored as DBNull.
                    row(cn) = If(v Is Nothing, DBNull.Value, v)
                Else
                    ' A null display text is stored as an empty string.
                    row(cn) = If(view.GetRowCellDisplayText(r, c), "")
                End If
            Next

            dt.Rows.Add(row)
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Takes columns from the header table, then the grid table; a grid column whose name is taken
    ''' becomes name_Grid, then name_Grid2, name_Grid3 and so on, and is renamed in gridDT too so
    ''' the row copy below finds it. Only the header table's first row is used, copied into every
    ''' output row.
    ''' </summary>
    Private Function MergeHeaderAndGrid(fatoraDT As DataTable, gridDT As DataTable) As DataTable
        Dim merged As New DataTable("FatoraWithGrid")

        For Each col As DataColumn In fatoraDT.Columns
            If Not merged.Columns.Contains(col.ColumnName) Then
                merged.Columns.Add(col.ColumnName, col.DataType)
            End If
        Next

        For Each col As DataColumn In gridDT.Columns
            If Not merged.Columns.Contains(col.ColumnName) Then
                merged.Columns.Add(col.ColumnName, col.DataType)
            Else
                Dim base As String = col.ColumnName & "_Grid"
                Dim i As Integer = 2
                While merged.Columns.Contains(base)
                    base = col.ColumnName & "_Grid" & i.ToString()
                    i += 1
                End While
                merged.Columns.Add(base, col.DataType)
                col.ColumnName = base
            End If
        Next

        ' An empty header table leaves every header column DBNull in every row.
        Dim headerRow As DataRow = If(fatoraDT.Rows.Count > 0, fatoraDT.Rows(0), Nothing)

        ' With no grid rows, one row holding only the header values is returned so the report
        ' still has a record to print.
        If gridDT.Rows.Count = 0 Then
            Dim rowOnly As DataRow = merged.NewRow()
            If headerRow IsNot Nothing Then
                For Each col As DataColumn In fatoraDT.Columns
                    rowOnly(col.ColumnName) = headerRow(col.ColumnName)
                Next
            End If
            merged.Rows.Add(rowOnly)
            Return merged
        End If

        For Each gr As DataRow In gridDT.Rows
            Dim rMerge As DataRow = merged.NewRow()
            If headerRow IsNot Nothing Then
                For Each col As DataColumn In fatoraDT.Columns
                    rMerge(col.ColumnName) = headerRow(col.ColumnName)
                Next
            End If
            For Each gcol As DataColumn In gridDT.Columns
                rMerge(gcol.ColumnName) = gr(gcol.ColumnName)
            Next
            merged.Rows.Add(rMerge)
        Next

        Return merged
    End Function

    ''' <summary>
    ''' Grid width floored at 1, boosted for image columns. Example: widths 100 and 50 plus a
    ''' 60-wide image column give weights 100, 50 and 132.
    ''' </summary>
    Private Function GetColWeight(c As GridColumn, imageCols As HashSet(Of String)) As Double
        Dim w As Double = Math.Max(1, CDbl(c.Width))
        Dim cn As String = SafeColumnName(c)
        If imageCols.Contains(cn) Then w = w * ImageWeightBoost
        Return w
    End Function

    ''' <summary>
    ''' Sum of all weights, at least 1 so the table builders never divide by zero; the example above
    ''' sums to 282, giving cell weights of about 0.35, 0.18 and 0.47.
    ''' </summary>
    Private Function GetSumWeights(cols As List(Of GridColumn), imageCols As HashSet(Of String)) As Double
        Dim sum As Double = 0
        For Each c As GridColumn In cols
            sum += GetColWeight(c, imageCols)
        Next
        Return Math.Max(1, sum)
    End Function

    ''' <summary>
    ''' Builds one bold caption row with each column's Caption, or its FieldName when the caption is
    ''' blank; the weights match the detail and footer tables so the columns line up.
    ''' </summary>
    Private Function CreateHeaderTable_Modern(widthF As Single, cols As List(Of GridColumn), fontSize As Single, imageCols As HashSet(Of String)) As XRTable
        Dim line As Color = Color.FromArgb(205, 205, 205)
        Dim sumW As Double = GetSumWeights(cols, imageCols)

        Dim t As New XRTable()
        t.BeginInit()
        t.WidthF = widthF
        t.LocationF = New PointF(0, 0)
        t.Borders = BorderSide.None
        t.Font = New Font("Segoe UI", fontSize, FontStyle.Bold)
        t.TextAlignment = TextAlignment.MiddleCenter
        t.BackColor = Color.FromArgb(245, 246, 248)
        t.ForeColor = Color.FromArgb(40, 40, 40)

        Dim r As New XRTableRow()
        r.HeightF = HeaderMinHeight

        For Each c As GridColumn In cols
            Dim cell As New XRTableCell()
            cell.Text = If(String.IsNullOrWhiteSpace(c.Caption), c.FieldName, c.Caption)
            cell.Weight = GetColWeight(c, imageCols) / sumW
            cell.TextAlignment = TextAlignment.MiddleCenter
            cell.Padding = New PaddingInfo(6, 6, 6, 6)
            cell.Borders = BorderSide.Bottom
            cell.BorderColor = line
            cell.BorderWidth = 0.8F
            cell.Multiline = True
            cell.WordWrap = True
            r.Cells.Add(cell)
        Next

        t.Rows.Add(r)
        t.EndInit()
        t.HeightF = r.HeightF
        Return t
    End Function

    ''' <summary>
    ''' Builds the single data-bound detail row: ordinary cells bind Text to their data column, and
    ''' image cells hold a picture box bound to ImageSource instead. The table is stored in ctx for
    ''' the per-record height handler.
    ''' </summary>
    Private Function CreateDetailTable_Modern(widthF As Single, cols As List(Of GridColumn), fontSize As Single, imageCols As HashSet(Of String), ctx As DynamicRowContext) As XRTable
        Dim line As Color = Color.FromArgb(232, 232, 232)
        Dim sumW As Double = GetSumWeights(cols, imageCols)

        Dim t As New XRTable()
        t.BeginInit()
        t.WidthF = widthF
        t.LocationF = New PointF(0, 0)
        t.Borders = BorderSide.None
        t.Font = New Font("Segoe UI", fontSize, FontStyle.Regular)
        t.TextAlignment = TextAlignment.MiddleCenter
        t.ForeColor = Color.FromArgb(35, 35, 35)

        Dim r As New XRTableRow()
        r.HeightF = DetailMinRowHeight

        For Each c As GridColumn In cols
            Dim cn As String = SafeColumnName(c)

            Dim cell As New XRTableCell()
            cell.Weight = GetColWeight(c, imageCols) / sumW
            cell.TextAlignment = TextAlignment.MiddleCenter
            cell.Borders = BorderSide.Bottom
            cell.BorderColor = line
            cell.BorderWidth = 0.6F
            cell.Multiline = True
            cell.WordWrap = True

            If imageCols.Contains(cn) Then
                cell.Text = ""
                cell.Padding = New PaddingInfo(0, 0, 0, 0)

                Dim pic As New XRPictureBox()
                pic.Name = "pic_" & cn
                pic.Sizing = ImageSizeMode.ZoomImage
                pic.ImageAlignment = ImageAlignment.MiddleCenter
                pic.Borders = BorderSide.None

                ' At print time the picture becomes a square fitted inside the cell less 6 units
                ' on each side, at least 10, and centred. Example: a 120 by 110 cell gives 108 by
                ' 98, so side 98 placed at (11, 6).
                AddHandler pic.BeforePrint,
                      Sub(s, ee)
                          Dim p As XRPictureBox = DirectCast(s, XRPictureBox)
                          Dim cellRef As XRTableCell = TryCast(p.Parent, XRTableCell)
                          If cellRef Is Nothing Then Exit Sub

                          Dim pad As Single = 6
                          Dim w As Single = Math.Max(10, cellRef.WidthF - (pad * 2))
                          Dim h As Single = Math.Max(10, cellRef.HeightF - (pad * 2))

                          Dim side As Single = Math.Min(w, h)

                          p.SizeF = New SizeF(side, side)
                          p.LocationF = New PointF((cellRef.WidthF - side) / 2, (cellRef.HeightF - side) / 2)
                      End Sub

                ' The binding uses the grid name; RebindRenamedColumns rewrites it when the merge
                ' renamed the column.
                pic.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "ImageSource", "[" & cn & "]"))
                cell.Controls.Add(pic)
            Else
                cell.Padding = New PaddingInfo(6, 6, 4, 4)
                cell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & cn & "]"))
            End If

            r.Cells.Add(cell)
        Next

        t.Rows.Add(r)
        t.EndInit()
        t.HeightF = r.HeightF

        ctx.Table = t
        Return t
    End Function

    ''' <summary>
    ''' Builds the totals row from the copied data rows, or returns Nothing when there are none or
    ''' no column has an active summary. Image columns get empty cells; other cells show text from
    ''' BuildSummaryTextForColumn_FromDataTable.
    ''' </summary>
    Private Function CreateGridFooterTable_FromDataTable(
    widthF As Single,
    cols As List(Of GridColumn),
    fontSize As Single,
    imageCols As HashSet(Of String),
    dt As DataTable) As XRTable

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing

        Dim hasAnySummary As Boolean = False
        For Each c As GridColumn In cols
            If ColumnHasSummary(c) Then
                hasAnySummary = True
                Exit For
            End If
        Next
        If Not hasAnySummary Then Return Nothing

        Dim line As Color = Color.FromArgb(205, 205, 205)
        Dim sumW As Double = GetSumWeights(cols, imageCols)

        Dim t As New XRTable()
        t.BeginInit()
        t.WidthF = widthF
        t.LocationF = New PointF(0, 0)
        t.Borders = BorderSide.None
        t.Font = New Font("Segoe UI", fontSize, FontStyle.Bold)
        t.TextAlignment = TextAlignment.MiddleCenter
        t.BackColor = Color.FromArgb(243, 244, 246)
        t.ForeColor = Color.FromArgb(35, 35, 35)

        Dim r As New XRTableRow()
        r.HeightF = FooterMinHeight

        For Each c As GridColumn In cols
            Dim cn As String = SafeColumnName(c)

            Dim cell As New XRTableCell()
            cell.Weight = GetColWeight(c, imageCols) / sumW
            cell.TextAlignment = TextAlignment.MiddleCenter
            cell.Padding = New PaddingInfo(6, 6, 6, 6)
            cell.Borders = BorderSide.Top
            cell.BorderColor = line
            cell.BorderWidth = 1.0F

            If imageCols.Contains(cn) Then
                cell.Text = ""
            Else
                cell.Text = BuildSummaryTextForColumn_FromDataTable(c, dt, cn)
            End If

            r.Cells.Add(cell)
        Next

        t.Rows.Add(r)
        t.EndInit()
        t.HeightF = r.HeightF
        Return t
    End Function

    ''' <summary>
    ''' True when any of the column's summary items is a GridSummaryItem with a type other than
    ''' None.
    ''' </summary>
    Private Function ColumnHasSummary(col As GridColumn) As Boolean
        If col Is Nothing Then Return False
        If col.Summary Is Nothing OrElse col.Summary.Count = 0 Then Return False

        For Each s As Object In col.Summary
            Dim gsi As GridSummaryItem = TryCast(s, GridSummaryItem)
            If gsi Is Nothing Then Continue For
            If gsi.SummaryType = SummaryItemType.None Then Continue For
            Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Recomputes each of the column's summaries over the copied display text rather than reading
    ''' the grid's own totals, and joins them with two spaces, e.g. Σ 1,250.00  Cnt 4. Items whose
    ''' value formats to an empty string are left out.
    ''' </summary>
    Private Function BuildSummaryTextForColumn_FromDataTable(col As GridColumn, dt As DataTable, colNameInDt As String) As String
        If col Is Nothing Then Return ""
        If col.Summary Is Nothing OrElse col.Summary.Count = 0 Then Return ""

        Dim parts As New List(Of String)

        For Each s As Object In col.Summary
            Dim gsi As GridColumnSummaryItem = TryCast(s, GridColumnSummaryItem)
            If gsi Is Nothing Then Continue For
            If gsi.SummaryType = SummaryItemType.None Then Continue For

            Dim v As Object = ComputeSummaryValue(dt, colNameInDt, gsi.SummaryType)
            Dim txt As String = FormatSummaryValue(v)
            If txt = "" Then Continue For

            Select Case gsi.SummaryType
                Case SummaryItemType.Sum
                    parts.Add("Σ " & txt)
                Case SummaryItemType.Average
                    parts.Add("Avg " & txt)
                Case SummaryItemType.Count
                    parts.Add("Cnt " & txt)
                Case SummaryItemType.Min
                    parts.Add("Min " & txt)
                Case SummaryItemType.Max
                    parts.Add("Max " & txt)
                Case Else
                    parts.Add(txt)
            End Select
        Next

        Return String.Join("  ", parts)
    End Function

    ''' <summary>
    ''' Count is the number of rows, blank cells included. For other types each cell's text is
    ''' parsed loosely and blank or unparsable cells are skipped; with no parsed numbers, or an
    ''' unhandled type, the result is Nothing. Example: 10, 20 and n/a give Sum 30, Average 15, Min
    ''' 10, Max 20.
    ''' </summary>
    Private Function ComputeSummaryValue(dt As DataTable, colName As String, t As SummaryItemType) As Object
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        If Not dt.Columns.Contains(colName) Then Return Nothing

        If t = SummaryItemType.Count Then
            Return dt.Rows.Count
        End If

        Dim nums As List(Of Decimal) = New List(Of Decimal)()
        Dim val As Decimal
        Dim minV As Decimal = 0D
        Dim maxV As Decimal = 0D
        Dim hasMinMax As Boolean = False

        For Each r As DataRow In dt.Rows
            Dim v As Object = r(colName)
            If v Is Nothing OrElse v Is DBNull.Value Then Continue For

            Dim s As String = Convert.ToString(v)
            If String.IsNullOrWhiteSpace(s) Then Continue For

            If TryParseDecimalLoose(s, val) Then
                nums.Add(val)
                If Not hasMinMax Then
                    minV = val
                    maxV = val
                    hasMinMax = True
                Else
                    If val < minV Then minV = val
                    If val > maxV Then maxV = val
                End If
            End If
        Next

        If nums.Count = 0 Then Return Nothing

        Select Case t
            Case SummaryItemType.Sum
                Dim sum As Decimal = 0D
                For Each n In nums
                    sum += n
                Next
                Return sum

            Case SummaryItemType.Average
                Dim sum As Decimal = 0D
                For Each n In nums
                    sum += n
                Next
                Return sum / nums.Count

            Case SummaryItemType.Min
                Return minV

            Case SummaryItemType.Max
                Return maxV
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Strips everything except digits, dots, commas and minus signs, so $ 1,250.00 becomes
    ''' 1,250.00, then tries four parses in order: current culture, invariant culture, invariant
    ''' with commas turned into dots, and fr-FR with dots turned into commas. The first success
    ''' wins.
    ''' </summary>
    Private Function TryParseDecimalLoose(s As String, ByRef value As Decimal) As Boolean
        s = s.Trim()

        Dim cleaned As String = ""
        For Each ch As Char In s
            If Char.IsDigit(ch) OrElse ch = "."c OrElse ch = ","c OrElse ch = "-"c Then
                cleaned &= ch
            End If
        Next
        cleaned = cleaned.Trim()

        ' A string with no digits, or a lone minus sign, is not a number.
        If cleaned = "" OrElse cleaned = "-" Then Return False

        If Decimal.TryParse(cleaned, NumberStyles.Any, CultureInfo.CurrentCulture, value) Then Return True
        If Decimal.TryParse(cleaned, NumberStyles.Any, CultureInfo.InvariantCulture, value) Then Return True
        If Decimal.TryParse(cleaned.Replace(","c, "."c), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then Return True
        If Decimal.TryParse(cleaned.Replace("."c, ","c), NumberStyles.Any, CultureInfo.GetCultureInfo("fr-FR"), value) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Decimal, Double and Single values print with two decimals in the current culture, e.g. 1250
    ''' as 1,250.00 in an English culture; a Count arrives as an Integer and prints without
    ''' decimals.
    ''' </summary>
    Private Function FormatSummaryValue(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""

        Try
            If TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
                Return Convert.ToDecimal(value).ToString("N2", CultureInfo.CurrentCulture)
            End If
        Catch
        End Try

        Return Convert.ToString(value, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Clamps the controls of every top-level band and its sub-bands to the printable width at full
    ''' scale.
    ''' </summary>
    Private Sub ClampAllBandsToPrintableWidth(rpt As XtraReport)
        Dim w As Single = GetPrintableWidthSafe(rpt)
        If w <= 0 Then Exit Sub

        For Each b As Band In rpt.Bands
            ClampBandControlsRecursive(b, w)

            ' Also clamp SubBands if they exist
            If b IsNot Nothing AndAlso b.SubBands IsNot Nothing AndAlso b.SubBands.Count > 0 Then
                For Each sb As SubBand In b.SubBands
                    ClampBandControlsRecursive(sb, w)
                Next
            End If
        Next
    End Sub

    Private Sub ClampBandControlsRecursive(band As Band, printableW As Single)
        If band Is Nothing OrElse band.Controls Is Nothing Then Exit Sub

        For Each c As XRControl In band.Controls
            ClampControlRecursive(c, printableW, 1.0F)
        Next
    End Sub

    ''' <summary>
    ''' Moves x to at least 0, cuts the width to the limit, then shifts left so the right edge fits.
    ''' Example: limit 500, x 450 and width 120 give x 380. Children are then limited to the
    ''' parent's new width, at least 1.
    ''' </summary>
    Private Sub ClampControlRecursive(ctrl As XRControl, limitW As Single, fontScale As Single)
        If ctrl Is Nothing OrElse limitW <= 0 Then Exit Sub

        Dim x As Single = ctrl.LocationFloat.X
        Dim w As Single = ctrl.SizeF.Width

        If x < 0 Then x = 0
        If w > limitW Then w = limitW
        If x + w > limitW Then x = Math.Max(0, limitW - w)

        ctrl.LocationFloat = New PointF(x, ctrl.LocationFloat.Y)
        ctrl.SizeF = New SizeF(w, ctrl.SizeF.Height)

        Dim innerW As Single = Math.Max(1.0F, ctrl.SizeF.Width)

        If ctrl.Controls IsNot Nothing AndAlso ctrl.Controls.Count > 0 Then
            For Each child As XRControl In ctrl.Controls
                ClampControlRecursive(child, innerW, fontScale)
            Next
        End If
    End Sub
End Module
