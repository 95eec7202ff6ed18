''' <summary>
''' تحمي التقارير الصادرة من بيانات المصنعيات فقط. مستند الأجور هو
''' المصدر الداخلي الوحيد للأجور، ولا يتم إنشاء أجور سالبة أو أرباح وهمية
''' من فرق عام بين المبلغ والتكلفة.
''' </summary>
Public NotInheritable Class SilaMarbleReportProjection
    Public Const ServiceIndent As String = "    "
    Public Const SketchPicturePixelWidth As Integer = 888
    Public Const SketchPicturePixelHeight As Integer = 168

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a fresh print table from the source rows for one print mode. Only the columns
    ''' that mode needs are created, so amount columns exist only in Detailed and
    ''' ServicesInvoice, and wage columns only in InternalWorkerPay.
    ''' </summary>
    Public Shared Function CreateSafeTable(source As DataTable, mode As SilaMarblePrintMode, canViewWorkerWages As Boolean) As DataTable
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
        If Not [Enum].IsDefined(GetType(SilaMarblePrintMode), mode) Then Throw New ArgumentOutOfRangeException(NameOf(mode))
        ' The permission check runs before any table is built, so a caller without wage rights
        ' gets no partial output.
        If mode = SilaMarblePrintMode.InternalWorkerPay AndAlso Not canViewWorkerWages Then
            Throw New UnauthorizedAccessException("لا تتوفر لديك صلاحية عرض وطباعة أجور الفنيين.")
        End If
        ' This check is also what lets the later ReadBoolean calls on IsService run without
        ' checking for the column.
        If Not source.Columns.Contains("IsService") Then Throw New ArgumentException("مصدر طباعة الرخام لا يحدد سطور المصنعيات.")
        Dim includeItemAmounts = mode = SilaMarblePrintMode.CustomerInvoice OrElse mode = SilaMarblePrintMode.ServicesInvoice
        Dim includeSketch = mode = SilaMarblePrintMode.SketchWorkOrder
        Dim target As New DataTable("MarbleLines")
        For Each columnName As String In {"Description", "MaterialName", "Dimensions", "Edges", "WorkerName", "UnitName", "QuantityUnit", "DisplayDescription", "EdgesWorker"}
            target.Columns.Add(columnName, GetType(String))
        Next
        target.Columns.Add("Quantity", GetType(Decimal))
        target.Columns.Add("IsPieceRow", GetType(Boolean))
        If includeSketch Then target.Columns.Add("Sketch", GetType(Object))
        ' ملاحظات الرسم تُحمَّل لكامل المجموعة، فلا يتأثر الأمر التشغيلي بما إذا
        ' كانت القطعة الأولى منها تحتوي خط الرسم أو نصوصاً حرة فقط.
        If includeSketch OrElse mode = SilaMarblePrintMode.OperationTicket Then target.Columns.Add("SketchNotes", GetType(String))
        If includeItemAmounts Then
            For Each columnName As String In {"UnitPrice", "GrossAmount", "DiscountAmount", "NetAmount"}
                If Not source.Columns.Contains(columnName) Then Throw New ArgumentException("مصدر طباعة الرخام ينقصه الحقل " & columnName)
                target.Columns.Add(columnName, GetType(Decimal))
            Next
        End If
        If mode = SilaMarblePrintMode.InternalWorkerPay Then
            ' All three wage fields are validated first, so a missing one throws before any
            ' wage column is added. SaleAmount and ServiceProfit are derived and are not
            ' required in the source.
            For Each columnName As String In {"WorkerRateText", "WorkerQuantity", "WorkerAmount"}
                If Not source.Columns.Contains(columnName) Then Throw New ArgumentException("مصدر الأجور المصرح به ينقصه الحقل " & columnName)
            Next
            target.Columns.Add("WorkerRateText", GetType(String))
            target.Columns.Add("WorkerQuantity", GetType(Decimal))
            target.Columns.Add("WorkerAmount", GetType(Decimal))
            target.Columns.Add("SaleAmount", GetType(Decimal))
            target.Columns.Add("ServiceProfit", GetType(Decimal))
        End If
        ' السعر والربح يُقيمان على مستوى السطر فقط. لذلك تبقى النسخة الداخلية
        ' مقتصرة على بيانات الأجور ولا ترث مبالغ مجموعة البيع أو صافيها.
        Dim hasLineAmounts As Boolean = source.Columns.Contains("NetAmount")
        Dim ordered = OrderedRows(source, mode)
        Dim pictureCache As New Dictionary(Of String, Byte())(StringComparer.Ordinal)
        Dim currentGroup As String = String.Empty
        Dim physicalLastItem As String = String.Empty
        Dim sketchSlots As Boolean = includeSketch OrElse mode = SilaMarblePrintMode.OperationTicket
        Dim groupSketchMarkups As New Dictionary(Of String, String)(StringComparer.Ordinal)
        ' The first non-empty PieceSketchMarkup in print order becomes the markup for the
        ' whole group. Later rows of the same group cannot replace it.
        If sketchSlots Then
            For Each probe As DataRow In ordered
                Dim probeGroup = ReadText(probe, "GroupID")
                Dim probeMarkup = ReadText(probe, "PieceSketchMarkup")
                If probeGroup.Length > 0 AndAlso probeMarkup.Length > 0 AndAlso Not groupSketchMarkups.ContainsKey(probeGroup) Then
                    groupSketchMarkups(probeGroup) = probeMarkup
                End If
            Next
        End If
        For Each original In ordered
            ' Skipped rows never reach the groupStarts logic, so they neither open a group nor
            ' change the last printed item name.
            If mode = SilaMarblePrintMode.CustomerInvoice AndAlso ReadFlag(original, "IsImplicit") Then Continue For
            If mode = SilaMarblePrintMode.ServicesInvoice AndAlso Not ReadBoolean(original, "IsService") Then Continue For
            Dim group = ReadText(original, "GroupID")
            Dim isService = ReadFlag(original, "IsService")
            Dim materialName = ReadText(original, "MaterialName")
            Dim itemName = ReadText(original, "Description")
            ' لا يجوز أن يسقط اسم عنصر القياس من أي مسار طباعة. السطر المستقل
            ' يصبح هو العنصر نفسه؛ وفي سطور الخدمة يدل اسم المادة على سطر القياس
            ' الأخير لاحتواء عدة سطور خدمة تحته.
            Dim lineRepresentsItem = (Not isService) OrElse (materialName.Length > 0 AndAlso String.Equals(materialName, itemName, StringComparison.Ordinal))
            ' كل المستندات الثمانية لا تقوم بإكمال اسم القطعة/العنصر داخل النص
            ' اعتماداً على الترتيب. وجود مجموعة جديدة هو المؤشر الوحيد، ومن يريد
            ' إلحاقاً نصياً يذكر الاسم صراحة داخل العنصر.
            Dim groupStarts As Boolean = group.Length > 0 AndAlso Not String.Equals(group, currentGroup, StringComparison.Ordinal)
            ' An ungrouped row clears the remembered item, so the next piece caption prints in
            ' full instead of "—".
            If group.Length = 0 Then physicalLastItem = String.Empty
            Dim sketchMarkupJson As String = String.Empty
            ' A failed TryGetValue leaves the string as Nothing, so it is reset here. The
            ' Length checks below would otherwise throw.
            If sketchSlots AndAlso group.Length > 0 AndAlso Not groupSketchMarkups.TryGetValue(group, sketchMarkupJson) Then
                sketchMarkupJson = String.Empty
            End If
            If groupStarts Then
                currentGroup = group
                Dim itemText As String = If(materialName.Length > 0, materialName, itemName)
                ' دائماً نُفرغ العمود العددي لسطور العنصر. الأبعاد تبقى على
                ' السطور التي تمثل القياس نفسه ولا تنتقل إلى سطر إلحاقي مستقل.
                If Not lineRepresentsItem Then
                    Dim itemRow = target.NewRow()
                    itemRow("Description") = itemText
                    itemRow("MaterialName") = materialName
                    itemRow("Dimensions") = CompactDimensions(original)
                    itemRow("DisplayDescription") = ItemCaption(itemText, physicalLastItem)
                    itemRow("Edges") = String.Empty
                    itemRow("EdgesWorker") = String.Empty
                    itemRow("WorkerName") = String.Empty
                    itemRow("UnitName") = String.Empty
                    itemRow("QuantityUnit") = String.Empty
                    itemRow("IsPieceRow") = True
                    If mode = SilaMarblePrintMode.InternalWorkerPay Then itemRow("WorkerRateText") = String.Empty
                    ' عند بداية القطعة تظهر صورتها مرة واحدة فقط دون أن تتحول إلى سطر
                    ' خدمة مكرر؛ لذلك تتعلق الملاحظات بالصورة نفسها وتبقى بجانبها.
                    If includeSketch AndAlso sketchMarkupJson.Length > 0 Then itemRow("Sketch") = PictureFor(pictureCache, original, 0, sketchMarkupJson)
                    Dim headerNotes = SketchNotesText(sketchMarkupJson)
                    If sketchSlots Then itemRow("SketchNotes") = headerNotes
                    If headerNotes.Length > 0 Then itemRow("DisplayDescription") = Convert.ToString(itemRow("DisplayDescription")) & NotesBlock(headerNotes)
                    target.Rows.Add(itemRow)
                    physicalLastItem = itemText
                End If
            End If
            Dim row = target.NewRow()
            For Each columnName As String In {"Description", "MaterialName", "Dimensions", "Edges", "WorkerName", "UnitName"}
                row(columnName) = ReadText(original, columnName)
            Next
            row("Quantity") = ReadDecimal(original, "Quantity")
            ' A service row counts as a piece row only when it both opens its group and stands
            ' for the item.
            row("IsPieceRow") = (Not isService OrElse (groupStarts AndAlso lineRepresentsItem))
            ' The quantity is shown with up to three decimals in the current culture. For
            ' example, 12.3456 in "متر مربع" prints as "12.346 م²". A null quantity prints as
            ' "0".
            row("QuantityUnit") = ReadDecimal(original, "Quantity").ToString("0.###", Globalization.CultureInfo.CurrentCulture) & " " & ShortUnit(ReadText(original, "UnitName"))
            If Not isService Then
                row("Edges") = String.Empty
                row("WorkerName") = String.Empty
            End If
            ' كل سطور القياس تحتفظ بأبعاده ليبقى الجدول محاسبياً واضحاً. وأما سطور
            ' الخدمة التي تشترك في اسم مادة واحد فتُعرض أبعاد المادة مرة واحدة فقط.
            row("Dimensions") = CompactDimensions(original)
            ' Within a group, only the opening row that stands for the item keeps its
            ' dimensions. Ungrouped rows always keep theirs.
            If group.Length > 0 AndAlso (Not groupStarts OrElse Not lineRepresentsItem) Then
                row("Dimensions") = String.Empty
            End If
            If group.Length > 0 AndAlso groupStarts AndAlso lineRepresentsItem Then
                Dim itemText As String = If(materialName.Length > 0, materialName, itemName)
                row("DisplayDescription") = ItemCaption(itemText, physicalLastItem)
                physicalLastItem = itemText
            ElseIf group.Length > 0 AndAlso isService AndAlso Not lineRepresentsItem Then
                ' سطور الخدمة الثانوية تحت القياس الرئيسي تُزاح كما كان
                ' يفعل التقرير التشغيلي، لتظهر تبعيتها بوضوح دون اللجوء إلى دمج
                ' يشوه المصدر المحاسبي. السطر الخدمي غير المرتبط بعنصر رئيسي يبقى
                ' في موضعه الطبيعي.
                row("DisplayDescription") = ServiceIndent & itemName
            Else
                row("DisplayDescription") = itemName
            End If
            ' The group markup goes only on the piece's opening row. Other service or item
            ' rows fall back to their own SketchMarkup. Subordinate non-service rows get none.
            Dim effectiveSketchMarkup As String = If(groupStarts AndAlso lineRepresentsItem AndAlso sketchMarkupJson.Length > 0, sketchMarkupJson, If(isService OrElse lineRepresentsItem, ReadText(original, "SketchMarkup"), String.Empty))
            ' في نسخة الورشة تصبح الملاحظات التشغيلية جزءاً من مستند القطعة نفسها
            ' عند بداية المجموعة أو عند سطر الخدمة الممثل لها، دون أن تقيد ملاحظات
            ' نوع المصنعية الفردية نسخ الرسم الثابت الخاص بها في بقية الأسطر.
            If Not sketchSlots Then effectiveSketchMarkup = String.Empty
            ' A SketchNotes value already present in the source takes precedence over notes
            ' parsed from the markup.
            Dim effectiveSketchNotes As String = ReadText(original, "SketchNotes")
            If effectiveSketchNotes.Length = 0 Then effectiveSketchNotes = SketchNotesText(effectiveSketchMarkup)
            ' عمود ملاحظات الرسم ثابت لكل سطر في ورقة العمل.
            If target.Columns.Contains("SketchNotes") Then row("SketchNotes") = effectiveSketchNotes
            ' The notes follow the row's indentation, so the notes of an indented service stay
            ' visually under it.
            If effectiveSketchNotes.Length > 0 AndAlso (includeSketch OrElse mode = SilaMarblePrintMode.OperationTicket) Then row("DisplayDescription") = Convert.ToString(row("DisplayDescription")) & NotesBlock(effectiveSketchNotes, If(Convert.ToString(row("DisplayDescription")).StartsWith(ServiceIndent, StringComparison.Ordinal), ServiceIndent, String.Empty))
            ' This is copied after non-service rows had Edges cleared, so those rows also get
            ' an empty EdgesWorker.
            row("EdgesWorker") = System.Convert.ToString(row("Edges"))
            ' Implicit rows keep DBNull amounts even in modes that show amounts.
            If includeItemAmounts AndAlso Not ReadFlag(original, "IsImplicit") Then
                For Each columnName As String In {"UnitPrice", "GrossAmount", "DiscountAmount", "NetAmount"}
                    row(columnName) = ReadDecimal(original, columnName)
                Next
            End If
            If mode = SilaMarblePrintMode.InternalWorkerPay Then
                row("WorkerRateText") = ReadText(original, "WorkerRateText")
                row("WorkerQuantity") = ReadDecimal(original, "WorkerQuantity")
                row("WorkerAmount") = ReadDecimal(original, "WorkerAmount")
                ' المبلغ ليس مبلغ المقاس، بل صافي مبلغ السطر؛ أما الربح فعلى مستوى
                ' السطر فقط. لا يوجد ربح للمادة ولا تقسيم نسبي للتكلفة.
                Dim saleAvailable = hasLineAmounts AndAlso Not ReadFlag(original, "IsImplicit") AndAlso Not original.IsNull("NetAmount")
                If saleAvailable Then row("SaleAmount") = ReadDecimal(original, "NetAmount")
                ' Non-service rows keep SaleAmount but carry no wage fields.
                If Not isService Then
                    row("WorkerQuantity") = DBNull.Value
                    row("WorkerAmount") = DBNull.Value
                ElseIf saleAvailable Then
                    ' Example: NetAmount 500 and WorkerAmount 350 give a ServiceProfit of 150.
                    ' A missing WorkerAmount reads as 0, so the profit then equals NetAmount.
                    row("ServiceProfit") = ReadDecimal(original, "NetAmount") - ReadDecimal(original, "WorkerAmount")
                End If
            End If
            If includeSketch Then
                ' Only the low four bits of EdgesMask are passed as edges. CInt rounds the
                ' decimal before masking. Non-service rows get a picture only when they carry
                ' markup.
                If isService OrElse effectiveSketchMarkup.Length > 0 Then row("Sketch") = PictureFor(pictureCache, original, If(isService, CInt(ReadDecimal(original, "EdgesMask")) And 15, 0), effectiveSketchMarkup)
            End If
            target.Rows.Add(row)
        Next
        Return target
    End Function

    Public Shared Function ShortUnit(unit As String) As String
        If String.IsNullOrEmpty(unit) Then Return String.Empty
        ' The trimmed value is used only for matching. An unmatched unit is returned
        ' untrimmed.
        Dim value As String = unit.Trim()
        If String.Equals(value, "متر مربع", StringComparison.Ordinal) Then Return "م²"
        If String.Equals(value, "متر طولي", StringComparison.Ordinal) Then Return "م.ط"
        Return unit
    End Function

    Public Shared Function CompactDimensions(row As DataRow) As String
        Dim length As Decimal = ReadDecimal(row, "LengthCm")
        Dim width As Decimal = ReadDecimal(row, "WidthCm")
        ' Without a positive length and width, the stored Dimensions text is used instead.
        ' Example: 120, 60.5 and PieceCount 0 give "120 × 60.5 × 1".
        If length <= 0D OrElse width <= 0D Then Return ReadText(row, "Dimensions")
        Dim count As Decimal = ReadDecimal(row, "PieceCount")
        If count <= 0D Then count = 1D
        Return length.ToString("0.##", Globalization.CultureInfo.CurrentCulture) & " × " & width.ToString("0.##", Globalization.CultureInfo.CurrentCulture) & " × " & count.ToString("0.##", Globalization.CultureInfo.CurrentCulture)
    End Function

    Private Shared Function ItemCaption(itemName As String, lastItem As String) As String
        ' أي اختلاف بين الاسم السابق والحالي يعني أننا أمام عنصر جديد ويجب
        ' إظهاره كاملاً.
        If Not String.Equals(itemName, lastItem, StringComparison.Ordinal) Then Return itemName
        Return "—"
    End Function

    Private Shared Function PictureFor(cache As Dictionary(Of String, Byte()), row As DataRow, edgeMask As Integer, Optional markupJson As String = Nothing) As Object
        Dim length As Decimal = ReadDecimal(row, "LengthCm")
        Dim width As Decimal = ReadDecimal(row, "WidthCm")
        Dim count As Decimal = ReadDecimal(row, "PieceCount")
        ' DBNull rather than an empty image is returned when length or width is not positive.
        If length <= 0D OrElse width <= 0D Then Return DBNull.Value
        ' The key uses the raw PieceCount, not the defaulted one. A Nothing markup and an
        ' empty markup share one cache entry.
        Dim key As String = length.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & width.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & count.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & edgeMask.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & If(markupJson, String.Empty)
        Dim picture As Byte() = Nothing
        If Not cache.TryGetValue(key, picture) Then
            picture = VelratoMarbleSketchRenderer.RenderPng(SketchPicturePixelWidth, SketchPicturePixelHeight, length, width, count, CType(edgeMask, SilaMarbleEdges), Nothing, markupJson)
            cache(key) = picture
        End If
        Return picture
    End Function

    Public Shared Function SketchNotesText(markupJson As String) As String
        If String.IsNullOrWhiteSpace(markupJson) Then Return String.Empty
        Dim markup As VelratoMarbleSketchMarkup = Nothing
        ' Unparsable markup yields no notes rather than an error.
        If Not VelratoMarbleSketchMarkup.TryParse(markupJson, markup) OrElse markup Is Nothing Then Return String.Empty
        ' ما يُحمَل إلى الجدول هو نصوص الملاحظات المكتوبة فقط، مرقّمة تسلسلياً.
        Return String.Join(Environment.NewLine, markup.TypedNoteTexts().Select(Function(text, index) NoteLine(index + 1, text)))
    End Function

    Public Shared Function NoteLine(number As Integer, text As String) As String
        ' الطباعة وحدها هي مكان فرض اتجاه "1- نص الملاحظة". رمز RLM قبل الرقم
        ' وبعد الشرطة يثبت الاتجاه من اليمين إلى اليسار، فلا ينقلب الرقم إلى
        ' طرف الملاحظة ولا يطغى محتوى الملاحظة على بداية السطر.
        Return ChrW(&H200F) & number.ToString(Globalization.CultureInfo.InvariantCulture) & "- " & ChrW(&H200F) & text
    End Function

    ' السطر الجديد في البداية يفصل كتلة الملاحظات عن نص الوصف، وكل سطر
    ' ملاحظة يُزاح بالإزاحة نفسها الممنوحة لعنوان الملاحظات.
    Public Shared Function NotesBlock(notes As String, Optional indent As String = "") As String
        ' Without an indent, the notes are appended exactly as given.
        If String.IsNullOrEmpty(indent) Then Return Environment.NewLine & "ملاحظات:" & Environment.NewLine & notes
        Return Environment.NewLine & indent & "ملاحظات:" & Environment.NewLine & String.Join(Environment.NewLine, notes.Split(New String() {Environment.NewLine}, StringSplitOptions.None).Select(Function(line) indent & line))
    End Function

    Friend Shared Function OrderedRows(source As DataTable, mode As SilaMarblePrintMode) As DataRow()
        ' Sorting happens first and grouping second. Each group then appears where its first
        ' sorted row fell.
        Return KeepPiecesTogether(source, OrderedRowsCore(source, mode))
    End Function

    Private Shared Function GroupsEveryPiece(mode As SilaMarblePrintMode) As Boolean
        Return mode = SilaMarblePrintMode.OperationTicket OrElse mode = SilaMarblePrintMode.SketchWorkOrder
    End Function

    ' تماسك القطع: كل قطعة تُطبع كاملة (كل مواد سطر القياس ثم كل سطور خدماتها)
    ' قبل الانتقال إلى القطعة التالية، وتُجمع السطور حسب حقل GroupID.
    Private Shared Function KeepPiecesTogether(source As DataTable, ordered As DataRow()) As DataRow()
        ' Without a GroupID column the sorted order is returned unchanged.
        If Not source.Columns.Contains("GroupID") Then Return ordered
        Dim groupsInOrder As New List(Of List(Of DataRow))()
        Dim byGroup As New Dictionary(Of String, List(Of DataRow))(StringComparer.Ordinal)
        For Each current In ordered
            Dim group = ReadText(current, "GroupID")
            Dim slot As List(Of DataRow) = Nothing
            ' Each ungrouped row gets its own slot and stays in its position. Example: A1, B1,
            ' A2 become A1, A2, B1.
            If group.Length = 0 OrElse Not byGroup.TryGetValue(group, slot) Then
                slot = New List(Of DataRow)()
                groupsInOrder.Add(slot)
                If group.Length > 0 Then byGroup(group) = slot
            End If
            slot.Add(current)
        Next
        Return groupsInOrder.SelectMany(Function(slot) slot).ToArray()
    End Function

    Private Shared Function OrderedRowsCore(source As DataTable, mode As SilaMarblePrintMode) As DataRow()
        ' Without RowOrder the table's own row order is used.
        If Not source.Columns.Contains("RowOrder") Then Return source.Select()
        ' Outside the grouping modes and without IsImplicit, rank could never differ, so a
        ' plain RowOrder sort is used.
        If Not GroupsEveryPiece(mode) AndAlso Not source.Columns.Contains("IsImplicit") Then Return source.Select(String.Empty, "RowOrder ASC")
        Dim firstOrder As New Dictionary(Of String, Decimal)()
        If GroupsEveryPiece(mode) Then
            ' In the grouping modes, every row of a group sorts at the group's smallest
            ' RowOrder. This places whole pieces by their earliest row.
            For Each current In source.Select()
                Dim group = ReadText(current, "GroupID")
                Dim order = ReadDecimal(current, "RowOrder")
                If group.Length > 0 Then
                    If Not firstOrder.ContainsKey(group) OrElse order < firstOrder(group) Then firstOrder(group) = order
                End If
            Next
        End If
        Return source.Select().Select(Function(row)
                                          Dim group = ReadText(row, "GroupID")
                                          Dim position = If(GroupsEveryPiece(mode) AndAlso group.Length > 0, firstOrder(group), ReadDecimal(row, "RowOrder"))
                                          ' الأمتار الطولية تنتمي إلى القياس الرئيسي؛ أما الخدمات الإضافية كالوسط أو
                                          ' الفتحة فتنتمي إلى ترتيب خدمتها المستقل. هذا الفصل يبقي الخدمات الإضافية
                                          ' مرتبة تحت قياسها ومستقيمة في التقارير مهما اختلفت قيم Order الخام.
                                          Dim rankByOrder = If(ReadFlag(row, "IsImplicit"), 1, If(source.Columns.Contains("IsService") AndAlso ReadBoolean(row, "IsService"), 2, 0))
                                          Return New With {.Row = row, .Group = position, .Rank = rankByOrder, .Order = ReadDecimal(row, "RowOrder")}
                                      End Function).OrderBy(Function(item) item.Group).ThenBy(Function(item) item.Rank).ThenBy(Function(item) item.Order).Select(Function(item) item.Row).ToArray()
    End Function

    Private Shared Function ReadFlag(row As DataRow, field As String) As Boolean
        ' A missing column or a null value reads as False.
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return False
        Return Convert.ToBoolean(row(field), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Null cells add zero, and a missing column totals 0. All rows are summed, including
    ''' synthetic header rows.
    ''' </summary>
    Public Shared Function Total(table As DataTable, field As String) As Decimal
        If Not table.Columns.Contains(field) Then Return 0D
        Dim result As Decimal = 0D
        For Each row As DataRow In table.Rows
            result += ReadDecimal(row, field)
        Next
        Return result
    End Function

    Private Shared Function ReadText(row As DataRow, field As String) As String
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return String.Empty
        Return Convert.ToString(row(field), Globalization.CultureInfo.CurrentCulture)
    End Function

    Private Shared Function ReadDecimal(row As DataRow, field As String) As Decimal
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return 0D
        ' Values are converted with the invariant culture, so a text value like "1.5" parses
        ' the same on every machine.
        Return Convert.ToDecimal(row(field), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadBoolean(row As DataRow, field As String) As Boolean
        ' Unlike ReadFlag, this assumes the column exists, and it throws if it does not.
        If row.IsNull(field) Then Return False
        Return Convert.ToBoolean(row(field), Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

Public NotInheritable Class SilaMarbleSummary
    Public ReadOnly Property Items As DataTable
    Public ReadOnly Property Services As DataTable
    Public Property ShowItemAmount As Boolean
    Public Property ShowServiceAmount As Boolean
    Public Property ServiceAmountCaption As String = "المبلغ"

    Public Sub New()
        _Items = New DataTable("MarbleSummaryItems")
        Items.Columns.Add("Name", GetType(String))
        Items.Columns.Add("Pieces", GetType(Decimal))
        Items.Columns.Add("Area", GetType(Decimal))
        Items.Columns.Add("Amount", GetType(Decimal))
        Items.Columns.Add("IsTotal", GetType(Boolean))
        _Services = New DataTable("MarbleSummaryServices")
        Services.Columns.Add("Name", GetType(String))
        Services.Columns.Add("Unit", GetType(String))
        Services.Columns.Add("Quantity", GetType(Decimal))
        Services.Columns.Add("QuantityText", GetType(String))
        Services.Columns.Add("Amount", GetType(Decimal))
        Services.Columns.Add("IsTotal", GetType(Boolean))
    End Sub

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' A summary counts as empty only when both the items table and the services table
            ' have no rows.
            Return Items.Rows.Count = 0 AndAlso Services.Rows.Count = 0
        End Get
    End Property
End Class
