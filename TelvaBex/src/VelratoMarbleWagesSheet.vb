' Turns a DataTable of invoice lines into a printable wages sheet, with a text-only header class
' holding the printed invoice, customer, technician and amount-in-words fields. BuildTable keeps
' only service lines, optionally for one technician. It walks them in the order OrderedRows
' returns and adds a heading row whenever the group key changes, followed by one wages row per
' line. Technicians, ForTechnician and BuildStatistics all read that output table, using IsHeader
' to tell heading rows from wages rows. ApplyRunNames runs last on every built or filtered table,
' and the private readers turn missing columns and DBNull into empty text, zero or false.
Imports System.Globalization

''' <summary>
''' رأس تقرير كشف المصنعيات. يستخدم الترويسة الموحدة للهوية البصرية، ويضيف بيانات الفاتورة والفني.
''' </summary>
Public NotInheritable Class VelratoMarbleWagesSheetHeader
    Inherits VelratoMarbleBrandHeader

    ''' <summary>رقم الفاتورة المعروض في الترويسة.</summary>
    Public Property InvoiceNumber As String = String.Empty

    ''' <summary>تاريخ الفاتورة المعروض في الترويسة.</summary>
    Public Property InvoiceDate As String = String.Empty

    ''' <summary>اسم العميل / الشركة المرسل إليها الفاتورة.</summary>
    Public Property CustomerName As String = String.Empty

    ''' <summary>عملة المستند.</summary>
    Public Property CurrencyName As String = String.Empty

    ''' <summary>الفني المسؤول. «كل الفنيين» عند عدم اختيار فني بعينه.</summary>
    Public Property TechnicianCaption As String = String.Empty

    ''' <summary>اليوزر الذي طبع/اعتمد الفاتورة.</summary>
    Public Property UserName As String = String.Empty

    ''' <summary>المبلغ كتابة لوضعه في خلية «المبلغ فقط لا غير».</summary>
    Public Property AmountInWords As String = String.Empty
End Class

''' <summary>
''' بناء بيانات تقرير «كشف المصنعيات» من فواتير المرمر (فنيو المنتج = خدمة).
''' التقرير قابل للفلترة بفني معين. لا يؤثر على الأصناف ولا على المخازن ولا الحركات.
''' </summary>
Public NotInheritable Class VelratoMarbleWagesSheet

    ''' <summary>الترويسة التي تُطبع عند عدم تحديد فني بعينه.</summary>
    Public Const AllTechniciansCaption As String = "كل الفنيين"

    ''' <summary>
    ''' The private constructor stops instances from being created, so the class is used only
    ''' through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يبني جدول عرض كشف المصنعيات للطباعة.
    ''' صفوف الفني = بنود مصنعيات الفواتير؛ وصفوف رأس مجموعة الصنف = الصنف + عدد القطع + المتر المربع.
    ''' </summary>
    ''' <param name="source">بنود الفاتورة المصدر.</param>
    ''' <param name="technicianTreeID">معرّف الفني للفلترة؛ تمرر <c>Nothing</c> للبيانات المجمعة "كل الفنيين".</param>
    Public Shared Function BuildTable(ByVal source As DataTable, ByVal technicianTreeID As Long?) As DataTable
        If source Is Nothing Then Throw New ArgumentNullException("source")

        ' All required columns are checked before any output is built. GroupID, LengthCm, WidthCm
        ' and PieceCount are optional because the readers return empty or zero when a column is
        ' absent.
        For Each required As String In New String() {"Description", "MaterialName", "Dimensions", "Edges", "WorkerName", "WorkerTreeID", "Category", "IsService", "RowOrder",
                                                     "WorkerRateText", "WorkerQuantity", "WorkerUnitName", "WorkerAmount"}
            If Not source.Columns.Contains(required) Then
                Throw New ArgumentException("مصدر كشف المصنعيات ينقصه الحقل " & required)
            End If
        Next

        ' ForTechnician clones this schema and BuildStatistics reads it, so renaming a column here
        ' means changing those methods too.
        Dim result As New DataTable("MarbleWagesSheet")
        For Each textColumn As String In New String() {"Description", "Piece", "Edges", "QuantityUnit", "Category", "RateText", "WorkerName", "UnitName"}
            result.Columns.Add(textColumn, GetType(String))
        Next
        For Each numericColumn As String In New String() {"Amount", "Quantity"}
            result.Columns.Add(numericColumn, GetType(Decimal))
        Next
        result.Columns.Add("WorkerTreeID", GetType(Long))
        result.Columns.Add("IsHeader", GetType(Boolean))
        result.Columns.Add("PieceCount", GetType(Decimal))
        result.Columns.Add("AreaM2", GetType(Decimal))
        result.Columns.Add("GroupKey", GetType(String))
        result.Columns.Add("ItemName", GetType(String))

        ' Holds the key of the last heading written. A heading is added only when consecutive kept
        ' rows change group, so a group whose rows are not adjacent in the ordered sequence gets a
        ' second heading.
        Dim lastGroup As String = String.Empty

        ' Heading detection depends on this ordering, because grouping is decided only by
        ' comparing each row with the one kept just before it.
        For Each sourceRow As DataRow In SilaMarbleReportProjection.OrderedRows(source, SilaMarblePrintMode.OperationTicket)
            ' Non-service lines are skipped before the group check, so a group gets a heading only
            ' if at least one of its lines is kept.
            If Not ReadBoolean(sourceRow, "IsService") Then Continue For

            ' A null technician id becomes 0, so under a filter those rows are kept only when the
            ' filter value is 0.
            Dim technicianId As Long = If(sourceRow.IsNull("WorkerTreeID"), 0L, Convert.ToInt64(sourceRow("WorkerTreeID"), CultureInfo.InvariantCulture))
            If technicianTreeID.HasValue AndAlso technicianId <> technicianTreeID.Value Then Continue For

            ' Without a GroupID column the key is empty, so no headings are produced and each
            ' wages row carries its own piece text.
            Dim groupKey As String = If(source.Columns.Contains("GroupID"), ReadText(sourceRow, "GroupID"), String.Empty)
            If groupKey.Length > 0 AndAlso Not String.Equals(groupKey, lastGroup, StringComparison.Ordinal) Then
                lastGroup = groupKey
                Dim heading As DataRow = result.NewRow()
                ' The material name is preferred, and the line's description is used when the
                ' material name is empty.
                Dim itemName As String = If(ReadText(sourceRow, "MaterialName").Length > 0, ReadText(sourceRow, "MaterialName"), ReadText(sourceRow, "Description"))
                heading("ItemName") = itemName
                heading("Description") = itemName
                heading("Piece") = SilaMarbleReportProjection.CompactDimensions(sourceRow)
                heading("IsHeader") = True
                heading("GroupKey") = groupKey
                ' Headings get id 0 so Technicians skips them and comparisons against the id
                ' column never meet DBNull.
                heading("WorkerTreeID") = 0L

                Dim lengthCm As Decimal = ReadDecimal(sourceRow, "LengthCm")
                Dim widthCm As Decimal = ReadDecimal(sourceRow, "WidthCm")
                Dim pieceCount As Decimal = ReadDecimal(sourceRow, "PieceCount")
                heading("PieceCount") = pieceCount
                ' Converts cm² to m² across all pieces. For example, 60 × 40 cm and 3 pieces give
                ' 60*40*3/10000 = 0.72. If either dimension is zero or missing, the area is 0.
                heading("AreaM2") = If(lengthCm > 0D AndAlso widthCm > 0D, lengthCm * widthCm * pieceCount / 10000D, 0D)
                result.Rows.Add(heading)
            End If

            Dim wagesRow As DataRow = result.NewRow()
            ' Lines under a heading are indented by four spaces so they print nested beneath it.
            wagesRow("Description") = If(groupKey.Length > 0, "    ", String.Empty) & ReadText(sourceRow, "Description")
            wagesRow("IsHeader") = False
            wagesRow("GroupKey") = groupKey
            If groupKey.Length = 0 Then
                Dim pieceMaterial As String = ReadText(sourceRow, "MaterialName")
                Dim pieceDimensions As String = SilaMarbleReportProjection.CompactDimensions(sourceRow)
                ' Material and dimensions are joined with a line break only when both are present.
                ' Otherwise whichever one exists is used alone.
                wagesRow("Piece") = If(pieceMaterial.Length > 0 AndAlso pieceDimensions.Length > 0, pieceMaterial & Environment.NewLine & pieceDimensions, pieceMaterial & pieceDimensions)
            End If
            wagesRow("Edges") = ReadText(sourceRow, "Edges")
            wagesRow("UnitName") = ReadText(sourceRow, "WorkerUnitName")
            wagesRow("Quantity") = ReadDecimal(sourceRow, "WorkerQuantity")
            ' The "0.###" format rounds to at most three decimals and drops trailing zeros, so
            ' 1.23456 prints as 1.235 and 2.50 prints as 2.5, using the current culture's
            ' separator.
            wagesRow("QuantityUnit") = ReadDecimal(sourceRow, "WorkerQuantity").ToString("0.###", CultureInfo.CurrentCulture) & " " & SilaMarbleReportProjection.ShortUnit(ReadText(sourceRow, "WorkerUnitName"))
            Dim rowCategory As String = ReadText(sourceRow, "Category")
            ' An empty category falls back to this literal, so BuildStatistics never groups lines
            ' under an empty name.
            wagesRow("Category") = If(rowCategory.Length = 0, "مصنعيات", rowCategory)
            wagesRow("RateText") = ReadText(sourceRow, "WorkerRateText")
            wagesRow("Amount") = ReadDecimal(sourceRow, "WorkerAmount")
            wagesRow("WorkerName") = ReadText(sourceRow, "WorkerName")
            wagesRow("WorkerTreeID") = technicianId
            result.Rows.Add(wagesRow)
        Next

        ' Applied after all rows exist, because the dash depends on the heading before each one.
        ApplyRunNames(result)

        Return result
    End Function

    ''' <summary>عند تكرار رأس الصنف نفسه متتالياً، يظهر اسمه في الأول فقط ويُستبدل في ما يليه بشرطة.</summary>
    Private Shared Sub ApplyRunNames(ByVal table As DataTable)
        ' previous changes only on heading rows, so wages rows between two headings do not break a
        ' run. Headings A, A, B print as A, —, B. ItemName is left untouched, so running this
        ' again after rows are removed recomputes the dashes correctly.
        Dim previous As String = String.Empty
        For Each row As DataRow In table.Rows
            If Not ReadBoolean(row, "IsHeader") Then Continue For
            Dim current As String = ReadText(row, "ItemName")
            row("Description") = If(String.Equals(current, previous, StringComparison.Ordinal), "—", current)
            previous = current
        Next
    End Sub

    ''' <summary>يستخرج قائمة الفنيين المتاحين من جدول العرض لبناء خيار الفلترة.</summary>
    Public Shared Function Technicians(ByVal table As DataTable) As DataTable
        Dim result As New DataTable("MarbleWagesTechnicians")
        result.Columns.Add("WorkerTreeID", GetType(Long))
        result.Columns.Add("WorkerName", GetType(String))

        ' Lists each id once, in order of first appearance, using the name from that first row.
        ' Ids of 0, which include headings and unassigned lines, are excluded.
        Dim seen As New HashSet(Of Long)
        For Each row As DataRow In table.Rows
            Dim technicianId As Long = Convert.ToInt64(row("WorkerTreeID"), CultureInfo.InvariantCulture)
            If technicianId > 0 AndAlso seen.Add(technicianId) Then
                result.Rows.Add(technicianId, ReadText(row, "WorkerName"))
            End If
        Next

        Return result
    End Function

    ''' <summary>يحدد مجموعات رؤوس الأصناف المرتبطة بفني معين من جدول العرض غير المجمع.</summary>
    Public Shared Function ForTechnician(ByVal table As DataTable, ByVal technicianTreeID As Long) As DataTable
        ' Clone copies only the schema. The first pass collects the group keys of this
        ' technician's wages rows. The second imports matching headings and the technician's own
        ' rows in their original order.
        Dim result As DataTable = table.Clone()
        Dim groups As New HashSet(Of String)(StringComparer.Ordinal)

        For Each row As DataRow In table.Rows
            If ReadBoolean(row, "IsHeader") Then Continue For
            If Convert.ToInt64(row("WorkerTreeID"), CultureInfo.InvariantCulture) = technicianTreeID Then
                groups.Add(ReadText(row, "GroupKey"))
            End If
        Next

        For Each row As DataRow In table.Rows
            If ReadBoolean(row, "IsHeader") Then
                If groups.Contains(ReadText(row, "GroupKey")) Then result.ImportRow(row)
            ElseIf Convert.ToInt64(row("WorkerTreeID"), CultureInfo.InvariantCulture) = technicianTreeID Then
                result.ImportRow(row)
            End If
        Next

        ' Headings dropped by the filter change which headings sit next to each other, so the
        ' dashes are recomputed.
        ApplyRunNames(result)

        Return result
    End Function

    ''' <summary>
    ''' يبني إحصائية التقرير: اسم التصنيف + مجموع الكمية لكل وحدة + المبلغ الإجمالي.
    ''' التصنيفات مرتبة حسب أولوية العرض، ونص الكمية مجزأ حسب الوحدة دون تحويل.
    ''' </summary>
    Public Shared Function BuildStatistics(ByVal table As DataTable) As DataTable
        Dim result As New DataTable("MarbleWagesStatistics")
        result.Columns.Add("Category", GetType(String))
        result.Columns.Add("QuantityText", GetType(String))
        result.Columns.Add("Amount", GetType(Decimal))

        ' Categories and units are recorded in order of first appearance. The sorted dictionary
        ' serves only for lookups; output order follows the units list.
        Dim categoryOrder As New List(Of String)
        Dim amounts As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        Dim quantities As New Dictionary(Of String, SortedDictionary(Of String, Decimal))(StringComparer.Ordinal)
        Dim units As New Dictionary(Of String, List(Of String))(StringComparer.Ordinal)

        For Each row As DataRow In table.Rows
            If ReadBoolean(row, "IsHeader") Then Continue For
            Dim category As String = ReadText(row, "Category")
            If Not amounts.ContainsKey(category) Then
                amounts(category) = 0D
                categoryOrder.Add(category)
                units(category) = New List(Of String)
                quantities(category) = New SortedDictionary(Of String, Decimal)(StringComparer.Ordinal)
            End If
            amounts(category) += ReadDecimal(row, "Amount")
            Dim unit As String = ReadText(row, "UnitName")
            If Not quantities(category).ContainsKey(unit) Then
                quantities(category)(unit) = 0D
                units(category).Add(unit)
            End If
            quantities(category)(unit) += ReadDecimal(row, "Quantity")
        Next

        Dim order As String() = SilaMarbleCategories.Defaults
        ' Both sides are normalized before comparing. A category not in Defaults gets rank
        ' order.Length, which places it after all known ones.
        Dim rankOf = Function(name As String) As Integer
                         For index As Integer = 0 To order.Length - 1
                             If String.Equals(SilaMarbleCategories.Normalize(order(index)), SilaMarbleCategories.Normalize(name), StringComparison.Ordinal) Then
                                 Return index
                             End If
                         Next
                         Return order.Length
                     End Function
        ' Ties in rank keep first-appearance order. If Defaults lists X before Y and rows show Z,
        ' Y, X, the output is X, Y, Z.
        Dim ordered = categoryOrder.Select(Function(name As String, position As Integer) New With {.Name = name, .Rank = rankOf(name), .Position = position}) _
                                   .OrderBy(Function(item) item.Rank).ThenBy(Function(item) item.Position)
        For Each entry In ordered
            ' A category whose amounts sum to zero is omitted, even if it has quantities.
            If amounts(entry.Name) = 0D Then Continue For
            Dim quantityParts As New List(Of String)
            For Each unit As String In units(entry.Name)
                Dim unitTotal As Decimal = quantities(entry.Name)(unit)
                ' Zero unit totals are left out. Totals of 3 and 2 in two units give "3 u1 + 2
                ' u2", where u1 and u2 are what ShortUnit returns for each unit.
                If unitTotal <> 0D Then quantityParts.Add(unitTotal.ToString("0.###", CultureInfo.CurrentCulture) & " " & SilaMarbleReportProjection.ShortUnit(unit))
            Next
            result.Rows.Add(entry.Name, String.Join(" + ", quantityParts), amounts(entry.Name))
        Next

        Return result
    End Function

    Private Shared Function ReadText(ByVal row As DataRow, ByVal field As String) As String
        ' A missing column or DBNull gives empty text, and other values are converted with the
        ' current culture.
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return String.Empty
        Return Convert.ToString(row(field), CultureInfo.CurrentCulture)
    End Function

    Private Shared Function ReadDecimal(ByVal row As DataRow, ByVal field As String) As Decimal
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return 0D
        ' Missing or null values count as 0. Strings are parsed with the invariant culture, so the
        ' decimal separator must be '.'.
        Return Convert.ToDecimal(row(field), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadBoolean(ByVal row As DataRow, ByVal field As String) As Boolean
        ' Missing or null gives False, so a service flag of DBNull causes BuildTable to skip the
        ' line.
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return False
        Return Convert.ToBoolean(row(field), CultureInfo.InvariantCulture)
    End Function
End Class
