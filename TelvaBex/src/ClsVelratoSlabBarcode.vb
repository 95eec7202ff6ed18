' Turns slab rows, whose length and width may be in meters or centimeters, into sold and unsold
' counts and areas, grouped by pack, and formats them for display and for slab barcodes. Build is
' the entry point: it drops null rows, sorts the rest by BarcodeID, groups them by pack, has a
' VelratoSlabPackSummary total each pack, and sums the item totals into a
' VelratoSlabItemStatement. ToReportTable then flattens that statement into one DataTable row per
' slab. Every conversion goes through ToMeters, so the rows, packs and barcodes all use the same
' centimeter threshold.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Linq

Public NotInheritable Class VelratoSlabAreaLogic
    ''' <summary>
    ''' Any raw dimension strictly above this is read as centimeters. A value of exactly 10 stays 10
    ''' meters.
    ''' </summary>
    Public Const CentimeterThreshold As Decimal = 10D

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Divides by 100 only above the threshold: 250 gives 2.5 and 3.2 stays 3.2. Values of 10 or
    ''' less, including zero and negatives, pass through unchanged.
    ''' </summary>
    Public Shared Function ToMeters(value As Decimal) As Decimal
        Return If(value > CentimeterThreshold, value / 100D, value)
    End Function

    Public Shared Function IsCentimeterValue(value As Decimal) As Boolean
        Return value > CentimeterThreshold
    End Function

    ''' <summary>
    ''' Each side is normalized on its own, so mixed units still multiply correctly: 280 and 1.6
    ''' give 2.8 × 1.6 = 4.48.
    ''' </summary>
    Public Shared Function Area(lengthRaw As Decimal, widthRaw As Decimal) As Decimal
        Return ToMeters(lengthRaw) * ToMeters(widthRaw)
    End Function

    Public Shared Function FormatArea(value As Decimal) As String
        ' Always three decimals in invariant culture, so 4.48 shows as "4.480" on every machine.
        Return value.ToString("0.000", CultureInfo.InvariantCulture)
    End Function

    Public Shared Function FormatDimension(value As Decimal) As String
        ' Drops trailing zeros: 2.5 shows as "2.5" and 3 shows as "3".
        Return value.ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A null rows argument or null entries give an empty statement or are skipped, never an
    ''' exception. Null item code and name become empty strings.
    ''' </summary>
    Public Shared Function Build(itemId As Long, itemCode As String, itemName As String, rows As IEnumerable(Of VelratoSlabStatementRow)) As VelratoSlabItemStatement
        Dim items As New List(Of VelratoSlabStatementRow)()
        If rows IsNot Nothing Then
            For Each row As VelratoSlabStatementRow In rows
                If row IsNot Nothing Then items.Add(row)
            Next
        End If

        ' Sorting before grouping makes each pack's rows ascend by BarcodeID. It also orders the
        ' packs by their lowest BarcodeID. List.Sort is not stable, so rows with equal BarcodeIDs
        ' keep no guaranteed relative order.
        items.Sort(Function(left As VelratoSlabStatementRow, right As VelratoSlabStatementRow) left.BarcodeID.CompareTo(right.BarcodeID))

        Dim grouped As New Dictionary(Of String, List(Of VelratoSlabStatementRow))()
        Dim orderedPackKeys As New List(Of String)()
        For Each row As VelratoSlabStatementRow In items
            ' A null pack and an empty pack share the empty key, so they fall into one group.
            Dim packKey As String = If(row.Pack, String.Empty)
            Dim packRows As List(Of VelratoSlabStatementRow) = Nothing
            If Not grouped.TryGetValue(packKey, packRows) Then
                packRows = New List(Of VelratoSlabStatementRow)()
                grouped.Add(packKey, packRows)
                ' The dictionary has no order of its own. This list keeps the order in which each
                ' pack first appeared in the sorted rows.
                orderedPackKeys.Add(packKey)
            End If
            packRows.Add(row)
        Next

        Dim packStatements As New List(Of VelratoSlabPackSummary)()
        Dim unsoldCount As Integer = 0
        Dim soldCount As Integer = 0
        Dim unsoldArea As Decimal = 0D
        Dim soldArea As Decimal = 0D
        Dim centimeterRows As Integer = 0

        For Each packKey As String In orderedPackKeys
            Dim packRows As List(Of VelratoSlabStatementRow) = grouped(packKey)
            ' The summary receives this same list object and computes its own per-pack totals from
            ' it in its constructor.
            packStatements.Add(New VelratoSlabPackSummary(DisplayPackName(packKey), packRows))

            For Each row As VelratoSlabStatementRow In packRows
                ' Uses the same rule as VelratoSlabPackSummary, where any nonzero Sale counts as
                ' sold. That keeps the item totals equal to the sum of the pack totals.
                If row.Sale <> 0 Then
                    soldCount += 1
                    soldArea += row.AreaSquareMeters
                Else
                    unsoldCount += 1
                    unsoldArea += row.AreaSquareMeters
                End If

                ' A row counts once here even when both length and width were over the threshold.
                If row.EnteredInCentimeters Then centimeterRows += 1
            Next
        Next

        Return New VelratoSlabItemStatement(itemId, If(itemCode, String.Empty), If(itemName, String.Empty), packStatements, unsoldCount, soldCount, unsoldArea, soldArea, centimeterRows)
    End Function

    ''' <summary>
    ''' The schema is always built, so a null statement gives an empty table that still has all the
    ''' columns.
    ''' </summary>
    Public Shared Function ToReportTable(statement As VelratoSlabItemStatement) As DataTable
        Dim table As New DataTable("SlabStatement")
        table.Columns.Add("Pack", GetType(String))
        table.Columns.Add("Sequence", GetType(Integer))
        table.Columns.Add("BarcodeID", GetType(Long))
        table.Columns.Add("ItemBarcode", GetType(String))
        table.Columns.Add("LengthText", GetType(String))
        table.Columns.Add("WidthText", GetType(String))
        table.Columns.Add("AreaText", GetType(String))
        table.Columns.Add("StatusText", GetType(String))
        table.Columns.Add("PackTotalCount", GetType(Integer))
        table.Columns.Add("PackUnsoldCount", GetType(Integer))
        table.Columns.Add("PackSoldCount", GetType(Integer))
        table.Columns.Add("PackTotalAreaText", GetType(String))
        table.Columns.Add("PackUnsoldAreaText", GetType(String))
        table.Columns.Add("PackSoldAreaText", GetType(String))

        If statement IsNot Nothing Then
            For Each pack As VelratoSlabPackSummary In statement.Packs
                ' The sequence restarts at 1 in each pack and follows the BarcodeID order set in
                ' Build.
                Dim sequence As Integer = 0
                For Each row As VelratoSlabStatementRow In pack.Rows
                    sequence += 1
                    Dim dataRow As DataRow = table.NewRow()
                    dataRow("Pack") = pack.Pack
                    dataRow("Sequence") = sequence
                    dataRow("BarcodeID") = row.BarcodeID
                    dataRow("ItemBarcode") = If(row.ItemBarcode, String.Empty)
                    dataRow("LengthText") = FormatDimension(row.LengthMeters)
                    dataRow("WidthText") = FormatDimension(row.WidthMeters)
                    dataRow("AreaText") = FormatArea(row.AreaSquareMeters)
                    ' Picks the sold or unsold label from Sale. The centimeter suffix is added
                    ' when either raw dimension was over the threshold.
                    dataRow("StatusText") = If(row.Sale <> 0, "مباع", "غير مباع") & If(row.EnteredInCentimeters, " (سم)", String.Empty)
                    ' Pack totals repeat on every row of their pack, so a report can show them
                    ' without grouping the data again.
                    dataRow("PackTotalCount") = pack.TotalCount
                    dataRow("PackUnsoldCount") = pack.UnsoldCount
                    dataRow("PackSoldCount") = pack.SoldCount
                    dataRow("PackTotalAreaText") = FormatArea(pack.TotalArea)
                    dataRow("PackUnsoldAreaText") = FormatArea(pack.UnsoldArea)
                    dataRow("PackSoldAreaText") = FormatArea(pack.SoldArea)
                    table.Rows.Add(dataRow)
                Next
            Next
        End If

        Return table
    End Function

    ''' <summary>
    ''' Produces itemId-LLLWWWTTT-sequence. For item 57 with length 2.8, width 160 and thickness
    ''' 0.02 at sequence 3: 2.8 gives "280", 160 becomes 1.6 m and gives "160", and 0.02 gives
    ''' "002", so the result is "57-280160002-3". A zero dimension adds nothing, which shortens the
    ''' middle part.
    ''' </summary>
    Public Shared Function BuildSlabBarcode(itemId As Long, lengthMeters As Decimal, widthMeters As Decimal, thicknessMeters As Decimal, sequence As Integer) As String
        Return itemId.ToString(CultureInfo.InvariantCulture) & "-" & DigitTriple(lengthMeters) & DigitTriple(widthMeters) & DigitTriple(thicknessMeters) & "-" & sequence.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Unlike DigitTriple, this ignores the threshold. A fractional value is scaled by 100, so 2.85
    ''' gives "285". A whole value is printed as is, so 280 gives "280" and 3 gives "003". Int
    ''' floors, and the format pads to at least three digits.
    ''' </summary>
    Public Shared Function ToCentimeterText(value As Decimal) As String
        If value = 0D Then Return String.Empty
        If value Mod 1D <> 0D Then
            Return Int(value * 100D).ToString("000", CultureInfo.InvariantCulture)
        End If

        Return Int(value).ToString("000", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DigitTriple(value As Decimal) As String
        If value = 0D Then Return String.Empty
        ' Normalizes to meters first, then takes floored centimeters: 12.5 counts as centimeters,
        ' becomes 0.125 m, and gives "012".
        Return Int(ToMeters(value) * 100D).ToString("000", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DisplayPackName(packKey As String) As String
        ' Null, empty and whitespace-only keys all show under the fallback pack label.
        Return If(String.IsNullOrWhiteSpace(packKey), "بدون حزمة", packKey)
    End Function
End Class

Public NotInheritable Class VelratoSlabStatementRow
    Public Property BarcodeID As Long
    Public Property ItemBarcode As String
    Public Property Pack As String
    Public Property LengthRaw As Decimal
    Public Property WidthRaw As Decimal
    ''' <summary>
    ''' Zero means unsold, and any other value means sold.
    ''' </summary>
    Public Property Sale As Integer

    Public ReadOnly Property LengthMeters As Decimal
        Get
            Return VelratoSlabAreaLogic.ToMeters(LengthRaw)
        End Get
    End Property

    Public ReadOnly Property WidthMeters As Decimal
        Get
            Return VelratoSlabAreaLogic.ToMeters(WidthRaw)
        End Get
    End Property

    ''' <summary>
    ''' Computed from the raw values on each read, so changing LengthRaw or WidthRaw changes the
    ''' area right away.
    ''' </summary>
    Public ReadOnly Property AreaSquareMeters As Decimal
        Get
            Return VelratoSlabAreaLogic.Area(LengthRaw, WidthRaw)
        End Get
    End Property

    Public ReadOnly Property EnteredInCentimeters As Boolean
        Get
            Return VelratoSlabAreaLogic.IsCentimeterValue(LengthRaw) OrElse VelratoSlabAreaLogic.IsCentimeterValue(WidthRaw)
        End Get
    End Property
End Class

''' <summary>
''' Holds one pack's rows and its totals, which are computed once when it is built.
''' </summary>
Public NotInheritable Class VelratoSlabPackSummary
    Private ReadOnly _pack As String
    Private ReadOnly _rows As List(Of VelratoSlabStatementRow)
    Private ReadOnly _unsoldCount As Integer
    Private ReadOnly _soldCount As Integer
    Private ReadOnly _unsoldArea As Decimal
    Private ReadOnly _soldArea As Decimal

    Friend Sub New(packDisplayName As String, orderedRows As List(Of VelratoSlabStatementRow))
        _pack = packDisplayName
        ' Keeps the caller's list itself rather than a copy. Rows added to it later show up in
        ' Rows but not in the counts or areas.
        _rows = orderedRows
        If _rows Is Nothing Then _rows = New List(Of VelratoSlabStatementRow)()

        For Each row As VelratoSlabStatementRow In _rows
            If row.Sale <> 0 Then
                _soldCount += 1
                _soldArea += row.AreaSquareMeters
            Else
                _unsoldCount += 1
                _unsoldArea += row.AreaSquareMeters
            End If
        Next
    End Sub

    Public ReadOnly Property Pack As String
        Get
            Return _pack
        End Get
    End Property

    Public ReadOnly Property Rows As List(Of VelratoSlabStatementRow)
        Get
            Return _rows
        End Get
    End Property

    Public ReadOnly Property UnsoldCount As Integer
        Get
            Return _unsoldCount
        End Get
    End Property

    Public ReadOnly Property SoldCount As Integer
        Get
            Return _soldCount
        End Get
    End Property

    Public ReadOnly Property TotalCount As Integer
        Get
            ' Derived from the two stored counts, so it always equals UnsoldCount + SoldCount.
            Return _unsoldCount + _soldCount
        End Get
    End Property

    Public ReadOnly Property UnsoldArea As Decimal
        Get
            Return _unsoldArea
        End Get
    End Property

    Public ReadOnly Property SoldArea As Decimal
        Get
            Return _soldArea
        End Get
    End Property

    Public ReadOnly Property TotalArea As Decimal
        Get
            Return _unsoldArea + _soldArea
        End Get
    End Property
End Class

''' <summary>
''' Holds one item's packs together with totals that the caller supplies. It does not add them up
''' from the packs, so Build is what keeps the two consistent.
''' </summary>
Public NotInheritable Class VelratoSlabItemStatement
    Private ReadOnly _itemID As Long
    Private ReadOnly _itemCode As String
    Private ReadOnly _itemName As String
    Private ReadOnly _packs As List(Of VelratoSlabPackSummary)
    Private ReadOnly _unsoldCount As Integer
    Private ReadOnly _soldCount As Integer
    Private ReadOnly _unsoldArea As Decimal
    Private ReadOnly _soldArea As Decimal
    Private ReadOnly _centimeterRowCount As Integer

    Friend Sub New(itemId As Long, itemCode As String, itemName As String, packs As List(Of VelratoSlabPackSummary), unsoldCount As Integer, soldCount As Integer, unsoldArea As Decimal, soldArea As Decimal, centimeterRowCount As Integer)
        _itemID = itemId
        _itemCode = If(itemCode, String.Empty)
        _itemName = If(itemName, String.Empty)
        ' A null pack list becomes an empty one, so PackCount returns 0 rather than throwing.
        _packs = If(packs, New List(Of VelratoSlabPackSummary)())
        _unsoldCount = unsoldCount
        _soldCount = soldCount
        _unsoldArea = unsoldArea
        _soldArea = soldArea
        _centimeterRowCount = centimeterRowCount
    End Sub

    Public ReadOnly Property ItemID As Long
        Get
            Return _itemID
        End Get
    End Property

    Public ReadOnly Property ItemCode As String
        Get
            Return _itemCode
        End Get
    End Property

    Public ReadOnly Property ItemName As String
        Get
            Return _itemName
        End Get
    End Property

    Public ReadOnly Property Packs As List(Of VelratoSlabPackSummary)
        Get
            Return _packs
        End Get
    End Property

    Public ReadOnly Property PackCount As Integer
        Get
            Return _packs.Count
        End Get
    End Property

    Public ReadOnly Property UnsoldCount As Integer
        Get
            Return _unsoldCount
        End Get
    End Property

    Public ReadOnly Property SoldCount As Integer
        Get
            Return _soldCount
        End Get
    End Property

    Public ReadOnly Property TotalCount As Integer
        Get
            Return _unsoldCount + _soldCount
        End Get
    End Property

    Public ReadOnly Property UnsoldArea As Decimal
        Get
            Return _unsoldArea
        End Get
    End Property

    Public ReadOnly Property SoldArea As Decimal
        Get
            Return _soldArea
        End Get
    End Property

    Public ReadOnly Property TotalArea As Decimal
        Get
            Return _unsoldArea + _soldArea
        End Get
    End Property

    ''' <summary>
    ''' The number of slabs with at least one dimension entered in centimeters.
    ''' </summary>
    Public ReadOnly Property CentimeterRowCount As Integer
        Get
            Return _centimeterRowCount
        End Get
    End Property
End Class

''' <summary>
''' Sale is nullable here, unlike the Integer Sale on VelratoSlabStatementRow.
''' </summary>
Public NotInheritable Class VelratoSlabBarcodeRecord
    Public Property BarcodeID As Long
    Public Property ItemID As Long
    Public Property UnitID As Long
    Public Property ItemBarcode As String
    Public Property Pack As String
    Public Property LengthMeters As Decimal
    Public Property WidthMeters As Decimal
    Public Property ThicknessMeters As Decimal
    Public Property Sale As Integer?
End Class

Public NotInheritable Class VelratoSlabSaveResult
    Public Property Outcome As SilaSlabSaveOutcome
    Public Property BarcodeID As Long
    Public Property OtherItemID As Long
    Public Property Message As String
    Public Property ErrorText As String
    ''' <summary>
    ''' Lists on these result types start as Nothing unless the code that fills them sets them.
    ''' </summary>
    Public Property HistoryTexts As List(Of String)
End Class

Public NotInheritable Class VelratoSlabAddResult
    Public Property Pack As String
    Public Property InsertedIds As List(Of Long)
    Public Property Message As String
    Public Property ErrorText As String
End Class

Public NotInheritable Class VelratoSlabDeleteResult
    Public Property DeletedIds As List(Of Long)
    ''' <summary>
    ''' Ids skipped because they were sold are kept apart from ids skipped because they are still
    ''' referenced, so callers can report each reason separately.
    ''' </summary>
    Public Property SkippedSoldIds As List(Of Long)
    Public Property SkippedReferencedIds As List(Of Long)
    Public Property ErrorText As String
End Class
