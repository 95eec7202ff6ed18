' Loads the unsold slabs of one item package, checks them and turns them into two report tables.
' LoadAsync checks the item and package barcode and runs a parameterised query.
' SilaHozmaPrintService.BuildPackage maps each result row into a VelratoHozmaPrintSlab.
' SilaHozmaPrintLogic.BuildPackage drops null and sold rows, sorts by BarcodeID and merges the two
' item names. The package constructor then records every slab with a non-positive length or width,
' and CanPrint depends on that list. ToReportDataTable gives one row per slab, while
' ToDetailsReportDataTable packs DetailsRowsPerPage slabs into each page row.
Imports System.Data

Public NotInheritable Class SilaHozmaPrintPackage
    ''' <summary>
    ''' Number of slab slots in each page row of ToDetailsReportDataTable; it also fixes the column
    ''' count there at two page columns plus nine per slot, 92 in all for 10.
    ''' </summary>
    Public Const DetailsRowsPerPage As Integer = 10

    Private ReadOnly _itemID As Long
    Private ReadOnly _displayItemName As String
    Private ReadOnly _packageBarcode As String
    Private ReadOnly _slabs As List(Of VelratoHozmaPrintSlab)
    ''' <summary>
    ''' Barcodes of slabs whose length or width is zero or negative, collected once in the
    ''' constructor; any entry makes CanPrint false.
    ''' </summary>
    Private ReadOnly _invalidBarcodes As List(Of String)

    ''' <summary>
    ''' Null name and barcode become empty strings and a null list becomes an empty one. The list
    ''' reference is stored as given, so the invalid-barcode scan below reflects the slabs present
    ''' at construction only.
    ''' </summary>
    Friend Sub New(itemId As Long, displayItemName As String, packageBarcode As String, slabs As List(Of VelratoHozmaPrintSlab))
        _itemID = itemId
        _displayItemName = If(displayItemName, String.Empty)
        _packageBarcode = If(packageBarcode, String.Empty).Trim()
        _slabs = If(slabs, New List(Of VelratoHozmaPrintSlab)())
        _invalidBarcodes = New List(Of String)()
        For Each slab As VelratoHozmaPrintSlab In _slabs
            If slab.LengthMeters <= 0D OrElse slab.WidthMeters <= 0D Then
                ' A slab without a barcode is still recorded under a fixed placeholder so the
                ' invalid count stays right; repeated barcodes are kept as separate entries.
                Dim barcode As String = If(String.IsNullOrWhiteSpace(slab.ItemBarcode), "(بدون باركود)", slab.ItemBarcode)
                _invalidBarcodes.Add(barcode)
            End If
        Next
    End Sub

    Public ReadOnly Property ItemID As Long
        Get
            Return _itemID
        End Get
    End Property

    Public ReadOnly Property DisplayItemName As String
        Get
            Return _displayItemName
        End Get
    End Property

    Public ReadOnly Property PackageBarcode As String
        Get
            Return _packageBarcode
        End Get
    End Property

    Public ReadOnly Property Slabs As IList(Of VelratoHozmaPrintSlab)
        Get
            ' AsReadOnly wraps the internal list, so callers can read slabs but cannot add or
            ' remove them.
            Return _slabs.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property InvalidBarcodes As IList(Of String)
        Get
            Return _invalidBarcodes.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property SlabCount As Integer
        Get
            Return _slabs.Count
        End Get
    End Property

    Public ReadOnly Property TotalAreaSquareMeters As Decimal
        Get
            ' Sums each slab's own AreaSquareMeters on every read; area is not recomputed here
            ' from length and width.
            Dim total As Decimal = 0D
            For Each slab As VelratoHozmaPrintSlab In _slabs
                total += slab.AreaSquareMeters
            Next
            Return total
        End Get
    End Property

    Public ReadOnly Property CanPrint As Boolean
        Get
            ' An empty package cannot print, and neither can one with any invalid slab, e.g. three
            ' slabs where one has width 0.
            Return _slabs.Count > 0 AndAlso _invalidBarcodes.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' Builds one row per slab in the package's BarcodeID order. Several values appear under two
    ''' column names each (ItemName and ItemDisplayName, Altol and LengthMeters, Alard and
    ''' WidthMeters, DefultItemBarcode and ItemBarcode), and Sequence and GridIndex both hold the
    ''' 1-based position.
    ''' </summary>
    Public Function ToReportDataTable() As DataTable
        Dim table As New DataTable("HozmaSlabs")
        table.Columns.Add("Sequence", GetType(Integer))
        table.Columns.Add("GridIndex", GetType(Integer))
        table.Columns.Add("BarcodeID", GetType(Long))
        table.Columns.Add("ItemDisplayName", GetType(String))
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("PackageBarcode", GetType(String))
        table.Columns.Add("ItemBarcode", GetType(String))
        table.Columns.Add("DefultItemBarcode", GetType(String))
        table.Columns.Add("LengthMeters", GetType(Decimal))
        table.Columns.Add("Altol", GetType(Decimal))
        table.Columns.Add("WidthMeters", GetType(Decimal))
        table.Columns.Add("Alard", GetType(Decimal))
        table.Columns.Add("AreaSquareMeters", GetType(Decimal))
        table.Columns.Add("LengthText", GetType(String))
        table.Columns.Add("WidthText", GetType(String))
        table.Columns.Add("AreaText", GetType(String))
        table.Columns.Add("DimensionText", GetType(String))

        For index As Integer = 0 To _slabs.Count - 1
            Dim slab As VelratoHozmaPrintSlab = _slabs(index)
            Dim row As DataRow = table.NewRow()
            row("Sequence") = index + 1
            row("GridIndex") = index + 1
            row("BarcodeID") = slab.BarcodeID
            row("ItemDisplayName") = DisplayItemName
            row("ItemName") = DisplayItemName
            row("PackageBarcode") = PackageBarcode
            row("ItemBarcode") = slab.ItemBarcode
            row("DefultItemBarcode") = slab.ItemBarcode
            row("LengthMeters") = slab.LengthMeters
            row("Altol") = slab.LengthMeters
            row("WidthMeters") = slab.WidthMeters
            row("Alard") = slab.WidthMeters
            row("AreaSquareMeters") = slab.AreaSquareMeters
            row("LengthText") = SilaHozmaPrintLogic.FormatDimension(slab.LengthMeters)
            row("WidthText") = SilaHozmaPrintLogic.FormatDimension(slab.WidthMeters)
            row("AreaText") = SilaHozmaPrintLogic.FormatArea(slab.AreaSquareMeters)
            ' For length 2.5, width 1.2 and area 3 this yields the unit, then "3.000 = 1.2 × 2.5",
            ' because FormatDimensionLine prints width before length.
            row("DimensionText") = SilaHozmaPrintLogic.FormatDimensionLine(slab.LengthMeters, slab.WidthMeters, slab.AreaSquareMeters)
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Each DataRow here is one page: columns are created first with slot suffixes 01 to
    ''' DetailsRowsPerPage, then slabs fill the slots in order, DetailsRowsPerPage per row.
    ''' </summary>
    Public Function ToDetailsReportDataTable() As DataTable
        Dim table As New DataTable("HozmaDetailPages")
        table.Columns.Add("PageIndex", GetType(Integer))
        table.Columns.Add("PageCount", GetType(Integer))

        For rowIndex As Integer = 1 To DetailsRowsPerPage
            ' The "00" format gives two-digit suffixes, 01 to 10, and invariant culture keeps
            ' column names the same on any machine.
            Dim suffix As String = rowIndex.ToString("00", Globalization.CultureInfo.InvariantCulture)
            table.Columns.Add("HasRow" & suffix, GetType(Boolean))
            table.Columns.Add("Sequence" & suffix, GetType(Integer))
            table.Columns.Add("ItemBarcode" & suffix, GetType(String))
            table.Columns.Add("DimensionText" & suffix, GetType(String))
            table.Columns.Add("MeasureText" & suffix, GetType(String))
            table.Columns.Add("AreaText" & suffix, GetType(String))
            table.Columns.Add("WidthText" & suffix, GetType(String))
            table.Columns.Add("LengthText" & suffix, GetType(String))
            table.Columns.Add("AreaValueText" & suffix, GetType(String))
        Next

        ' The "/" operator divides as Double before Ceiling, e.g. 23 slabs give 2.3, rounded up to
        ' 3 pages. With no slabs this is 0, the loop below never runs and the table has columns
        ' but no rows.
        Dim pageCount As Integer = CInt(Math.Ceiling(_slabs.Count / DetailsRowsPerPage))
        For startIndex As Integer = 0 To _slabs.Count - 1 Step DetailsRowsPerPage
            Dim pageRow As DataRow = table.NewRow()
            ' startIndex steps 0, 10, 20..., and integer division "\" turns it into a 1-based page
            ' number: 20 \ 10 + 1 = 3.
            pageRow("PageIndex") = (startIndex \ DetailsRowsPerPage) + 1
            pageRow("PageCount") = pageCount

            For rowOffset As Integer = 0 To DetailsRowsPerPage - 1
                Dim suffix As String = (rowOffset + 1).ToString("00", Globalization.CultureInfo.InvariantCulture)
                Dim slabIndex As Integer = startIndex + rowOffset
                ' Slots past the last slab are marked HasRow false with Sequence 0 and empty
                ' texts. With 23 slabs, page 3 fills slots 01 to 03 (slabs 21 to 23) and leaves 04
                ' to 10 blank.
                Dim hasRow As Boolean = slabIndex < _slabs.Count
                pageRow("HasRow" & suffix) = hasRow
                If hasRow Then
                    Dim slab As VelratoHozmaPrintSlab = _slabs(slabIndex)
                    ' Sequence is the slab's position across the whole package, not the slot
                    ' number: slot 01 on page 2 holds 11.
                    pageRow("Sequence" & suffix) = slabIndex + 1
                    pageRow("ItemBarcode" & suffix) = slab.ItemBarcode
                    pageRow("DimensionText" & suffix) = SilaHozmaPrintLogic.FormatDimensionLine(slab.WidthMeters, slab.LengthMeters, slab.AreaSquareMeters)
                    pageRow("MeasureText" & suffix) = SilaHozmaPrintLogic.FormatDimension(slab.WidthMeters) & " × " & SilaHozmaPrintLogic.FormatDimension(slab.LengthMeters)
                    ' Unlike FormatArea, this text starts with "= " and puts a left-to-right mark
                    ' (U+200E) between the unit letter and the superscript two. AreaValueText
                    ' below holds the same number without the unit.
                    pageRow("AreaText" & suffix) = "= " & slab.AreaSquareMeters.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & " م" & ChrW(8206) & ChrW(178)
                    pageRow("WidthText" & suffix) = SilaHozmaPrintLogic.FormatDimension(slab.WidthMeters)
                    pageRow("LengthText" & suffix) = SilaHozmaPrintLogic.FormatDimension(slab.LengthMeters)
                    pageRow("AreaValueText" & suffix) = "= " & slab.AreaSquareMeters.ToString("0.000", Globalization.CultureInfo.InvariantCulture)
                Else
                    pageRow("Sequence" & suffix) = 0
                    pageRow("ItemBarcode" & suffix) = String.Empty
                    pageRow("DimensionText" & suffix) = String.Empty
                    pageRow("MeasureText" & suffix) = String.Empty
                    pageRow("AreaText" & suffix) = String.Empty
                    pageRow("WidthText" & suffix) = String.Empty
                    pageRow("LengthText" & suffix) = String.Empty
                    pageRow("AreaValueText" & suffix) = String.Empty
                End If
            Next

            table.Rows.Add(pageRow)
        Next

        Return table
    End Function

End Class

''' <summary>
''' Shared, stateless helpers for filtering slabs and formatting names and measures; the private
''' constructor blocks instances.
''' </summary>
Public NotInheritable Class SilaHozmaPrintLogic
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Keeps only non-null rows whose BarcodeSale is 0; a null rows argument gives a package with
    ''' no slabs, which cannot print.
    ''' </summary>
    Public Shared Function BuildPackage(itemId As Long, itemName As String, itemFullName As String, packageBarcode As String, rows As IEnumerable(Of VelratoHozmaPrintSlab)) As SilaHozmaPrintPackage
        Dim slabs As New List(Of VelratoHozmaPrintSlab)()
        If rows IsNot Nothing Then
            For Each row As VelratoHozmaPrintSlab In rows
                If row IsNot Nothing AndAlso row.BarcodeSale = 0 Then
                    slabs.Add(row)
                End If
            Next
        End If

        ' Orders by BarcodeID ascending whatever order the caller supplied, so Sequence numbers in
        ' both report tables follow BarcodeID. List.Sort is not stable, so rows sharing a
        ' BarcodeID may come out in any order.
        slabs.Sort(Function(left As VelratoHozmaPrintSlab, right As VelratoHozmaPrintSlab) left.BarcodeID.CompareTo(right.BarcodeID))

        Return New SilaHozmaPrintPackage(itemId, BuildDisplayItemName(itemName, itemFullName), packageBarcode, slabs)
    End Function

    ''' <summary>
    ''' Merges the two names without repeating words. After whitespace is normalised, an empty side
    ''' yields the other. If one name holds the other as whole words, ignoring case, the longer is
    ''' returned, e.g. "Marble" and "White Marble Slab" give "White Marble Slab". Otherwise both are
    ''' joined, so "Granite" and "Black" give "Granite Black".
    ''' </summary>
    Public Shared Function BuildDisplayItemName(itemName As String, itemFullName As String) As String
        Dim name As String = NormalizeWhitespace(itemName)
        Dim fullName As String = NormalizeWhitespace(itemFullName)

        If name = String.Empty Then
            Return fullName
        End If
        If fullName = String.Empty Then
            Return name
        End If
        ' Whole-word matching means "Mar" is not found inside "White Marble", so those two names
        ' would be joined.
        If ContainsWholeName(fullName, name) Then
            Return fullName
        End If
        If ContainsWholeName(name, fullName) Then
            Return name
        End If
        Return name & " " & fullName
    End Function

    ''' <summary>
    ''' Normalised names of 32 characters or fewer come back unchanged. Longer ones are split into
    ''' two lines at the space nearest the middle. With a strict "&lt;", a tie goes to the earlier
    ''' space: for a 40-character name, midpoint 20, spaces at 17 and 23 are both 3 away and 17
    ''' wins. A long name without spaces is returned whole.
    ''' </summary>
    Public Shared Function FormatPortraitItemName(value As String) As String
        Dim name As String = NormalizeWhitespace(value)
        If name.Length <= 32 Then
            Return name
        End If
        Dim midpoint As Integer = name.Length \ 2
        Dim splitIndex As Integer = -1
        Dim splitDistance As Integer = Integer.MaxValue
        For index As Integer = 1 To name.Length - 2
            If name(index) = " "c Then
                Dim distance As Integer = Math.Abs(index - midpoint)
                If distance < splitDistance Then
                    splitIndex = index
                    splitDistance = distance
                End If
            End If
        Next
        If splitIndex < 0 Then
            Return name
        End If
        Return name.Substring(0, splitIndex).TrimEnd() & Environment.NewLine & name.Substring(splitIndex + 1).TrimStart()
    End Function

    Public Shared Function FormatDimension(value As Decimal) As String
        ' Prints up to three decimals and drops trailing zeros, with a dot in every culture: 2.500
        ' gives "2.5", 3 gives "3" and 1.2346 gives "1.235".
        Return value.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function FormatArea(value As Decimal) As String
        ' Always prints three decimals, then a space, the unit letter and superscript two, e.g. 3
        ' gives "3.000" plus the unit.
        Return value.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & " م" & ChrW(178)
    End Function

    Public Shared Function FormatDimensionLine(lengthMeters As Decimal, widthMeters As Decimal, areaSquareMeters As Decimal) As String
        ' The unit comes first, then the area, then "= width × length". The first parameter is
        ' printed last: (2.5, 1.2, 3) gives "3.000 = 1.2 × 2.5" after the unit.
        Return "م" & ChrW(8206) & ChrW(178) & " " & areaSquareMeters.ToString("0.000", Globalization.CultureInfo.InvariantCulture) &
               " = " & FormatDimension(widthMeters) & " × " & FormatDimension(lengthMeters)
    End Function

    Private Shared Function NormalizeWhitespace(value As String) As String
        ' A null value becomes empty, and non-breaking spaces (U+00A0) become ordinary spaces
        ' before trimming.
        Dim text As String = If(value, String.Empty).Replace(ChrW(160), " ").Trim()
        If text = String.Empty Then
            Return String.Empty
        End If
        ' Collapses every run of whitespace, including tabs and line breaks, into one space, so
        ' "a\t\tb  c" becomes "a b c".
        Return System.Text.RegularExpressions.Regex.Replace(text, "\s+", " ")
    End Function

    Private Shared Function ContainsWholeName(value As String, phrase As String) As Boolean
        ' Padding both strings with spaces makes a match line up on word boundaries; the
        ' comparison is ordinal and ignores case.
        Dim haystack As String = " " & value & " "
        Dim needle As String = " " & phrase & " "
        Return haystack.IndexOf(needle, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

End Class

Public NotInheritable Class SilaHozmaPrintService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps each DataRow into a slab. The item names come from the first row where each is
    ''' non-empty. A null table gives an empty package. A missing or null column reads as zero or
    ''' empty, so a row without Altol gets length 0 and is later flagged invalid.
    ''' </summary>
    Friend Shared Function BuildPackage(itemId As Long, packageBarcode As String, table As DataTable) As SilaHozmaPrintPackage
        Dim itemName As String = String.Empty
        Dim fullName As String = String.Empty
        Dim rows As New List(Of VelratoHozmaPrintSlab)()
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                If itemName = String.Empty Then itemName = ReadString(row, "ItemName")
                If fullName = String.Empty Then fullName = ReadString(row, "ItemFullName")
                rows.Add(New VelratoHozmaPrintSlab(
                    ReadInt64(row, "BarcodeID"),
                    ReadString(row, "ItemBarcode"),
                    ReadDecimal(row, "Altol"),
                    ReadDecimal(row, "Alard"),
                    ReadInteger(row, "BarcodeSale")))
            Next
        End If
        Return SilaHozmaPrintLogic.BuildPackage(itemId, itemName, fullName, packageBarcode, rows)
    End Function

    Private Shared Function ReadString(row As DataRow, columnName As String) As String
        ' A null row, a missing column or a DBNull value all give an empty string; any other value
        ' is converted and trimmed.
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return String.Empty
        End If
        Return Convert.ToString(row(columnName)).Trim()
    End Function

    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return 0D
        End If
        ' Convert.ToDecimal throws for values it cannot convert, such as non-numeric text, and the
        ' exception leaves BuildPackage unhandled. The same holds for the Int64 and Int32 readers
        ' below.
        Return Convert.ToDecimal(row(columnName))
    End Function

    Private Shared Function ReadInt64(row As DataRow, columnName As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return 0L
        End If
        Return Convert.ToInt64(row(columnName))
    End Function

    Private Shared Function ReadInteger(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return 0
        End If
        Return Convert.ToInt32(row(columnName))
    End Function

    ''' <summary>
    ''' Because the method is Async, the argument exceptions below surface when the returned task is
    ''' awaited, not at the call itself.
    ''' </summary>
    Public Shared Async Function LoadAsync(itemId As Long, packageBarcode As String, Optional cancellationToken As Threading.CancellationToken = Nothing) As Threading.Tasks.Task(Of SilaHozmaPrintPackage)
        ' The trimmed barcode is used for the check, the query parameter and the package's
        ' PackageBarcode alike.
        Dim searchValue As String = If(packageBarcode, String.Empty).Trim()
        If itemId <= 0 Then
            Throw New ArgumentOutOfRangeException(NameOf(itemId), "يجب تحديد الصنف قبل طباعة الحزمة.")
        End If
        If searchValue = String.Empty Then
            Throw New ArgumentException("يجب إدخال رقم الحزمة قبل الطباعة.", NameOf(packageBarcode))
        End If

        Dim parameters() As System.Data.SqlClient.SqlParameter = {
            New System.Data.SqlClient.SqlParameter("@ItemID", SqlDbType.BigInt) With {.Value = itemId},
            New System.Data.SqlClient.SqlParameter("@Alhozma", SqlDbType.NVarChar, -1) With {.Value = searchValue}
        }
        ' The query already excludes sold rows and orders by BarcodeID;
        ' SilaHozmaPrintLogic.BuildPackage filters and sorts again, so a table from elsewhere gets
        ' the same treatment.
        Dim data As DataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(
            New String() {
                "SELECT b.BarcodeID, b.ItemBarcode, b.Altol, b.Alard, ISNULL(b.BarcodeSale, 0) AS BarcodeSale, i.ItemName, i.ItemFullName FROM TblBarcode b INNER JOIN TblItem i ON i.ItemID = b.ItemID WHERE b.ItemID = @ItemID AND b.Alhozma = @Alhozma AND ISNULL(b.BarcodeSale, 0) = 0 ORDER BY b.BarcodeID"
            },
            parameters, 30, cancellationToken)
        Dim table As DataTable = Nothing
        ' A null DataSet or one with no tables passes Nothing on, which yields a package with no
        ' slabs.
        If data IsNot Nothing AndAlso data.Tables.Count > 0 Then
            table = data.Tables(0)
        End If
        Return BuildPackage(itemId, searchValue, table)
    End Function

End Class
