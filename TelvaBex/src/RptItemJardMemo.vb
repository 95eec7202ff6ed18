' Fills a printable item-inventory memo or count-sheet report from a grid DataTable and a header
' object. Bind drives everything: it builds an all-string projection of the rows, binds it as the
' data source, copies the header fields into labels, and trims and resizes the header and detail
' table cells to a per-mode column set. It also sets the totals line from ComputeTotals. The
' shared helpers read columns leniently, so missing or null fields become empty text or zero, and
' they keep every table 787 units wide.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

''' <summary>
''' Print report for the item-inventory memo. Binds the memo header and a
''' string projection of the memo grid to the designer template, in memo
''' or count-sheet mode.
''' </summary>
Partial Public Class RptItemJardMemo
    Inherits DevExpress.XtraReports.UI.XtraReport

    ''' <summary>Layout key of this report.</summary>
    Public Const LayoutKey As String = "RptItemJardMemo"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Projects rows + header into the template and computes per-mode cells.</summary>
    Public Sub Bind(ByVal rows As DataTable, ByVal header As VelratoItemJardMemoPrintHeader,
                    ByVal mode As SilaItemJardMemoPrintMode, ByVal showMoney As Boolean,
                    ByVal groupByCategory As Boolean)
        ' Both inputs are required; a null rows table is rejected here, although ComputeTotals and
        ' CreateProjection on their own tolerate it.
        If rows Is Nothing Then Throw New ArgumentNullException("rows")
        If header Is Nothing Then Throw New ArgumentNullException("header")

        ' Discards pages generated by an earlier Bind, so the same instance can be rebound and
        ' printed again.
        Me.PrintingSystem.ClearContent()

        Dim isCountSheet As Boolean = (mode = SilaItemJardMemoPrintMode.CountSheet)

        ' The count sheet is always sorted by category, so it lines up with the category band,
        ' which is forced on for that mode further down.
        Dim projection As DataTable = CreateProjection(rows, mode, showMoney,
                                                       groupByCategory OrElse isCountSheet)
        Me.DataSource = projection
        Me.DataMember = String.Empty

        ' Company block (template slots).
        LblCompany.Text = header.CompanyName
        LblCompanySub.Text = header.CompanySubTitle
        LblAddress.Text = header.CompanyAddress
        LblCompany2.Text = header.CompanyName2
        LblCompanySub2.Text = header.CompanySubTitle2
        LblAddress2.Text = header.CompanyAddress2

        ' Logo placement from header.LogoSetting (1 = right, 2 = left, otherwise centered).
        Logo.ImageUrl = If(header.LogoPath, String.Empty)
        ' Any LogoSetting other than 1 or 2, including 0, centers the logo; a null LogoPath gives
        ' an empty URL.
        Logo.ImageAlignment = If(header.LogoSetting = 1, ImageAlignment.MiddleRight,
                              If(header.LogoSetting = 2, ImageAlignment.MiddleLeft, ImageAlignment.MiddleCenter))

        ' Title.
        LblTitle.Text = If(isCountSheet, "ورقة العد", "مذكرة جرد")

        ' Info grid (template slots). The date is wrapped in LRM marks so it stays LTR.
        InfoNumber.Text = header.MemoNumber
        ' Ltr returns an empty string when MemoDate is null or empty, so no stray direction marks
        ' are printed.
        InfoDate.Text = Ltr(header.MemoDate)
        InfoStatus.Text = header.StatusText
        InfoSheet.Text = header.SheetName
        InfoStore.Text = header.StoreName
        InfoCost.Text = header.TreeCostName

        ' ------- columns ---------------------------------------------------------
        ' Per-mode list of active columns (key, width). Cells whose key is not in
        ' the list are removed; the rest get their width so each row sums to 787.
        Dim layout As List(Of KeyValuePair(Of String, Single))
        ' Each layout's widths add up to exactly 787. For the count sheet, 30+70+305+55+70+65+192
        ' = 787. The money layout adds Diff, Cost and Value and narrows Item to 205. The plain
        ' layout drops Cost and Value and widens Item to 372.
        If isCountSheet Then
            layout = New List(Of KeyValuePair(Of String, Single))()
            layout.Add(New KeyValuePair(Of String, Single)("No", 30.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Code", 70.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Item", 305.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Unit", 55.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Expiry", 70.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Book", 65.0F))
            'wide empty writing column
            layout.Add(New KeyValuePair(Of String, Single)("Counted", 192.0F))
        ElseIf showMoney Then
            layout = New List(Of KeyValuePair(Of String, Single))()
            layout.Add(New KeyValuePair(Of String, Single)("No", 30.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Code", 70.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Item", 205.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Unit", 55.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Expiry", 70.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Book", 65.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Counted", 65.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Diff", 60.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Cost", 75.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Value", 92.0F))
        Else
            layout = New List(Of KeyValuePair(Of String, Single))()
            layout.Add(New KeyValuePair(Of String, Single)("No", 30.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Code", 70.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Item", 372.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Unit", 55.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Expiry", 70.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Book", 65.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Counted", 65.0F))
            layout.Add(New KeyValuePair(Of String, Single)("Diff", 60.0F))
        End If

        ' Header cells are named "Header"+key and detail cells "Cell"+key, so both rows get the
        ' same column set and widths and stay aligned.
        ApplyColumns(HeaderTable, HeaderRow, "Header", layout)
        ApplyColumns(DetailTable, DetailRow, "Cell", layout)

        ' Count sheet is taller (room to write).
        If isCountSheet Then
            ' The detail row, table and band heights are set together so the band is no shorter
            ' than the taller row.
            DetailRow.HeightF = 30.0F
            DetailTable.SizeF = New System.Drawing.SizeF(787.0F, 30.0F)
            Detail.HeightF = 30.0F
        End If

        ' Category grouping toggle via band visibility; the group field is dropped when hidden.
        Dim showCategoryBand As Boolean = (groupByCategory OrElse isCountSheet)
        CategoryHeader.Visible = showCategoryBand
        ' With the band hidden its group fields are also cleared, so the data is no longer grouped
        ' at all. Otherwise it would still be grouped by category in an order CreateProjection did
        ' not sort for.
        If Not showCategoryBand Then CategoryHeader.GroupFields.Clear()

        ' Totals line: hide the cells that do not apply so the remaining cells span 787.
        Dim totals As MemoTotals = ComputeTotals(rows)
        ' Counts every projected row, including items not yet counted, while the shortage and
        ' surplus totals only include rows with JardDone = 1.
        TotalCount.Text = projection.Rows.Count.ToString("n0", System.Globalization.CultureInfo.InvariantCulture)

        If isCountSheet Then
            ' Count sheet has no Diff / Cost / Value columns, so summary totals do not apply.
            HideCells(TotalsRow, TotalShortageCaption, TotalShortage,
                      TotalSurplusCaption, TotalSurplus,
                      TotalNetCaption, TotalNet)
        ElseIf showMoney Then
            ' Money mode shows summed values. The net is surplus minus shortage: surplus 10.5 and
            ' shortage 4 print as 6.500, wrapped in LRM marks so a negative sign stays on the
            ' left.
            TotalShortage.Text = totals.ShortageValue.ToString("n3", System.Globalization.CultureInfo.InvariantCulture)
            TotalSurplus.Text = totals.SurplusValue.ToString("n3", System.Globalization.CultureInfo.InvariantCulture)
            TotalNet.Text = Ltr((totals.SurplusValue - totals.ShortageValue).ToString("n3", System.Globalization.CultureInfo.InvariantCulture))
        Else
            ' Without money the same cells are reused for item counts under replacement captions,
            ' and the net pair is dropped because a net count is not computed.
            TotalShortageCaption.Text = "أصناف العجز"
            TotalShortage.Text = totals.ShortageCount.ToString("n0", System.Globalization.CultureInfo.InvariantCulture)
            TotalSurplusCaption.Text = "أصناف الزيادة"
            TotalSurplus.Text = totals.SurplusCount.ToString("n0", System.Globalization.CultureInfo.InvariantCulture)
            HideCells(TotalsRow, TotalNetCaption, TotalNet)
        End If

        ' Make sure no parameter dialog pops up.
        Me.RequestParameters = False
    End Sub

    ''' <summary>
    ''' Totals only rows whose JardDone is exactly 1. A row with both Ajez and Zyada above zero
    ''' counts as shortage only, because the ElseIf is never reached. AljardQema is added with its
    ''' sign unchanged, and a null table gives all-zero totals.
    ''' </summary>
    Public Shared Function ComputeTotals(ByVal rows As DataTable) As MemoTotals
        Dim totals As New MemoTotals()
        If rows Is Nothing Then Return totals
        For Each r As DataRow In rows.Rows
            If ReadDecimal(r, "JardDone") <> 1D Then Continue For
            Dim rowValue As Decimal = ReadDecimal(r, "AljardQema")
            If ReadDecimal(r, "Ajez") > 0D Then
                totals.ShortageCount += 1
                totals.ShortageValue += rowValue
            ElseIf ReadDecimal(r, "Zyada") > 0D Then
                totals.SurplusCount += 1
                totals.SurplusValue += rowValue
            End If
        Next
        Return totals
    End Function

    ''' <summary>
    ''' Plain holder filled by ComputeTotals. The counts start at 0 and the values at 0D, so an
    ''' empty table yields zeros everywhere.
    ''' </summary>
    Public NotInheritable Class MemoTotals
        Public Property ShortageCount As Integer
        Public Property SurplusCount As Integer
        Public Property ShortageValue As Decimal
        Public Property SurplusValue As Decimal
    End Class

    ''' <summary>
    ''' Denormalizes the memo grid into a printable DataTable whose columns are all String.
    ''' Sorted by category, then item name (current culture), when sortByCategory is set.
    ''' </summary>
    Public Shared Function CreateProjection(ByVal rows As DataTable,
                                            ByVal mode As SilaItemJardMemoPrintMode,
                                            ByVal showMoney As Boolean,
                                            ByVal sortByCategory As Boolean) As DataTable
        ' The column set is fixed and independent of mode, so the template's bindings always
        ' resolve. Mode only decides which columns get text.
        Dim t As New DataTable("ItemJardMemoPrint")
        t.Columns.Add("RowNo", GetType(String))
        For Each name As String In {"Category", "ItemCode", "ItemName", "UnitName", "ExpiryText",
                                    "BookText", "CountedText", "DiffText", "CostText", "ValueText"}
            t.Columns.Add(name, GetType(String))
        Next

        ' A null source returns the empty but fully shaped table.
        If rows Is Nothing Then Return t

        Dim isCountSheet As Boolean = (mode = SilaItemJardMemoPrintMode.CountSheet)

        Dim source As IEnumerable(Of DataRow) = rows.Rows.Cast(Of DataRow)()
        ' LINQ OrderBy and ThenBy are stable sorts, so rows with equal category and name keep
        ' their source order.
        If sortByCategory Then
            source = source.OrderBy(Function(r) ReadText(r, "ItemCategory"), StringComparer.CurrentCulture) _
                           .ThenBy(Function(r) ReadText(r, "ItemName"), StringComparer.CurrentCulture)
        End If

        Dim rowNo As Integer = 0
        For Each r As DataRow In source
            ' Row numbers are assigned after sorting, so they follow the printed order, not the
            ' source order.
            rowNo += 1
            Dim isDone As Boolean = (ReadDecimal(r, "JardDone") = 1D)
            Dim p As DataRow = t.NewRow()
            p("RowNo") = rowNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' An empty or missing category is replaced by a fixed placeholder caption, so those
            ' rows group together under one heading.
            p("Category") = If(ReadText(r, "ItemCategory") = "", "بدون فئة", ReadText(r, "ItemCategory"))
            ' Falls back to ItemID when ItemCode is empty or absent.
            p("ItemCode") = If(ReadText(r, "ItemCode") = "", ReadText(r, "ItemID"), ReadText(r, "ItemCode"))
            p("ItemName") = ReadText(r, "ItemName")
            p("UnitName") = ReadText(r, "UnitName")
            ' Expiry is printed as yyyy-MM-dd regardless of culture, for example 2024-03-09, and
            ' is blank when the column is missing or null.
            p("ExpiryText") = If(r.Table.Columns.Contains("SlahiaDate") AndAlso Not r.IsNull("SlahiaDate"),
                                 Ltr(Convert.ToDateTime(r("SlahiaDate"), System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)), "")
            p("BookText") = ReadDecimal(r, "BookUnit").ToString("n3", System.Globalization.CultureInfo.InvariantCulture)

            ' The count sheet leaves the result columns blank so they can be filled in by hand;
            ' only the book quantity is printed.
            If isCountSheet Then
                p("CountedText") = ""
                p("DiffText") = ""
                p("CostText") = ""
                p("ValueText") = ""
            Else
                ' Counted, Diff and Value stay blank until the row is marked done (JardDone = 1),
                ' so an uncounted item does not show a zero difference.
                p("CountedText") = If(isDone, ReadDecimal(r, "PhysicalKmia").ToString("n3", System.Globalization.CultureInfo.InvariantCulture), "")
                p("DiffText") = If(isDone, Ltr(ReadDecimal(r, "DiffUnit").ToString("n3", System.Globalization.CultureInfo.InvariantCulture)), "")
                ' Cost is shown for every row in money mode, done or not, with six decimals.
                p("CostText") = If(showMoney, ReadDecimal(r, "ItemCost").ToString("n6", System.Globalization.CultureInfo.InvariantCulture), "")
                p("ValueText") = If(showMoney AndAlso isDone, Ltr(ReadDecimal(r, "DiffValue").ToString("n3", System.Globalization.CultureInfo.InvariantCulture)), "")
            End If

            t.Rows.Add(p)
        Next
        Return t
    End Function

    'Wraps the text in LRM marks so dates and numbers keep their left-to-right
    'order inside the right-to-left report.
    Private Shared Function Ltr(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        ' U+200E is the left-to-right mark. Placing it on both sides keeps signs and digits in
        ' order inside right-to-left text.
        Return ChrW(&H200E) & text & ChrW(&H200E)
    End Function

    'Keeps only the cells named prefix & key for the keys in layout, sets each
    'kept cell's WidthF from the layout and fixes the table width at 787.
    Private Shared Sub ApplyColumns(ByVal table As DevExpress.XtraReports.UI.XRTable,
                                    ByVal row As DevExpress.XtraReports.UI.XRTableRow,
                                    ByVal prefix As String,
                                    ByVal layout As IList(Of KeyValuePair(Of String, Single)))

        Const totalWidth As Single = 787.0F

        ' Names are compared ordinally, so a cell's name must match prefix plus key exactly,
        ' including case.
        Dim layoutNames As New HashSet(Of String)(layout.Select(Function(item) prefix & item.Key), StringComparer.Ordinal)

        table.BeginInit()
        Try
            'Remove the cells that are not part of the layout
            ' (for example "HeaderCost" / "CellCost").
            For Each c In row.Cells.Cast(Of DevExpress.XtraReports.UI.XRTableCell)().ToList()
                ' The loop walks a ToList copy, so cells can be removed from row.Cells without
                ' breaking the enumeration.
                If Not layoutNames.Contains(c.Name) Then
                    row.Cells.Remove(c)
                End If
            Next

            For Each item In layout
                Dim matchKey = item.Key
                Dim matchWidth = item.Value
                ' First throws if the row has no cell with that exact name, so every layout key
                ' needs a matching template cell. Cells keep their template order; only their
                ' widths come from the layout.
                Dim target = row.Cells.Cast(Of DevExpress.XtraReports.UI.XRTableCell)().First(Function(c) c.Name = prefix & matchKey)

                target.WidthF = matchWidth
            Next
        Finally
            table.EndInit()
        End Try
        ' Set after EndInit so the table width stays fixed at 787 once the cell changes are
        ' applied.
        table.WidthF = totalWidth
    End Sub

    'Removes the given cells from the row and spreads the remaining cells equally over 787.
    Private Shared Sub HideCells(ByVal row As DevExpress.XtraReports.UI.XRTableRow,
                                 ParamArray cells() As DevExpress.XtraReports.UI.XRTableCell)
        Dim table As DevExpress.XtraReports.UI.XRTable = row.Table
        table.BeginInit()
        Try
            For Each cell In cells
                If row.Cells.Contains(cell) Then row.Cells.Remove(cell)
            Next
            ' The remaining cells share the width equally; if two cells remain, each gets 393.5.
            ' Math.Max avoids division by zero when every cell was removed.
            Dim equalWidth As Single = 787.0F / Math.Max(1, row.Cells.Count)
            For Each cell As DevExpress.XtraReports.UI.XRTableCell In row.Cells
                cell.WidthF = equalWidth
            Next
        Finally
            table.EndInit()
        End Try
        table.WidthF = 787.0F
    End Sub

    Private Shared Function ReadText(ByVal row As DataRow, ByVal field As String) As String
        ' A missing column and a DB null both read as an empty string, so callers need no schema
        ' checks.
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return String.Empty
        ' Trimmed, so whitespace-only values count as empty in the category and code fallbacks.
        Return Convert.ToString(row(field), System.Globalization.CultureInfo.CurrentCulture).Trim()
    End Function

    Private Shared Function ReadDecimal(ByVal row As DataRow, ByVal field As String) As Decimal
        ' A missing column, a null, or a value that cannot be converted all read as 0D. This is
        ' why an unset JardDone counts as not done.
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return 0D
        Try
            Return Convert.ToDecimal(row(field), System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return 0D
        End Try
    End Function

End Class
