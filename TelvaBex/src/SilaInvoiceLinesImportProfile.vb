' Imports rows pasted as invoice lines. It declares the accepted columns, checks each row on its
' own, then matches items, units and stock against the database, and saves through the invoice
' screen's ImportLines delegate. ValidateRow runs per row. ResolveLookups then works only on rows
' without errors and stores the matched ItemID and UnitID in each row's ResolvedIds. SaveAsync
' runs RequirePreviewConfirmation first and then reads those ids back. A row whose quantity is
' zero or less is card-only: it may create a new item card but is never sent as an invoice line,
' and new cards are created before any line reaches the invoice.
Imports System.Data.SqlClient

' ------------------------------------------------------------------------------------------------
' أسطر الفاتورة
' - يدمج معها إنشاء بطاقات الأصناف الجديدة (تبويب بيانات الصنف) خلف مفتاح الصلاحية.
' ------------------------------------------------------------------------------------------------
Public NotInheritable Class SilaInvoiceLinesImportProfile
    Inherits SilaImportProfile

    ''' <summary>
    ''' Supplies every switch the checks and the save depend on (permissions, form type, sheet,
    ''' store, invoice id), plus the ImportLines delegate that writes the lines.
    ''' </summary>
    Private ReadOnly _settings As SilaInvoiceImportSettings
    ''' <summary>
    ''' Built once in the constructor and returned as-is by Columns; HasItemData at 200 also scans
    ''' it to detect item-data cells.
    ''' </summary>
    Private ReadOnly _columns As List(Of VelratoImportColumnDefinition)

    Sub New(settings As SilaInvoiceImportSettings)
        If settings Is Nothing Then
            Throw New ArgumentNullException(NameOf(settings))
        End If

        _settings = settings

        _columns = New List(Of VelratoImportColumnDefinition)
        ' Each definition takes a field name, a caption, a column type and a flag, then the header
        ' texts that map to the same field. Field names such as Kmia, Sar and SlahiaDate are the
        ' keys the rest of the class reads rows with.
        _columns.Add(New VelratoImportColumnDefinition("ItemCode", "كود الصنف", SilaImportColumnType.Text, False,
            "رمز الصنف", "Item Code"))
        _columns.Add(New VelratoImportColumnDefinition("ItemID", "رقم الصنف", SilaImportColumnType.Integer, False,
            "ItemID") With {.Width = 90})
        _columns.Add(New VelratoImportColumnDefinition("ItemBarcode", "الباركود", SilaImportColumnType.Text, False,
            "رقم الباركود", "باركود", "Barcode"))
        _columns.Add(New VelratoImportColumnDefinition("ItemName", "اسم الصنف", SilaImportColumnType.Text, False,
            "اسم المادة", "الصنف", "Item Name", "البيان") With {.Width = 220, .FirstLineOnly = True})
        _columns.Add(New VelratoImportColumnDefinition("UnitName", "الوحدة", SilaImportColumnType.Text, False,
            "اسم الوحدة", "DefultUnity", "Unit"))
        _columns.Add(New VelratoImportColumnDefinition("CategoryPath", "الفئة", SilaImportColumnType.Text, False,
            "مسار الفئة", "المسار الكامل للفئة", "اسم الفئة",
            "Category", "Category Path", "Category Name", "CategoryName") With {.Width = 180})
        _columns.Add(New VelratoImportColumnDefinition("Kmia", "الكمية", SilaImportColumnType.Decimal, True,
            "العدد", "Qty", "Quantity", "FatoraKmia") With {.SummarySum = True})
        _columns.Add(New VelratoImportColumnDefinition("Sar", "السعر", SilaImportColumnType.Decimal, False,
            "سعر الوحدة", "Price", "CurrSar", "سعر"))
        _columns.Add(New VelratoImportColumnDefinition("SlahiaDate", "تاريخ الصلاحية", SilaImportColumnType.Date, False,
            "الصلاحية", "Expiry"))
        ' الأرقام التسلسلية: عدة أرقام في الخلية الواحدة.
        _columns.Add(New VelratoImportColumnDefinition("SerialNumbers", "الأرقام التسلسلية", SilaImportColumnType.Text, False,
            "الرقم التسلسلي", "أرقام تسلسلية", "Serial Numbers", "Serial No", "SN") With {.Width = 200})

        ' أعمدة بيانات الصنف لإنشاء الأصناف الجديدة.
        Dim primaryFieldNames = _columns.Select(Function(c) c.FieldName).ToList()
        ' The field names gathered so far are handed to ItemDataColumns before its item-data
        ' columns are appended. The list therefore holds the primary invoice columns first and the
        ' item-card columns after them.
        _columns.AddRange(SilaImportNewItemSupport.ItemDataColumns("بيانات الصنف", primaryFieldNames))

        ' أعمدة تُتجاهل عند الاستيراد: الإجمالي والترقيم.
        _columns.Add(VelratoImportColumnDefinition.IgnoredColumn("Sum", "الإجمالي", "المجموع", "القيمة"))
        ' The ignored total and row-number columns are added last, so headers such as a totals
        ' column are recognised and not mapped to any field.
        _columns.Add(VelratoImportColumnDefinition.IgnoredColumn("RowSerial", "ت.م", "م", "#", "Seq"))
    End Sub

    Public Overrides ReadOnly Property Key As String
        Get
            Return "InvoiceLines"
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "أسطر الفاتورة"
        End Get
    End Property

    Public Overrides ReadOnly Property Columns As IList(Of VelratoImportColumnDefinition)
        Get
            Return _columns
        End Get
    End Property

    Public Overrides ReadOnly Property AllowsAcceptingErrors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property WritesOwnHistory As Boolean
        Get
            Return True
        End Get
    End Property

    ' سطر كميته صفر أو أقل لا يدخل الفاتورة؛ تُنشأ بطاقة صنفه فقط إن كان جديداً.
    Private Shared Function IsCardOnly(row As SilaImportRow) As Boolean
        ' The quantity is read with a default of 0, so a row read as that default also counts as
        ' card-only. For example, Kmia of 0 or -3 returns True and Kmia of 0.5 returns False.
        Return row.GetDecimal("Kmia", 0D) <= 0D
    End Function

    Public Overrides Sub ValidateRow(row As SilaImportRow, context As VelratoImportHostContext)
        ' The base checks run first, so the cell errors they record are visible to the quantity
        ' test below.
        MyBase.ValidateRow(row, context)

        ' كمية ≤ 0: ليست خطأ؛ السطر لا يدخل الفاتورة بل تُنشأ بطاقته وفئته إن كان جديداً.
        If row.HasValue("Kmia") AndAlso row.GetDecimal("Kmia", 0D) <= 0D AndAlso Not row.CellErrors.ContainsKey("Kmia") Then
            row.AddWarning("Kmia",
                "الكمية صفر أو أقل: لن يدخل السطر الفاتورة، وتُنشأ بطاقة الصنف وفئته إن كان جديدًا.")
        End If

        If row.HasValue("Sar") AndAlso row.GetDecimal("Sar", 0D) < 0D Then
            row.AddError("Sar", "السعر لا يكون سالباً.")
        End If
        ' إلزام إدخال السعر، ما عدا المستند من النوع 10.
        If _settings.PriceRequired AndAlso _settings.FormType <> 10 AndAlso row.HasValue("Sar") AndAlso row.GetDecimal("Sar", 0D) = 0D Then
            row.AddError("Sar", "أدخل سعر الصنف.")
        End If
        ' السعر المكتوب يحتاج صلاحية تغيير السعر؛ وإن ترك فارغاً أُخذ السعر المعتاد.
        If row.HasValue("Sar") AndAlso Not _settings.CanChangePrice Then
            row.AddError("Sar", "لا تملك صلاحية تغيير السعر؛ احذف عمود السعر ليؤخذ السعر المعتاد.")
        End If

        ' At least one of the four identifiers is needed. Without one, ResolveLookups has nothing
        ' to match, so the row is stopped here.
        If Not row.HasValue("ItemCode") AndAlso Not row.HasValue("ItemID") AndAlso Not row.HasValue("ItemBarcode") _
            AndAlso Not row.HasValue("ItemName") Then
            row.AddError("ItemName", "حدد الصنف بالكود أو الرقم أو الباركود أو الاسم.")
        End If
    End Sub

    ''' <summary>
    ''' Runs four batched matches (code, id, barcode, name) over all error-free rows, resolves each
    ''' row to one item, and sends rows left unmatched to the new-item preview. It then checks the
    ''' matched rows against the item card, the sheet scope, the current invoice and the store
    ''' balance. Serial numbers are checked last. Problems go onto the rows as errors or warnings;
    ''' the returned preview only carries what AddNewItemPreview adds.
    ''' </summary>
    Public Overrides Function ResolveLookups(rows As IList(Of SilaImportRow), context As VelratoImportHostContext) _
        As SilaImportLookupPreview

        Dim preview = New SilaImportLookupPreview()

        ' One open connection is shared by the lookup object and every query helper below, and it
        ' is disposed when the method ends.
        Using cn = New SqlConnection(context.ConnectionString)
            cn.Open()
            Dim lookup = New SilaImportItemLookup(cn, context.ConnectionString)

            ' مطابقة الصنف بالكود أو الرقم أو الباركود أو الاسم.
            Dim validRows = rows.Where(Function(r) Not r.HasErrors).ToList()
            Dim codeMatches = lookup.ByCodes(validRows.Select(Function(r) r.GetText("ItemCode")))
            Dim idMatches = lookup.ExistingIds(validRows.Select(Function(r) r.GetLong("ItemID")) _
                .Where(Function(id) id > 0))
            Dim barcodeMatches = lookup.ByBarcodes(validRows.Select(Function(r) r.GetText("ItemBarcode")), _
                _settings.IncludePackageBarcode)
            Dim nameMatches = lookup.ByNames(validRows.Select(Function(r) r.GetText("ItemName")))
            ' Item names are loaded only for ids typed in the ItemID column, so displayName
            ' returns an empty string for any other id.
            Dim itemsById = lookup.LoadItems(validRows.Select(Function(r) r.GetLong("ItemID")) _
                .Where(Function(id) id > 0).Distinct().ToList())
            Dim displayName As Func(Of Long, String) = _
                Function(id) If(itemsById.ContainsKey(id), itemsById(id).ItemName, "")

            ' أسطر لا ترتبط بصنف مسجل — تصلح بإنشائها إن سمحت الصلاحية.
            Dim newItemCandidates = New List(Of SilaImportRow)()
            For Each row In validRows
                Dim resolvedId = SilaImportItemLookup.ResolveRow(row, codeMatches, idMatches, _
                    barcodeMatches, nameMatches, False, displayName)
                If resolvedId > 0 Then
                    row.ResolvedIds("ItemID") = resolvedId
                ElseIf Not row.HasErrors Then
                    newItemCandidates.Add(row)
                End If
            Next
            ' معاينة الأصناف الجديدة.
            SilaImportNewItemSupport.AddNewItemPreview(newItemCandidates, cn, context, preview, NewItemPolicy())

            ' الوحدة والتكرار والمخزون والصلاحية تُفحص للأسطر المطابقة.
            Dim resolvedItemRows = validRows.Where(Function(r) r.GetResolvedId("ItemID") > 0).ToList()
            ' Keyed by the row's ClientKey. It carries each row's unit multiplier to
            ' ValidateSerialNumbers, which has no access to the resolved unit objects.
            Dim unitFactors = New Dictionary(Of Guid, Decimal)()

            Dim itemIDs = resolvedItemRows.Select(Function(r) CLng(r.GetResolvedId("ItemID"))).Distinct().ToList()
            Dim itemsInfo = lookup.LoadItems(itemIDs)
            Dim unitsByItem = lookup.LoadUnits(itemIDs)

            ' الأصناف المسموح بها في الدفتر إن كان مقيداً.
            Dim sheetScope = If(_settings.SheetScopeFiltered, SheetScopedItems(cn, itemIDs), Nothing)

            ' أصناف الفاتورة الحالية.
            Dim invoiceLines = Me.InvoiceLines(cn)

            ' أصناف الخدمة: يُسمح بتكرارها ولا يُفحص مخزونها.
            Dim serviceItems = Me.ServiceItems(cn, itemIDs)

            ' تكرار الصنف في الملف: المفتاح (ItemID, UnitID, تاريخ الصلاحية)؛ تنبيه فقط لا خطأ.
            Dim seenItemUnitExpiry = New Dictionary(Of String, Integer)(StringComparer.Ordinal)

            ' مجموع الكمية المطلوبة لكل صنف بوحدته الأساسية لمقارنتها برصيد المخزن.
            Dim qtyTotalForItem = New Dictionary(Of Long, Decimal)()

            For Each row In resolvedItemRows
                Dim itemId = row.GetResolvedId("ItemID")
                Dim info As SilaImportItemInfo = Nothing
                itemsInfo.TryGetValue(itemId, info)

                ' صنف موقوف الحركة.
                If info IsNot Nothing AndAlso info.IsStopped Then
                    row.AddError("ItemName", "تم إيقاف حركة هذا الصنف.")
                    ' A stopped or out-of-scope item gets no unit, so its row is left out of every
                    ' later check in this loop, including the stock total.
                    Continue For
                End If
                ' صنف خارج نطاق الدفتر.
                If sheetScope IsNot Nothing AndAlso Not sheetScope.Contains(itemId) Then
                    row.AddError("ItemName", "الصنف غير مسموح في هذا الدفتر.")
                    Continue For
                End If

                Dim unitsList As List(Of SilaImportUnitInfo) = Nothing
                unitsByItem.TryGetValue(itemId, unitsList)
                ' When no unit matches, the row gets no UnitID and no unit factor. SaveAsync later
                ' reports it as a failed row because its unit is undefined.
                Dim resolvedUnit = SilaImportItemLookup.ResolveUnit(row, unitsList)

                If resolvedUnit IsNot Nothing Then
                    row.ResolvedIds("UnitID") = resolvedUnit.UnitID
                    ' A unit quantity of zero or less is treated as 1. For example, a box unit
                    ' with UnitKmia 12 stores 12, and a unit with UnitKmia 0 stores 1.
                    unitFactors(row.ClientKey) = If(resolvedUnit.UnitKmia <= 0D, 1D, resolvedUnit.UnitKmia)

                    ' صنف موجود: أعمدة بيانات الصنف لا تُستعمل ولا تعدّل بطاقته.
                    If SilaImportNewItemSupport.HasItemData(row, _columns) Then
                        row.AddWarning("", "الصنف موجود؛ أعمدة «بيانات الصنف» لا تُستعمل ولا تعدّل بطاقته.")
                    End If

                    ' الفحوص التالية للأسطر التي تدخل الفاتورة فقط.
                    If Not IsCardOnly(row) Then

                        '   1) تكرار الصنف بنفس الوحدة/الصلاحية.
                        Dim itemDupKey = itemId.ToString(Globalization.CultureInfo.InvariantCulture) & "|" _
                            & resolvedUnit.UnitID.ToString(Globalization.CultureInfo.InvariantCulture) & "|" _
                            & If(row.GetDate("SlahiaDate").HasValue, _
                                 row.GetDate("SlahiaDate").Value.ToString("yyyyMMdd", _
                                     Globalization.CultureInfo.InvariantCulture), "")
                        Dim serviceAllowsDup = serviceItems.Contains(itemId)
                        Dim firstRowNo As Integer = 0
                        If seenItemUnitExpiry.TryGetValue(itemDupKey, firstRowNo) Then
                            ' A duplicate is only ever a warning. The wording depends on whether
                            ' repeats are allowed in settings or the item is a service item.
                            If _settings.AllowRepeatItem OrElse serviceAllowsDup Then
                                row.AddWarning("ItemName", _
                                    "الصنف مكرر مع السطر " & firstRowNo.ToString(Globalization.CultureInfo.InvariantCulture) & ".")
                            Else
                                row.AddWarning("ItemName", _
                                    "الصنف مكرر مع السطر " & firstRowNo.ToString(Globalization.CultureInfo.InvariantCulture) _
                                    & "؛ تكرار الصنف مطفأ في الإعدادات فقد لا يدخل هذا السطر الفاتورة.")
                            End If
                        Else
                            ' Only the first occurrence is stored, so the third copy of a key also
                            ' names the first row and not the second.
                            seenItemUnitExpiry.Add(itemDupKey, row.RowNo)
                        End If
                        '   2) الصنف مدرج في الفاتورة بنفس الوحدة.
                        Dim invoiceDupKey = itemId.ToString(Globalization.CultureInfo.InvariantCulture) & "|" _
                            & resolvedUnit.UnitID.ToString(Globalization.CultureInfo.InvariantCulture)
                        ' Compared with lines already saved on the open invoice in the same
                        ' "ItemID|UnitID" form that InvoiceLines builds, so expiry plays no part
                        ' here.
                        If invoiceLines.Contains(invoiceDupKey) Then
                            If _settings.AllowRepeatItem OrElse serviceAllowsDup Then
                                row.AddWarning("ItemName", "الصنف موجود في الفاتورة؛ سيضاف سطر جديد.")
                            Else
                                row.AddWarning("ItemName", "الصنف مدرج في الفاتورة مسبقًا؛ تكرار الصنف مطفأ في الإعدادات فقد لا يدخل هذا السطر.")
                            End If
                        End If
                        '   3) تاريخ الصلاحية فارغ في صنف يعمل بها.
                        If _settings.ExpiryEnabled AndAlso info IsNot Nothing AndAlso info.HasSlahia _
                            AndAlso Not row.GetDate("SlahiaDate").HasValue Then
                            row.AddWarning("SlahiaDate", "لم يتم إدخال تاريخ الصلاحية لهذا الصنف.")
                        End If
                        '   4) السعر فارغ مع إلزام إدخال السعر: يؤخذ السعر المعتاد.
                        If Not row.HasValue("Sar") AndAlso _settings.PriceRequired AndAlso _
                           _settings.FormType <> 10 Then
                            row.AddWarning("Sar", "سيؤخذ سعر الصنف المعتاد لهذا الدفتر.")
                        End If

                        ' الكميات — لغير أصناف الخدمة
                        If Not serviceAllowsDup AndAlso _settings.CheckStock Then
                            Dim qty = row.GetDecimal("Kmia", 0D) _
                                * If(resolvedUnit.UnitKmia <= 0D, 1D, resolvedUnit.UnitKmia)
                            Dim current As Decimal
                            qtyTotalForItem.TryGetValue(itemId, current)
                            qtyTotalForItem(itemId) = current + qty
                        End If
                    End If
                End If
            Next

            ' مجموع الكميات المطلوبة لكل صنف مقابل رصيد المخزن.
            If qtyTotalForItem.Count > 0 Then
                Dim balances = StoreBalances(cn, qtyTotalForItem.Keys.ToList())
                For Each row In resolvedItemRows
                    ' Card-only rows added nothing to the totals, so they are never flagged for
                    ' stock.
                    If IsCardOnly(row) Then Continue For

                    Dim itemId = CLng(row.GetResolvedId("ItemID"))
                    Dim requested As Decimal
                    If qtyTotalForItem.TryGetValue(itemId, requested) Then
                        Dim available As Decimal
                        ' An item with no row in the store result leaves available at 0, so any
                        ' positive request exceeds it.
                        balances.TryGetValue(itemId, available)
                        ' The item's combined total is compared, and every counted row of that
                        ' item is flagged. For example, rows of 24 and 5 base units against a
                        ' balance of 20 give 29 > 20, and both rows are marked.
                        If requested > available Then
                            ' With the skip-stock permission the shortage is a warning and the row
                            ' can still be saved; otherwise it is an error that keeps the row out
                            ' of the save.
                            If _settings.UserCanSkipStock Then
                                row.AddWarning("Kmia", _
                                    "تـحذير نـفـاذ الكميـة: الرصيد " & available.ToString("0.###", _
                                        Globalization.CultureInfo.InvariantCulture) & ".")
                            Else
                                row.AddError("Kmia", _
                                    "لا يـوجد رصـيد كـافي لـهذا الصنــف في المخـزن (الرصيد " & _
                                    available.ToString("0.###", Globalization.CultureInfo.InvariantCulture) & ").")
                            End If
                        End If
                    End If
                Next
            End If

            ' الأرقام التسلسلية.
            ValidateSerialNumbers(validRows, cn, context, itemsInfo, unitFactors)
        End Using

        Return preview
    End Function

    ' مطابقة الأرقام التسلسلية المُلصقة مع كمية الصفّ وأرقام الفاتورة.
    Private Sub ValidateSerialNumbers(rows As IList(Of SilaImportRow), connection As SqlConnection, _
        context As VelratoImportHostContext, items As Dictionary(Of Long, SilaImportItemInfo), _
        unitFactors As Dictionary(Of Guid, Decimal))

        Dim pastedRows = rows.Where(Function(r) r.HasValue("SerialNumbers") AndAlso Not r.HasErrors).ToList()
        If pastedRows.Count = 0 Then Return

        ' The numbers already on this invoice are fetched once for every pasted number across all
        ' rows, instead of once per row.
        Dim existingInInvoice = VelratoSerialNumberEntry.ExistingInInvoice(connection, Nothing, _
            _settings.SheetID, _settings.FatoraID, _
            pastedRows.SelectMany(Function(r) VelratoImportValueParser.SplitMultiValues(r.GetText("SerialNumbers"))).ToList())
        ' Case-insensitive, so numbers differing only in letter case count as duplicates.
        Dim pastedSeen = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        For Each row In pastedRows
            Dim numbers = VelratoImportValueParser.SplitMultiValues(row.GetText("SerialNumbers"))

            ' The document type is tested per row but gives the same result for every row, so it
            ' marks every pasted row when the form type has no serial side.
            If Not VelratoSerialNumberEntry.HasSide(_settings.FormType) Then
                row.AddError("SerialNumbers", "هذا المستند لا يحفظ أرقامًا تسلسلية.")
                Continue For
            End If

            ' A NewItem resolved id of 1 marks a row whose item card will be created on save, so
            ' there is no stored item to check.
            Dim newItemCard = row.GetResolvedId("NewItem") = 1
            Dim unitFactor As Decimal = 1D
            If newItemCard Then
                Dim cardFlag = row.GetBoolean("ItemHasSerialNumber")
                ' Only an explicit "no" in the new card's serial column fails. An empty flag lets
                ' the numbers through.
                If cardFlag.HasValue AndAlso Not cardFlag.Value Then
                    row.AddError("SerialNumbers", "الصنف الجديد «بالرقم التسلسلي: لا»؛ احذف الأرقام أو اجعلها «نعم».")
                    Continue For
                End If
                If Not context.SerialNumbersLicensed Then
                    row.AddError("SerialNumbers", "ترخيصك لا يدعم الأرقام التسلسلية.")
                    Continue For
                End If
            Else
                ' الصنف المطابق إن كان لا يُرقّم وُجّه المستخدم إلى تفعيل خانته أو حذف الأرقام.
                Dim matchedItem As SilaImportItemInfo = Nothing
                items.TryGetValue(row.GetResolvedId("ItemID"), matchedItem)
                If matchedItem Is Nothing OrElse Not matchedItem.HasSerialNumber Then
                    row.AddError("SerialNumbers", "الصنف لا يعمل بالرقم التسلسلي؛ فعّل الخانة من بطاقة الصنف أو احذف الأرقام.")
                    Continue For
                End If
                ' معامل الوحدة من المعاينة؛ وإن لم يوجد فـ 1.
                unitFactors.TryGetValue(row.ClientKey, unitFactor)
                If unitFactor <= 0D Then unitFactor = 1D
            End If
            ' للبطاقة الجديدة معامل الوحدة 1.

            Dim kmiaBase = row.GetDecimal("Kmia", 0D) * unitFactor
            ' Serial numbers count single base units, so the base quantity must be whole. For
            ' example, Kmia 0.5 of a 12-piece unit gives 6 and passes, while Kmia 2.5 in pieces
            ' fails.
            If kmiaBase <> Decimal.Truncate(kmiaBase) Then
                row.AddError("Kmia", "كمية الصنف ذي الأرقام التسلسلية تكون عددًا صحيحًا.")
                Continue For
            End If

            ' For example, 3 numbers against a base quantity of 2 is an error. The row's later
            ' serial checks are then skipped.
            If numbers.Count > kmiaBase Then
                row.AddError("SerialNumbers", "عدد الأرقام (" & numbers.Count.ToString(Globalization.CultureInfo.InvariantCulture) _
                    & ") أكبر من الكمية (" & kmiaBase.ToString("0", Globalization.CultureInfo.InvariantCulture) & ").")
                Continue For
            End If
            ' عدد الأرقام أقل من الكمية: تنبيه إن سمح الإعداد بتجاوزه، وإلا خطأ.
            If numbers.Count < kmiaBase Then
                Dim shortMessage = "عدد الأرقام (" & numbers.Count.ToString(Globalization.CultureInfo.InvariantCulture) _
                    & ") أقل من الكمية (" & kmiaBase.ToString("0", Globalization.CultureInfo.InvariantCulture) & ")؛ الاعتماد يحتاجها كاملة."
                If _settings.UserCanSkipSerial Then
                    row.AddWarning("SerialNumbers", shortMessage)
                Else
                    row.AddError("SerialNumbers", shortMessage)
                End If
            End If

            ' تكرار الرقم في اللصق أو في الفاتورة.
            For Each n In numbers
                Dim firstNo As Integer
                If pastedSeen.TryGetValue(n, firstNo) Then
                    row.AddError("SerialNumbers", "الرقم «" & n & "» مكرر مع السطر " _
                        & firstNo.ToString(Globalization.CultureInfo.InvariantCulture) & ".")
                Else
                    pastedSeen.Add(n, row.RowNo)
                End If
                If existingInInvoice.Contains(n) Then
                    row.AddError("SerialNumbers", "الرقم «" & n & "» مدخل مسبقاً في هذه الفاتورة.")
                End If
            Next

            ' في مستندات الدفع لصنف موجود: تنبيه بالأرقام التي لا رصيد لها.
            If Not newItemCard AndAlso VelratoSerialNumberEntry.IsPayDocument(_settings.FormType) _
                AndAlso Not row.HasErrors Then
                Dim balances = VelratoSerialNumberEntry.Balances(connection, row.GetResolvedId("ItemID"), numbers)
                ' A number counts as lacking balance when the lookup has no entry for it or its
                ' balance is zero or less.
                Dim noBalance = numbers.Where(Function(s) Not (balances.TryGetValue(s, Nothing) AndAlso balances(s) > 0D)).ToList()
                If noBalance.Count > 0 Then
                    row.AddWarning("SerialNumbers", "بلا رصيد لهذا الصنف: " _
                        & String.Join("، ", noBalance.Take(5).ToArray()) & If(noBalance.Count > 5, "…", ""))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Packs the settings and this profile's field names into the policy shared by the new-item
    ''' preview and card creation, so both apply the same permissions and price, quantity, stock and
    ''' serial rules.
    ''' </summary>
    Private Function NewItemPolicy() As SilaImportNewItemPolicy
        Return New SilaImportNewItemPolicy() With {
            .CanCreateItems = _settings.CanCreateItems,
            .SheetScopeFiltered = _settings.SheetScopeFiltered,
            .SheetID = _settings.SheetID,
            .FormType = _settings.FormType,
            .PriceField = "Sar",
            .PriceIsCost = _settings.NewItemPriceIsCost,
            .PriceRequired = _settings.PriceRequired,
            .QuantityField = "Kmia",
            .CheckStock = _settings.CheckStock,
            .UserCanSkipStock = _settings.UserCanSkipStock,
            .AllowRepeatItem = _settings.AllowRepeatItem,
            .ExpiryRule = If(_settings.ExpiryEnabled <> False, 1, 0),
            .SerialField = "SerialNumbers"}
    End Function

    ' أصناف الفاتورة الحالية ووحداتها بصيغة "ItemID|UnitID".
    Private Function InvoiceLines(connection As SqlConnection) As HashSet(Of String)
        Dim result = New HashSet(Of String)(StringComparer.Ordinal)
        ' With no saved invoice (id zero or less) the set stays empty, so the invoice-duplicate
        ' check at 230 never fires.
        If _settings.FatoraID <= 0 Then Return result

        ' Lines are joined to their invoice on both id and document type and filtered to the
        ' current sheet as the document type. Deleted invoices and hidden rows are left out.
        Using command = New SqlCommand("SELECT DISTINCT h.ItemID,h.UnitID " _
            & "FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " _
            & "WHERE f.FatoraID=@FatoraID AND f.DocumentType=@Sheet AND ISNULL(f.Del,0)<>1 AND ISNULL(h.HideRow,0)=0", connection)
            command.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = _settings.FatoraID
            command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = _settings.SheetID
            Using reader = command.ExecuteReader()
                While reader.Read()
                    If Not reader.IsDBNull(0) AndAlso Not reader.IsDBNull(1) Then
                        ' Rows with a null item or unit are skipped. Both ids are written
                        ' culture-invariant so the keys match those built at 228.
                        result.Add(Convert.ToInt64(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture) _
                            & "|" & Convert.ToInt64(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
                    End If
                End While
            End Using
        End Using

        Return result
    End Function

    ' الأصناف المسموح بها في الدفتر بين الأصناف المطلوبة.
    Private Function SheetScopedItems(connection As SqlConnection, itemIds As IList(Of Long)) As HashSet(Of Long)
        ' {0} is filled by QueryIds with one batch of id parameters, and @Owner is bound to the
        ' sheet id.
        Return QueryIds(connection, "SELECT DISTINCT ItemID FROM dbo.ViewItemEffectiveSheetScope WHERE SheetID=@Owner AND ItemID IN ({0})", _
            _settings.SheetID, itemIds)
    End Function

    ' أصناف الخدمة بين الأصناف المطلوبة.
    Private Shared Function ServiceItems(connection As SqlConnection, itemIds As IList(Of Long)) As HashSet(Of Long)
        Return QueryIds(connection, _
            "SELECT ItemID FROM dbo.TblItem WHERE ISNULL(ItemType,0)=1 AND @Owner=@Owner AND ItemID IN ({0})", _
            0, itemIds)
    End Function

    ' الرصيد الظاهر للمخزن (TblStoreItem.StoreMelsavel) مجموعاً لكل صنف مطلوب.
    Private Function StoreBalances(connection As SqlConnection, itemIds As IList(Of Long)) As Dictionary(Of Long, Decimal)
        Dim result = New Dictionary(Of Long, Decimal)()
        ' Ids are sent in batches of 400, plus the @Owner parameter, well below SQL Server's limit
        ' of 2100 parameters per command. An empty list runs no query and returns an empty
        ' dictionary.
        For offset = 0 To itemIds.Count - 1 Step 400
            Using command = New SqlCommand()
                command.Connection = connection
                command.Parameters.Add("@Owner", SqlDbType.BigInt).Value = _settings.StoreID
                command.CommandText = "SELECT ItemID,SUM(ISNULL(StoreMelsavel,0)) FROM dbo.TblStoreItem WHERE StoreID=@Owner AND ItemID IN (" _
                    & AddIdParameters(command, itemIds.Skip(offset).Take(400)) & ") GROUP BY ItemID"
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' Each item appears once per batch because of GROUP BY, and batches hold
                        ' different ids, so the assignment never overwrites a summed value.
                        result(Convert.ToInt64(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture)) = _
                            Convert.ToDecimal(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture)
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    Private Shared Function QueryIds(connection As SqlConnection, sqlTemplate As String, owner As Long, itemIds As IList(Of Long)) As HashSet(Of Long)
        Dim result = New HashSet(Of Long)()
        For offset = 0 To itemIds.Count - 1 Step 400
            Using command = New SqlCommand()
                command.Connection = connection
                command.Parameters.Add("@Owner", SqlDbType.BigInt).Value = owner
                command.CommandText = String.Format(Globalization.CultureInfo.InvariantCulture, sqlTemplate, _
                    AddIdParameters(command, itemIds.Skip(offset).Take(400)))
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result.Add(Convert.ToInt64(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    Private Shared Function AddIdParameters(command As SqlCommand, ids As IEnumerable(Of Long)) As String
        Dim names = New List(Of String)()
        For Each id In ids
            ' Parameter names are numbered from @i0 within each command. Every batch uses a new
            ' command, so the names restart without clashing.
            Dim name = "@i" & names.Count.ToString(Globalization.CultureInfo.InvariantCulture)
            command.Parameters.Add(name, SqlDbType.BigInt).Value = id
            names.Add(name)
        Next
        ' Returns the comma-separated names for the caller to splice into an IN list. An empty
        ' input would give an empty list, which the callers avoid because their loops do not run
        ' for an empty id list.
        Return String.Join(",", names.ToArray())
    End Function

    ''' <summary>
    ''' Saves in two stages. Card-only and new-item rows are handled first, and new item cards are
    ''' created on a worker thread. The remaining rows are then sent to the invoice delegate, and
    ''' the card and skip results are merged into the invoice result. It returns early on a pending
    ''' preview confirmation, a missing invoice screen, a missing create permission, or a failed
    ''' card creation.
    ''' </summary>
    Public Overrides Async Function SaveAsync(request As SilaImportSaveRequest) As Task(Of SilaImportSaveResult)
        ' A non-null result from RequirePreviewConfirmation is returned as-is and nothing is
        ' written.
        Dim confirmation = RequirePreviewConfirmation(request)
        If confirmation IsNot Nothing Then
            Return confirmation
        End If

        If _settings.ImportLines Is Nothing Then
            Return SilaImportSaveResult.Fail("شاشة الفاتورة غير متاحة.")
        End If

        ' الأسطر الصالحة أو ذات التنبيهات فقط.
        Dim validRows = request.Rows _
            .Where(Function(r) r.Status = SilaImportRowStatus.Valid _
                OrElse r.Status = SilaImportRowStatus.Warning).ToList()

        ' بطاقات الأصناف الجديدة تُنشأ أولاً، ثم تدخل أسطرها الفاتورة.
        Dim newlyCreated As Integer = 0

        Dim newItemRows = validRows.Where(Function(r) r.GetResolvedId("NewItem") = 1).ToList()
        Dim invoiceErrorRows As List(Of SilaImportRowResult) = Nothing
        If newItemRows.Count > 0 Then
            If Not _settings.CanCreateItems Then
                Return SilaImportSaveResult.Fail("لا تملك صلاحية إنشاء بطاقة صنف.")
            End If
            Dim policy = NewItemPolicy()
            ' Card creation is run through Task.Run, and a failure returns its result directly, so
            ' no invoice line is written when the cards could not all be created.
            Dim creationResult = Await Task.Run(
                Function() SilaImportNewItemSupport.CreateNewItems(newItemRows, request, policy, True))
            If Not creationResult.Succeeded Then
                Return creationResult
            End If
            newlyCreated = creationResult.SavedCount
            invoiceErrorRows = creationResult.RowResults
        End If

        Dim rows = New List(Of SilaInvoicePastedLine)()
        ' نتائج بطاقات الأصناف تُضم إلى نتيجة الفاتورة.
        Dim cardErrorRows = If(invoiceErrorRows IsNot Nothing, _
            New List(Of SilaImportRowResult)(invoiceErrorRows), New List(Of SilaImportRowResult)())
        ' الأسطر التي لها نتيجة من إنشاء البطاقات لا تدخل الفاتورة.
        Dim savedKeys = New HashSet(Of Guid)((If(invoiceErrorRows, New List(Of SilaImportRowResult))) _
            .Select(Function(r) r.ClientKey))
        For Each row In validRows
            If Not savedKeys.Contains(row.ClientKey) Then
                ' كمية ≤ 0 فقط: السطر لا يدخل الفاتورة أبداً (أنشئت بطاقته إن كان جديداً).
                If IsCardOnly(row) Then
                    Dim fresh As Boolean = row.GetResolvedId("NewItem") = 1
                    ' A card-only row is reported as Created when its card was new, and as Saved
                    ' otherwise, with the item id as the entity.
                    cardErrorRows.Add(New SilaImportRowResult() With {
                        .ClientKey = row.ClientKey,
                        .Status = If(fresh, SilaImportRowStatus.Created, SilaImportRowStatus.Saved),
                        .EntityID = row.GetResolvedId("ItemID"),
                        .Message = If(fresh, "أُنشئت بطاقة الصنف؛ لم يدخل الفاتورة لأن الكمية صفر أو أقل.", _
                            "لم يدخل الفاتورة: الكمية صفر أو أقل.")})
                    Continue For
                End If
                ' صنف أو وحدة غير محددين.
                If row.GetResolvedId("ItemID") <= 0 OrElse row.GetResolvedId("UnitID") <= 0 Then
                    cardErrorRows.Add(New SilaImportRowResult() With {
                        .ClientKey = row.ClientKey,
                        .Status = SilaImportRowStatus.Failed,
                        .Message = "لم يدخل الفاتورة: الصنف أو وحدته غير محددين."})
                    Continue For
                End If
                rows.Add(New SilaInvoicePastedLine With {
                    .RowNumber = row.RowNo,
                    .ClientKey = row.ClientKey,
                    .ItemID = row.GetResolvedId("ItemID"),
                    .UnitID = row.GetResolvedId("UnitID"),
                    .Quantity = row.GetDecimal("Kmia", 0D),
                    .UnitPrice = If(row.HasValue("Sar"), row.GetDecimal("Sar", 0D), CType(Nothing, Decimal?)),
                    .ExpiryDate = row.GetDate("SlahiaDate"),
                    .SerialNumbers = VelratoImportValueParser.SplitMultiValues(row.GetText("SerialNumbers"))})
            End If
        Next

        Dim invoiceOptions = New SilaInvoiceImportOptions() With {
            .ContinueOnLowStock = request.ContinueOnWarnings,
            .ContinueWithoutExpiry = request.ContinueOnWarnings,
            .Cancellation = request.Cancellation}

        Dim invoiceResult As SilaImportSaveResult
        If rows.Count > 0 Then
            invoiceResult = Await _settings.ImportLines.Invoke(rows, invoiceOptions, request.Progress)
        Else
            ' When nothing is left for the invoice, the delegate is not called, and a successful
            ' result with its own message stands in its place.
            invoiceResult = New SilaImportSaveResult() With {.Succeeded = True, .Message = "لم يدخل الفاتورة أي سطر."}
        End If

        ' نتائج الأسطر التي لم تدخل الفاتورة تُضاف إلى نتيجتها.
        If invoiceResult IsNot Nothing AndAlso cardErrorRows.Count > 0 Then
            invoiceResult.RowResults.AddRange(cardErrorRows)
            ' This count takes every merged result whose status is not Failed and reports them
            ' with the zero-quantity message. The Failed remainder is reported as other rows that
            ' did not enter the invoice.
            Dim invoiceFailedRows = Enumerable.Count(cardErrorRows, Function(r) r.Status <> SilaImportRowStatus.Failed)
            Dim invoiceNotSavedRows = cardErrorRows.Count - invoiceFailedRows
            If invoiceFailedRows > 0 Then
                invoiceResult.Message &= Environment.NewLine _
                    & invoiceFailedRows.ToString(Globalization.CultureInfo.InvariantCulture) _
                    & " سطر كميته صفر أو أقل لم يدخل الفاتورة (أُنشئت بطاقات الجديد منها)."
            End If
            If invoiceNotSavedRows > 0 Then
                invoiceResult.Message &= Environment.NewLine & "لم يدخل " _
                    & invoiceNotSavedRows.ToString(Globalization.CultureInfo.InvariantCulture) _
                    & " سطر آخر؛ السبب أمام كل سطر في «ملاحظات التحقق»."
            End If
        End If
        ' The new-card count is added to CreatedValueCount and put at the front of the message.
        ' Cards stay saved even when the invoice part did not succeed, and the message says so in
        ' that case.
        If invoiceResult IsNot Nothing AndAlso newlyCreated > 0 Then
            invoiceResult.CreatedValueCount += newlyCreated
            invoiceResult.Message = "أُنشئ " & newlyCreated.ToString(Globalization.CultureInfo.InvariantCulture) _
                & " صنف جديد." & If(invoiceResult.Succeeded, "", " بطاقاتها محفوظة وإن لم تدخل كل الأسطر الفاتورة.") _
                & Environment.NewLine & invoiceResult.Message
        End If

        Return invoiceResult
    End Function

End Class
