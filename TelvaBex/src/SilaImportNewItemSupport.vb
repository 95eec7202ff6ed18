' Supports creating item cards from import rows whose item is not yet in the database.
' ItemDataColumns supplies the optional item columns for the import grid. During preview,
' AddNewItemPreview checks each row locally with ValidateItemData and MarkDuplicateBarcodes, then
' against the database, and records one SilaImportNewValue per item key. At save, CreateNewItems
' reruns the category preview inside a transaction and refuses any category or item key the
' preview did not list, then builds each request through BuildNewItemRequest and ApplyItemData.
' NewItemKey ties the two phases together, so rows sharing a normalized item name become one card.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq

''' <summary>
''' Holds only shared members, and the private constructor below stops instances from being created.
''' </summary>
Friend NotInheritable Class SilaImportNewItemSupport
    Public Const InvoiceGroup As String = "بيانات الصنف"
    Public Const ItemsGroup As String = "بيانات الصنف الكاملة"

    Private Sub New()
    End Sub

    '==========================
    ' [الأعمدة — شاشة استيراد الأصناف]
    '==========================

    Friend Shared Function ItemDataColumns(groupCaption As String, exclude As IEnumerable(Of String)) As List(Of VelratoImportColumnDefinition)
        ' A null exclude list becomes an empty set. Matching ignores case, so passing "itemcost"
        ' removes the ItemCost column.
        Dim banned As New HashSet(Of String)(If(exclude, System.Linq.Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        ' Each definition gives a field name, a caption, a value type, a False flag and
        ' alternative header texts to match. The list is rebuilt on every call, so setting
        ' OptionalGroup below never changes definitions returned by an earlier call.
        Dim all As New List(Of VelratoImportColumnDefinition) From {
            New VelratoImportColumnDefinition("ItemSar", "السعر الأول", SilaImportColumnType.Decimal, False, New String() {"سعر البيع"}),
            New VelratoImportColumnDefinition("ItemSarJ", "السعر الثاني", SilaImportColumnType.Decimal, False, New String() {"سعر الجملة"}),
            New VelratoImportColumnDefinition("ItemSarJJ", "السعر الثالث", SilaImportColumnType.Decimal, False, New String() {"ItemSarJJ"}),
            New VelratoImportColumnDefinition("ItemCost", "سعر التكلفة", SilaImportColumnType.Decimal, False, New String() {"التكلفة", "Cost"}),
            New VelratoImportColumnDefinition("GroupName", "المجموعة", SilaImportColumnType.Text, False, New String() {"اسم المجموعة", "ItemFilterGroup", "ItemGroup", "Group"}),
            New VelratoImportColumnDefinition("ClassificationName", "التصنيف", SilaImportColumnType.Text, False, New String() {"اسم التصنيف", "ItemFilterClassification", "ItemAltasnef", "Classification"}),
            New VelratoImportColumnDefinition("ItemType", "نوع الصنف", SilaImportColumnType.Text, False, New String() {"Item Type"}) With {.Width = 110},
            New VelratoImportColumnDefinition("ItemHasSlahia", "يتبع الصلاحية", SilaImportColumnType.YesNo, False, New String() {"له صلاحية", "بتاريخ الصلاحية"}) With {.Width = 110},
            New VelratoImportColumnDefinition("ItemHasSerialNumber", "بالرقم التسلسلي", SilaImportColumnType.YesNo, False, New String() {"له رقم تسلسلي", "يتبع رقما تسلسليا"}) With {.Width = 110},
            New VelratoImportColumnDefinition("ItemMadeYear", "سنة الصنع", SilaImportColumnType.Text, False, New String() {"سنة التصنيع", "Made Year"}) With {.Width = 100},
            New VelratoImportColumnDefinition("ItemCurrName", "عملة البيع", SilaImportColumnType.Text, False, New String() {"عملة الصنف"}) With {.Width = 110},
            New VelratoImportColumnDefinition("Unit2Name", "الوحدة 2", SilaImportColumnType.Text, False, New String() {"الوحدة الثانية", "Unit 2"}),
            New VelratoImportColumnDefinition("Unit2Kmia", "عبوة الوحدة 2", SilaImportColumnType.Decimal, False, New String() {"معامل الوحدة 2", "عبوة 2"}),
            New VelratoImportColumnDefinition("Unit2Sar", "سعر الوحدة 2", SilaImportColumnType.Decimal, False, New String() {"سعر 2"}),
            New VelratoImportColumnDefinition("Unit2Barcode", "باركود الوحدة 2", SilaImportColumnType.Text, False, New String() {"باركود 2"}),
            New VelratoImportColumnDefinition("Unit3Name", "الوحدة 3", SilaImportColumnType.Text, False, New String() {"الوحدة الثالثة", "Unit 3"}),
            New VelratoImportColumnDefinition("Unit3Kmia", "عبوة الوحدة 3", SilaImportColumnType.Decimal, False, New String() {"معامل الوحدة 3", "عبوة 3"}),
            New VelratoImportColumnDefinition("Unit3Sar", "سعر الوحدة 3", SilaImportColumnType.Decimal, False, New String() {"سعر 3"}),
            New VelratoImportColumnDefinition("Unit3Barcode", "باركود الوحدة 3", SilaImportColumnType.Text, False, New String() {"باركود 3"}),
            New VelratoImportColumnDefinition("ExtraBarcodes", "باركودات إضافية", SilaImportColumnType.Text, False, New String() {"باركود إضافي"}) With {.Width = 180},
            New VelratoImportColumnDefinition("ItemMelsavelLow", "حد الطلب", SilaImportColumnType.Decimal, False, New String() {"الحد الأدنى"}),
            New VelratoImportColumnDefinition("ItemAlwasf", "الوصف", SilaImportColumnType.Text, False, New String() {"Description"}),
            New VelratoImportColumnDefinition("ItemPartNumber", "رقم القطعة", SilaImportColumnType.Text, False, New String() {"Part Number"}),
            New VelratoImportColumnDefinition("ItemModel", "الموديل", SilaImportColumnType.Text, False, New String() {"Model"}),
            New VelratoImportColumnDefinition("ItemSecondName", "الاسم التجاري", SilaImportColumnType.Text, False, New String() {"الاسم الثاني"}),
            New VelratoImportColumnDefinition("ItemStoreName", "مكان التخزين", SilaImportColumnType.Text, False, New String() {"الرف"}),
            New VelratoImportColumnDefinition("ItemNote", "بيانات إضافية", SilaImportColumnType.Text, False, New String() {"ملاحظات الصنف"}),
            New VelratoImportColumnDefinition("HideItem", "مخفي", SilaImportColumnType.YesNo, False, New String() {"إخفاء الصنف"}) With {.Width = 80},
            New VelratoImportColumnDefinition("ItemStopPay", "ممنوع البيع", SilaImportColumnType.YesNo, False, New String() {"إيقاف البيع"}) With {.Width = 90}
        }

        Dim result As New List(Of VelratoImportColumnDefinition)
        For Each c In all
            If Not banned.Contains(c.FieldName) Then
                ' Every kept column is tagged with the caption, and a null caption becomes an
                ' empty string. HasItemData only counts columns with a non-empty tag, so passing
                ' Nothing or "" here makes HasItemData ignore all of them.
                c.OptionalGroup = If(groupCaption, "")
                result.Add(c)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Returns True as soon as one column with a non-empty OptionalGroup has a value in the row.
    ''' Columns with an empty group are skipped, and an empty column list gives False.
    ''' </summary>
    Friend Shared Function HasItemData(row As SilaImportRow, columns As IEnumerable(Of VelratoImportColumnDefinition)) As Boolean
        For Each col In columns
            If col.OptionalGroup <> "" AndAlso row.HasValue(col.FieldName) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Maps an item-type cell to an index from 0 to 4. Blank text succeeds with 0, so an empty cell
    ''' counts as the first type. A number is accepted only from 0 to 4: "3" gives 3, while "7" or
    ''' "-1" returns False. Any other text must match one of the listed words. index is reset first,
    ''' so every False path leaves it at 0.
    ''' </summary>
    Friend Shared Function TryItemType(text As String, ByRef index As Integer) As Boolean
        index = 0
        Dim t As String = SilaImportTextNormalizer.Clean(text)

        If t = "" Then Return True

        Dim number As Long
        If VelratoImportValueParser.TryParseInteger(t, number) Then
            If number >= 0 AndAlso number <= 4 Then
                index = CInt(number)
                Return True
            End If

            Return False
        End If

        ' The input and every case label both go through TolerantKey, so a match follows whatever
        ' spelling variations that normalizer folds together.
        Select Case SilaImportTextNormalizer.TolerantKey(t)
            Case SilaImportTextNormalizer.TolerantKey("صنف"), SilaImportTextNormalizer.TolerantKey("سلعة"), SilaImportTextNormalizer.TolerantKey("مادة")
                index = 0
            Case SilaImportTextNormalizer.TolerantKey("خدمة"), SilaImportTextNormalizer.TolerantKey("خدمات")
                index = 1
            Case SilaImportTextNormalizer.TolerantKey("مواد خام"), SilaImportTextNormalizer.TolerantKey("مادة خام"), SilaImportTextNormalizer.TolerantKey("خام")
                index = 2
            Case SilaImportTextNormalizer.TolerantKey("منتج"), SilaImportTextNormalizer.TolerantKey("منتج نهائي")
                index = 3
            Case SilaImportTextNormalizer.TolerantKey("إضافات"), SilaImportTextNormalizer.TolerantKey("إضافة")
                index = 4
            Case Else
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Row-local checks on the optional item columns. Errors are attached to the row by field, and
    ''' no check stops the others, so one row can collect several errors. defaultUnitName is the
    ''' base unit that units 2 and 3 must not repeat.
    ''' </summary>
    Friend Shared Sub ValidateItemData(row As SilaImportRow, context As VelratoImportHostContext, defaultUnitName As String)
        Dim itemType As Integer

        ' Only a filled ItemType cell is checked. An empty one is valid, and BuildNewItemRequest
        ' later gives it type 0.
        If row.HasValue("ItemType") AndAlso Not TryItemType(row.GetText("ItemType"), itemType) Then
            row.AddError("ItemType", "نوع الصنف: صنف أو خدمة أو مواد خام أو منتج أو إضافات.")
        End If

        Dim madeYear As Date

        If row.HasValue("ItemMadeYear") Then
            ' A null context falls back to an empty preferred format. On success the parsed Date
            ' is stored in row.Parsed under the same field name.
            If VelratoImportValueParser.TryParseYearOrDate(row.GetText("ItemMadeYear"), If(context Is Nothing, "", context.PreferredDateFormat), madeYear) Then
                row.Parsed("ItemMadeYear") = madeYear
            Else
                row.AddError("ItemMadeYear", "سنة الصنع: اكتب سنة (2024) أو تاريخًا.")
            End If
        End If

        Dim hasSerial As Boolean? = row.GetBoolean("ItemHasSerialNumber")

        ' Serial tracking is refused only when the cell is explicitly Yes and a context reports
        ' that serial numbers are not licensed. Without a context, the flag passes.
        If hasSerial.HasValue AndAlso hasSerial.Value AndAlso context IsNot Nothing AndAlso Not context.SerialNumbersLicensed Then
            row.AddError("ItemHasSerialNumber", "ترخيصك لا يدعم الأرقام التسلسلية.")
        End If

        For Each field In {"ItemSar", "ItemSarJ", "ItemSarJJ", "ItemCost", "ItemMelsavelLow", "Unit2Sar", "Unit3Sar"}
            ' A missing value reads as 0 here, so only an actual negative amount is rejected.
            If row.GetDecimal(field, 0D) < 0 Then row.AddError(field, "القيمة لا تكون سالبة.")
        Next

        ' Holds the unit names already used by this item, compared case-insensitively in the
        ' current culture. The cleaned base unit is added first, so unit 2 or 3 cannot repeat it.
        Dim seen As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        Dim defaultUnit As String = SilaImportTextNormalizer.Clean(defaultUnitName)

        If defaultUnit <> "" Then seen.Add(defaultUnit)

        ' Units 2 and 3 follow the same rules, with field names such as Unit2Kmia built from the
        ' index.
        For Each idx In {"2", "3"}
            Dim unitName = row.GetText("Unit" & idx & "Name")

            ' With no unit name, any Kmia, Sar or Barcode value for that unit has nothing to
            ' attach to, so it is reported on the name cell. A unit that is entirely empty is
            ' skipped.
            If unitName = "" Then
                If row.HasValue("Unit" & idx & "Kmia") OrElse row.HasValue("Unit" & idx & "Sar") OrElse row.HasValue("Unit" & idx & "Barcode") Then
                    row.AddError("Unit" & idx & "Name", "اكتب اسم الوحدة " & idx & ".")
                End If

                Continue For
            End If

            ' Kmia must be positive, and a blank value reads as 0. For example, Unit2Name filled
            ' while Unit2Kmia is empty produces this error.
            If row.GetDecimal("Unit" & idx & "Kmia", 0D) <= 0 Then
                row.AddError("Unit" & idx & "Kmia", "عبوة الوحدة " & idx & " تكون أكبر من صفر (كم وحدة أساسية فيها).")
            End If

            ' HashSet.Add returns False for a repeat. If units 2 and 3 both equal the base unit,
            ' each gets its own error, and unit 3 repeating unit 2 is also caught.
            If Not seen.Add(unitName) Then
                row.AddError("Unit" & idx & "Name", "الوحدة «" & unitName & "» مكررة لهذا الصنف.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lists the row's barcodes as (field, value) pairs in a fixed order: main, unit 2, unit 3,
    ''' then each value split out of ExtraBarcodes. The field name lets callers attach errors to the
    ''' right cell.
    ''' </summary>
    Friend Shared Function RowBarcodes(row As SilaImportRow) As List(Of Tuple(Of String, String))
        Dim result As New List(Of Tuple(Of String, String))

        If row.HasValue("ItemBarcode") Then result.Add(Tuple.Create("ItemBarcode", row.GetText("ItemBarcode")))
        If row.HasValue("Unit2Barcode") Then result.Add(Tuple.Create("Unit2Barcode", row.GetText("Unit2Barcode")))
        If row.HasValue("Unit3Barcode") Then result.Add(Tuple.Create("Unit3Barcode", row.GetText("Unit3Barcode")))

        For Each extra In VelratoImportValueParser.SplitMultiValues(row.GetText("ExtraBarcodes"))
            result.Add(Tuple.Create("ExtraBarcodes", extra))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Flags barcodes repeated within one row or across rows, ignoring case. The first row to use a
    ''' barcode owns it, and later rows get an error naming that row.
    ''' </summary>
    Friend Shared Sub MarkDuplicateBarcodes(rows As IEnumerable(Of SilaImportRow))
        Dim seenInFile As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        For Each row In rows
            Dim localSeen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            For Each item In RowBarcodes(row)
                ' A repeat within the same row is reported once and is not also compared against
                ' other rows.
                If Not localSeen.Add(item.Item2) Then
                    row.AddError(item.Item1, "الباركود «" & item.Item2 & "» مكرر في السطر نفسه.")
                    Continue For
                End If

                Dim firstRow As Integer

                If seenInFile.TryGetValue(item.Item2, firstRow) Then
                    ' Rows that share a RowNo are not reported against each other.
                    If firstRow <> row.RowNo Then
                        row.AddError(item.Item1, "الباركود «" & item.Item2 & "» مكرر مع السطر " & firstRow.ToString(CultureInfo.InvariantCulture) & ".")
                    End If
                Else
                    ' For example, if row 4 and row 9 both carry 111, row 4 registers the barcode
                    ' and row 9 gets the error mentioning row 4.
                    seenInFile.Add(item.Item2, row.RowNo)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds a lookup from text to currency ID for currencies not marked deleted. Each currency is
    ''' keyed by its ID as invariant text, which is assigned directly. It is also keyed by the
    ''' TolerantKey of its name and its number, and the first currency to claim such a key keeps it.
    ''' transaction may be Nothing, as in ValidateItemDataAgainstDatabase.
    ''' </summary>
    Friend Shared Function LoadCurrencies(connection As SqlConnection, transaction As SqlTransaction) As Dictionary(Of String, Long)
        Dim result As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)

        Using cmd As New SqlCommand("SELECT CurrID,ISNULL(CurrName,N''),ISNULL(CurrNo,N'') FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1", connection, transaction)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    Dim id As Long = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)
                    result(id.ToString(CultureInfo.InvariantCulture)) = id

                    For Each ordinal In {1, 2}
                        Dim key = SilaImportTextNormalizer.TolerantKey(Convert.ToString(reader.GetValue(ordinal), CultureInfo.InvariantCulture))

                        If key <> "" AndAlso Not result.ContainsKey(key) Then result(key) = id
                    Next
                End While
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns 0 for a null map, blank text or no match, so callers treat any value of 0 or less as
    ''' unresolved. Digits are normalized first so a typed ID can hit the ID key. Then the cleaned
    ''' text is tried as is, and then as its TolerantKey, the form LoadCurrencies stored names in.
    ''' </summary>
    Friend Shared Function ResolveCurrency(currencies As Dictionary(Of String, Long), text As String) As Long
        If currencies Is Nothing Then Return 0

        Dim t = VelratoImportValueParser.NormalizeDigits(SilaImportTextNormalizer.Clean(text))

        If t = "" Then Return 0

        Dim id As Long

        If currencies.TryGetValue(t, id) Then Return id
        If currencies.TryGetValue(SilaImportTextNormalizer.TolerantKey(t), id) Then Return id

        Return 0
    End Function

    ''' <summary>
    ''' Finds which of the given barcodes already exist, mapping each to the lowest ItemID that uses
    ''' it. Blank values and duplicates that differ only in case are dropped first. The command runs
    ''' without a transaction.
    ''' </summary>
    Friend Shared Function ExistingBarcodes(connection As SqlConnection, values As IEnumerable(Of String)) As Dictionary(Of String, Long)
        Dim result As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        Dim distinct = values.Where(Function(v) v <> "").Distinct(StringComparer.OrdinalIgnoreCase).ToList()

        ' Values are sent in batches of 400 parameters, one query per batch, which stays under SQL
        ' Server's limit of 2100 parameters per command. For example, 950 barcodes run as batches
        ' of 400, 400 and 150.
        For startIndex = 0 To distinct.Count - 1 Step 400
            Using cmd As New SqlCommand()
                cmd.Connection = connection
                Dim names As New List(Of String)

                For Each value In distinct.Skip(startIndex).Take(400)
                    ' Parameter names run @b0, @b1 and so on, restarting in each batch because
                    ' each batch has its own command. Only these names go into the SQL text, and
                    ' the values travel as parameters.
                    Dim name = "@b" & names.Count.ToString(CultureInfo.InvariantCulture)

                    cmd.Parameters.Add(name, SqlDbType.NVarChar, 4000).Value = value
                    names.Add(name)
                Next

                cmd.CommandText = "SELECT ItemBarcode,MIN(ItemID) FROM dbo.TblBarcode WHERE ItemBarcode IN (" & String.Join(",", names.ToArray()) & ") GROUP BY ItemBarcode"

                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        If Not reader.IsDBNull(0) Then
                            ' Stored values are trimmed, and the dictionary ignores case, so a
                            ' row's barcode still matches a table value that has surrounding
                            ' spaces or different letter case.
                            result(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture).Trim()) = Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture)
                        End If
                    End While
                End Using
            End Using
        Next

        Return result
    End Function

    ''' <summary>
    ''' Database checks for candidate rows. A row barcode already present in TblBarcode is an error,
    ''' and so is a filled currency that does not resolve. skipMainBarcode leaves the ItemBarcode
    ''' column out of both the query and the check.
    ''' </summary>
    Friend Shared Sub ValidateItemDataAgainstDatabase(rows As IList(Of SilaImportRow), connection As SqlConnection, Optional skipMainBarcode As Boolean = False)
        If rows.Count = 0 Then Return

        Dim values As New List(Of String)

        For Each row In rows
            values.AddRange(RowBarcodes(row).Where(Function(p) Not skipMainBarcode OrElse p.Item1 <> "ItemBarcode").Select(Function(p) p.Item2))
        Next

        Dim existingBarcodes = SilaImportNewItemSupport.ExistingBarcodes(connection, values)
        ' Currencies are read only when at least one row names one. Otherwise the map stays
        ' Nothing, and it is never consulted because no row has the field.
        Dim currencies As Dictionary(Of String, Long) = If(rows.Any(Function(r) r.HasValue("ItemCurrName")), LoadCurrencies(connection, Nothing), Nothing)

        For Each row In rows
            For Each item In RowBarcodes(row)
                If skipMainBarcode AndAlso item.Item1 = "ItemBarcode" Then Continue For

                Dim existingID As Long

                If existingBarcodes.TryGetValue(item.Item2, existingID) Then
                    row.AddError(item.Item1, "رقم الباركود «" & item.Item2 & "» موجود مسبقاً للصنف رقم: [ " & existingID.ToString(CultureInfo.InvariantCulture) & " ]")
                End If
            Next

            If row.HasValue("ItemCurrName") AndAlso ResolveCurrency(currencies, row.GetText("ItemCurrName")) <= 0 Then
                row.AddError("ItemCurrName", "العملة غير معرفة في النظام.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the optional item columns of a row into a creation request, overwriting the defaults
    ''' already in request.AdditionalItemValues. Only fields that have a value are written, so an
    ''' empty cell keeps whatever BuildNewItemRequest placed there.
    ''' </summary>
    Friend Shared Sub ApplyItemData(request As VelratoItemCreationRequest, row As SilaImportRow, context As VelratoImportHostContext, currencies As Dictionary(Of String, Long))
        Dim values = request.AdditionalItemValues

        For Each field In {"ItemAlwasf", "ItemPartNumber", "ItemModel", "ItemSecondName", "ItemStoreName", "ItemNote"}
            If row.HasValue(field) Then values(field) = row.GetText(field)
        Next

        For Each field In {"ItemSarJ", "ItemSarJJ", "ItemCost", "ItemMelsavelLow"}
            ' Negative amounts are clamped to 0 here as well, although ValidateItemData already
            ' rejects them during preview.
            If row.HasValue(field) Then values(field) = Math.Max(0D, row.GetDecimal(field, 0D))
        Next

        ' ItemSar sets both the stored item value and the request's UnitSalePrice, overriding the
        ' price BuildNewItemRequest took from the policy's price field.
        If row.HasValue("ItemSar") Then
            values("ItemSar") = Math.Max(0D, row.GetDecimal("ItemSar", 0D))
            request.UnitSalePrice = Math.Max(0D, row.GetDecimal("ItemSar", 0D))
        End If

        Dim itemType As Integer

        ' An unparsable type leaves the default type 0 in place; ValidateItemData reports such a
        ' cell during preview.
        If row.HasValue("ItemType") AndAlso TryItemType(row.GetText("ItemType"), itemType) Then values("ItemType") = itemType

        For Each field In {"ItemHasSlahia", "ItemHasSerialNumber", "HideItem", "ItemStopPay"}
            Dim value = row.GetBoolean(field)

            ' Yes/No values are stored as 1 or 0.
            If value.HasValue Then values(field) = If(value.Value, 1, 0)
        Next

        Dim madeYear = row.GetDate("ItemMadeYear")

        If madeYear.HasValue Then values("ItemMadeYear") = madeYear.Value

        ' Currency precedence works in three steps. A resolved ItemCurrName wins. Otherwise an
        ' ItemCurrID already present in the values is kept. Otherwise the context's SysCurrID is
        ' used if it is positive. If none of these applies, ItemCurrID is left unset.
        Dim currencyID = If(row.HasValue("ItemCurrName"), ResolveCurrency(currencies, row.GetText("ItemCurrName")), 0)

        If currencyID > 0 Then
            values("ItemCurrID") = currencyID
        ElseIf Not values.ContainsKey("ItemCurrID") AndAlso context IsNot Nothing AndAlso context.SysCurrID > 0 Then
            values("ItemCurrID") = context.SysCurrID
        End If

        ' Group and classification names from the row only fill request fields that are still
        ' empty, so a value set earlier on the request is kept.
        If request.ItemFilterGroupName = "" AndAlso row.HasValue("GroupName") Then request.ItemFilterGroupName = row.GetText("GroupName")
        If request.ItemFilterClassificationName = "" AndAlso row.HasValue("ClassificationName") Then request.ItemFilterClassificationName = row.GetText("ClassificationName")

        ' Units 2 and 3 become extra unit requests only when they are named. A named unit with a
        ' blank Kmia would carry 0 here, which ValidateItemData reports during preview.
        For Each idx In {"2", "3"}
            Dim unitName = row.GetText("Unit" & idx & "Name")

            If unitName = "" Then Continue For

            request.AdditionalUnits.Add(New VelratoItemUnitRequest() With {
                .UnitName = unitName,
                .UnitKmia = row.GetDecimal("Unit" & idx & "Kmia", 0D),
                .UnitSar = Math.Max(0D, row.GetDecimal("Unit" & idx & "Sar", 0D)),
                .Barcode = row.GetText("Unit" & idx & "Barcode")
            })
        Next

        ' Each value split out of ExtraBarcodes becomes its own additional barcode on the request.
        request.AdditionalBarcodes.AddRange(VelratoImportValueParser.SplitMultiValues(row.GetText("ExtraBarcodes")))
        request.CheckBarcodeUniqueness = True
    End Sub

    ''' <summary>
    ''' The key for one new item is "I|" plus the KeyOf form of the item name. Rows whose names
    ''' normalize alike therefore share one card, one preview entry and one approval at save time.
    ''' </summary>
    Friend Shared Function NewItemKey(row As SilaImportRow) As String
        Return "I|" & SilaImportTextNormalizer.KeyOf(row.GetText("ItemName"))
    End Function

    ''' <summary>
    ''' Picks the cell that carries the "not found" error: the first identifier the row actually
    ''' had. The order is ItemCode, then a positive ItemID, then ItemBarcode, falling back to
    ''' ItemName.
    ''' </summary>
    Friend Shared Function MissingField(row As SilaImportRow) As String
        If row.GetText("ItemCode") <> "" Then Return "ItemCode"
        If row.GetLong("ItemID") > 0 Then Return "ItemID"
        If row.GetText("ItemBarcode") <> "" Then Return "ItemBarcode"
        Return "ItemName"
    End Function

    ''' <summary>
    ''' Builds the preview for rows whose item was not found. Each row must pass permission, name,
    ''' unit, length and item-data checks. Rows that pass are checked for duplicate barcodes and
    ''' against the database, then get category entries and one SilaImportNewValue per item key.
    ''' Policy settings decide the warnings and errors added after that.
    ''' </summary>
    Friend Shared Sub AddNewItemPreview(rows As IList(Of SilaImportRow), connection As SqlConnection, context As VelratoImportHostContext, preview As SilaImportLookupPreview, policy As SilaImportNewItemPolicy)
        If rows.Count = 0 Then Return

        Dim candidates As New List(Of SilaImportRow)

        For Each row In rows
            ' Each failing check below records one error and skips the remaining checks for that
            ' row.
            If Not policy.CanCreateItems Then
                row.AddError(MissingField(row), "الصنف غير موجود، ولا تملك صلاحية إنشاء بطاقة صنف.")
                Continue For
            End If

            If row.GetText("ItemName") = "" Then
                row.AddError(MissingField(row), "الصنف غير موجود. اكتب اسم الصنف ليُنشأ تلقائياً.")
                Continue For
            End If

            ' An empty effective unit stops the row, because the new item needs a base unit and
            ' BuildNewItemRequest takes it from EffectiveUnit.
            If SilaItemImportProfile.EffectiveUnit(row, context) = "" Then
                row.AddError("UnitName", "حدد وحدة الصنف الجديد؛ لا توجد وحدة افتراضية في الإعدادات.")
                Continue For
            End If

            ' The 200-character cap applies to the name text as returned by GetText.
            If row.GetText("ItemName").Length > 200 Then
                row.AddError("ItemName", "اسم الصنف لا يتجاوز 200 حرف.")
                Continue For
            End If

            ValidateItemData(row, context, SilaItemImportProfile.EffectiveUnit(row, context))

            Dim itemType As Integer

            ' With RejectServices set, type 1 is refused. TryItemType returns 1 for the service
            ' words or the number 1.
            If policy.RejectServices AndAlso TryItemType(row.GetText("ItemType"), itemType) AndAlso itemType = 1 Then
                row.AddError("ItemType", "الخدمات لا تدخل في الجرد.")
            End If

            ' A row with any error is dropped from the rest of the preview.
            If Not row.HasErrors Then candidates.Add(row)
        Next

        If candidates.Count = 0 Then Return

        ' Duplicate barcodes are checked on one representative row per item key, so repeated rows
        ' of the same new item do not conflict with each other. Any duplicate errors land on those
        ' first rows only.
        MarkDuplicateBarcodes(candidates.GroupBy(Function(r) NewItemKey(r)).Select(Function(g) g.First()))
        ' The main barcode is included here, because a new item must not reuse any barcode already
        ' in the database.
        ValidateItemDataAgainstDatabase(candidates, connection, False)
        candidates = candidates.Where(Function(r) Not r.HasErrors).ToList()
        If candidates.Count = 0 Then Return

        ' The category hierarchy is loaded without a transaction. The loop below then looks in
        ' preview.NewValues for category entries that list each row's number.
        Dim resolver = New SilaItemCategoryPathResolver(VelratoItemCategoryHierarchyService.Load(connection, Nothing))
        SilaItemImportProfile.AddCategoryPreview(candidates, resolver, preview)

        Dim categoryKeyByClientKey As New Dictionary(Of Guid, String)

        ' Maps each candidate row to the key of the category entry that lists its row number, so
        ' the new item can point at that category as its parent. If several entries list the same
        ' row, the last one wins.
        For Each categoryPreview In preview.NewValues
            For Each row In candidates
                If categoryPreview.Kind = SilaImportNewValueKind.Category AndAlso categoryPreview.RowNumbers.Contains(row.RowNo) Then categoryKeyByClientKey(row.ClientKey) = categoryPreview.Key
            Next
        Next

        Dim byKey As New Dictionary(Of String, SilaImportNewValue)(StringComparer.Ordinal)
        Dim firstRowByExpiryItem As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

        For Each row In candidates
            ' A row that picked up an error after the filtering above is skipped.
            If row.HasErrors Then Continue For

            Dim categoryID = row.GetResolvedId("CategoryID")
            ' A resolved CategoryID is preferred, otherwise CategoryAnchorID is used. A value of 0
            ' or less always fails the sheet-scope check below.
            Dim finalCategoryID = If(categoryID > 0, categoryID, row.GetResolvedId("CategoryAnchorID"))

            ' When the sheet is limited to certain categories, the final category must sit under a
            ' category linked to the sheet. This runs one query per row.
            If policy.SheetScopeFiltered AndAlso Not CategoryInSheetScope(connection, policy.SheetID, finalCategoryID) Then
                row.AddError(If(row.GetText("CategoryPath") <> "", "CategoryPath", "ItemName"),
                    "هذا الدفتر مقيد بفئات معينة؛ اختر للصنف الجديد فئة مسموحة في الدفتر.")
                Continue For
            End If

            If row.GetText("ItemCode") <> "" AndAlso Not SilaItemImportProfile.RowSeriesAllowsManual(row, connection, Nothing) Then
                row.AddError("ItemCode",
                    "تسلسل الأرقام لفئة هذا الصنف لا يسمح بكود يدوي؛ اترك الكود فارغاً ليولد تلقائياً.")
                Continue For
            End If

            Dim key = NewItemKey(row)
            Dim item As SilaImportNewValue = Nothing

            ' The first row of each item key creates the preview entry, with its parent key taken
            ' from that row's category mapping. Later rows with the same key only add their row
            ' number.
            If Not byKey.TryGetValue(key, item) Then
                Dim parentKey = ""
                categoryKeyByClientKey.TryGetValue(row.ClientKey, parentKey)
                item = New SilaImportNewValue() With {
                    .Kind = SilaImportNewValueKind.Item,
                    .Key = key,
                    .ParentKey = If(parentKey, ""),
                    .DisplayText = row.GetText("ItemName")
                }
                byKey.Add(key, item)
                preview.NewValues.Add(item)
            End If

            If Not item.RowNumbers.Contains(row.RowNo) Then item.RowNumbers.Add(row.RowNo)
            ' NewItem set to 1 marks the row as waiting for an item that is created at save.
            row.ResolvedIds("NewItem") = 1L
            row.AddWarning("ItemName", "صنف جديد سيُنشأ: " & row.GetText("ItemName"))

            ' Builds the repeat key from the item key plus one extra part. When RepeatByExpiry is
            ' set, that part is the expiry date as yyyyMMdd, or blank when there is no date.
            ' Otherwise it is the KeyOf form of the effective unit. For example, with
            ' RepeatByExpiry off, two rows of the same new item in the same unit share a key, and
            ' the second row is warned with the first row's number.
            Dim expiryDate = row.GetDate("SlahiaDate")
            Dim expiryItemKey = key & "|" & If(policy.RepeatByExpiry,
                If(expiryDate.HasValue, expiryDate.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture), ""),
                SilaImportTextNormalizer.KeyOf(SilaItemImportProfile.EffectiveUnit(row, context)))
            Dim firstExpiryRow As Integer

            ' Repeats only ever produce warnings, never errors. The wording depends on
            ' AllowRepeatItem and RepeatByExpiry.
            If firstRowByExpiryItem.TryGetValue(expiryItemKey, firstExpiryRow) Then
                If Not policy.AllowRepeatItem Then
                    row.AddWarning("ItemName", "الصنف مكرر مع السطر " & firstExpiryRow.ToString(CultureInfo.InvariantCulture) & If(policy.RepeatByExpiry, " بنفس الصلاحية.", "؛ تكرار الصنف مطفأ في الإعدادات فقد لا يدخل هذا السطر."))
                Else
                    row.AddWarning("ItemName", "الصنف مكرر مع السطر " & firstExpiryRow.ToString(CultureInfo.InvariantCulture) & ".")
                End If
            Else
                firstRowByExpiryItem.Add(expiryItemKey, row.RowNo)
            End If

            ' The missing-price warning needs all of these: a configured price field,
            ' PriceRequired, a FormType other than 10, and no value in the price field, ItemSar or
            ' ItemCost.
            If policy.PriceField <> "" AndAlso Not row.HasValue(policy.PriceField) AndAlso Not row.HasValue("ItemSar") AndAlso Not row.HasValue("ItemCost") AndAlso policy.PriceRequired AndAlso policy.FormType <> 10 Then
                row.AddWarning(policy.PriceField, "الصنف الجديد بلا سعر؛ اكتب السعر في عمود السعر.")
            End If

            Dim hasExpiry = row.GetBoolean("ItemHasSlahia")

            ' The expiry rule applies only to rows marked as tracking expiry that have no date and
            ' a non-zero quantity. Rule 2 makes this an error, and any other positive rule makes
            ' it a warning.
            If policy.ExpiryRule > 0 AndAlso hasExpiry.HasValue AndAlso hasExpiry.Value AndAlso Not expiryDate.HasValue AndAlso row.GetDecimal(policy.QuantityField, 0D) <> 0D Then
                If policy.ExpiryRule = 2 Then
                    row.AddError("SlahiaDate", "الصنف مربوط بالصلاحية؛ يجب تحديد تاريخ الصلاحية.")
                Else
                    row.AddWarning("SlahiaDate", "لم يتم إدخال تاريخ الصلاحية لهذا الصنف.")
                End If
            End If

            ' A new item has no stock. With CheckStock set, a message is added to every row with a
            ' positive quantity, or to every row when no quantity field is configured. It is a
            ' warning if the user may skip stock checks, and an error otherwise.
            If policy.CheckStock AndAlso (policy.QuantityField = "" OrElse row.GetDecimal(policy.QuantityField, 0D) > 0D) Then
                If policy.UserCanSkipStock Then
                    row.AddWarning(policy.QuantityField, "تـحذير نـفـاذ الكميـة: الصنف جديد ورصيده 0.")
                Else
                    row.AddError(policy.QuantityField, "لا يـوجد رصـيد كـافي: الصنف جديد ورصيده 0.")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the category or any of its ancestors is linked to the sheet. The closure
    ''' view pairs ancestors with descendants, and the count of matching links must be positive.
    ''' Category IDs of 0 or less return False without a query. The hint raises SQL Server's default
    ''' recursion limit of 100 to 32767 for this query.
    ''' </summary>
    Friend Shared Function CategoryInSheetScope(connection As SqlConnection, sheetID As Long, categoryID As Long) As Boolean
        If categoryID <= 0 Then Return False

        Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItemCategoryAndSheet cs JOIN dbo.ViewItemCategoryClosure cc ON cc.AncestorCategoryID=cs.ItemCategoryID WHERE cs.SheetID=@Sheet AND cc.DescendantCategoryID=@Category OPTION(MAXRECURSION 32767)", connection)
            cmd.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetID
            cmd.Parameters.Add("@Category", SqlDbType.BigInt).Value = categoryID
            Return Convert.ToInt64(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) > 0
        End Using
    End Function

    ''' <summary>
    ''' Creates the approved new items in one transaction on a new connection, and writes ItemID and
    ''' UnitID into each row's ResolvedIds. Rows sharing an item key reuse one result. By default
    ''' any failure rolls back everything. With continueOnRowFailure, a failing item is rolled back
    ''' to a savepoint and all of its rows are reported as failed, while the rest commit.
    ''' </summary>
    Friend Shared Function CreateNewItems(rows As IList(Of SilaImportRow), request As SilaImportSaveRequest, policy As SilaImportNewItemPolicy, Optional continueOnRowFailure As Boolean = False) As SilaImportSaveResult
        Dim context = request.Context
        ' Holds every key approved in the preview, both category keys and item keys, compared
        ' exactly.
        Dim approved = New HashSet(Of String)(request.Preview.NewValues.Select(Function(v) v.Key), StringComparer.Ordinal)
        ' Maps an item key to its (ItemID, UnitID) once the item has been created or found during
        ' this save.
        Dim byItem As New Dictionary(Of String, Tuple(Of Long, Long))(StringComparer.Ordinal)
        Dim createdCount As Integer = 0
        ' Declared outside the Try so the outer handler can name the failing row.
        Dim current As SilaImportRow = Nothing

        Using connection As New SqlConnection(context.ConnectionString)
            connection.Open()

            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    Dim snapshot = VelratoItemCategoryHierarchyService.Load(connection, transaction)
                    Dim freshPreview As New SilaImportLookupPreview()
                    ' The category preview is recomputed on cloned rows against a snapshot read
                    ' inside the transaction, which leaves the real rows untouched. If it calls
                    ' for any category the user did not approve, the categories changed since the
                    ' preview, and the whole save is refused.
                    SilaItemImportProfile.AddCategoryPreview(rows.Select(Function(r) r.CloneForWork()).ToList(), New SilaItemCategoryPathResolver(snapshot), freshPreview)

                    For Each createdCategory In freshPreview.NewValues
                        If Not approved.Contains(createdCategory.Key) Then
                            transaction.Rollback()
                            Return SilaImportSaveResult.Fail("تغيرت الفئات منذ التحقق. أعد التحقق (F5) ثم احفظ.")
                        End If
                    Next

                    ' Every row's item key must also have been approved, so a row edited after the
                    ' preview cannot create an item that was never shown.
                    For Each row In rows
                        If Not approved.Contains(NewItemKey(row)) Then
                            transaction.Rollback()
                            Return SilaImportSaveResult.Fail("صنف جديد لم يظهر في المعاينة. أعد التحقق (F5) ثم احفظ.")
                        End If
                    Next

                    Dim currencies = If(rows.Any(Function(r) r.HasValue("ItemCurrName")), LoadCurrencies(connection, transaction), Nothing)
                    Dim pathResolver = New SilaItemCategoryPathResolver(snapshot)
                    ' cache and nextParentOrder are shared with EnsureCategory across rows. Both
                    ' are snapshotted before each item so a rolled-back item can restore them.
                    Dim cache As New Dictionary(Of String, Long)(StringComparer.Ordinal)
                    Dim nextParentOrder As Integer = 0
                    ' Stores the failure message per item key, so later rows of a failed item get
                    ' the same message without a second attempt.
                    Dim rowFailures As New Dictionary(Of String, String)(StringComparer.Ordinal)
                    Dim rowResults As New List(Of SilaImportRowResult)

                    For rowIndex = 0 To rows.Count - 1
                        current = rows(rowIndex)
                        Dim itemKey = NewItemKey(current)
                        Dim itemResult As Tuple(Of Long, Long) = Nothing
                        Dim rowError As String = Nothing

                        If rowFailures.TryGetValue(itemKey, rowError) Then
                            rowResults.Add(New SilaImportRowResult() With {
                                .ClientKey = current.ClientKey,
                                .Status = SilaImportRowStatus.Failed,
                                .Message = rowError
                            })
                            Continue For
                        End If

                        If Not byItem.TryGetValue(itemKey, itemResult) Then
                            request.Progress?.Report("إنشاء الصنف " & current.GetText("ItemName"))
                            ' An active item with exactly this name is reused instead of creating
                            ' a duplicate. When the name is ambiguous, ExistingByName returns
                            ' Nothing and a new card is created.
                            itemResult = ExistingByName(connection, transaction, current.GetText("ItemName"))

                            If itemResult Is Nothing Then
                                ' نقطة الحفظ تُستعاد لو فشل الصنف وحده فلا يُلغى سواه
                                Dim cacheSnapshot = New Dictionary(Of String, Long)(cache, StringComparer.Ordinal)
                                Dim parentSnapshot = nextParentOrder
                                ' The same savepoint name is reused for each item. SQL Server
                                ' rolls back to the most recent savepoint with that name, which is
                                ' the one set just before this item.
                                transaction.Save("SilaImportNewItem")
                                rowError = ""

                                Try
                                    ' EnsureCategory returns the row's category ID, sharing cache
                                    ' and nextParentOrder across rows, and the creation request is
                                    ' built against that ID.
                                    Dim categoryID = SilaItemImportProfile.EnsureCategory(current, pathResolver, snapshot, cache, connection, transaction, context.SaveUser, nextParentOrder)
                                    Dim created = VelratoItemCreationService.CreateItemWithinTransaction(BuildNewItemRequest(current, categoryID, context, policy, currencies), connection, transaction)

                                    If Not created.IsSuccess Then
                                        rowError = created.UserMessage
                                    ElseIf created.UnitID <= 0 Then
                                        rowError = "الصنف الجديد بلا وحدة."
                                    Else
                                        itemResult = Tuple.Create(Of Long, Long)(created.ItemID, created.UnitID)
                                    End If
                                Catch ex As SqlException
                                    rowError = ex.Message
                                Catch ex As InvalidOperationException
                                    rowError = ex.Message
                                End Try

                                ' Without continueOnRowFailure, the first failing item ends the
                                ' save with a full rollback, so nothing created earlier survives.
                                If rowError <> "" AndAlso Not continueOnRowFailure Then
                                    transaction.Rollback()
                                    Return FailNewItem(current, rowError)
                                End If

                                If rowError <> "" Then
                                    ' عزل الفشل: يُستعاد من نقطة الحفظ فقط صنف هذا السطر دون المساس بأسطر قبله
                                    transaction.Rollback("SilaImportNewItem")
                                    ' The cache and parent order are restored from the snapshots,
                                    ' so they no longer refer to categories that the savepoint
                                    ' rollback just removed.
                                    cache.Clear()
                                    For Each entry In cacheSnapshot
                                        cache.Add(entry.Key, entry.Value)
                                    Next
                                    nextParentOrder = parentSnapshot
                                    rowError = "لم تُنشأ بطاقة الصنف «" & current.GetText("ItemName") & "»: " & rowError
                                    rowFailures(itemKey) = rowError
                                    rowResults.Add(New SilaImportRowResult() With {
                                        .ClientKey = current.ClientKey,
                                        .Status = SilaImportRowStatus.Failed,
                                        .Message = rowError
                                    })
                                    Continue For
                                End If

                                ' Only newly created cards are counted; items reused by name are
                                ' not.
                                createdCount += 1
                            End If

                            ' The store link is ensured for created items and reused items alike.
                            If policy.StoreIDForZeroRow > 0 Then EnsureStoreItem(connection, transaction, policy.StoreIDForZeroRow, itemResult.Item1)

                            byItem.Add(itemKey, itemResult)
                        End If

                        current.ResolvedIds("ItemID") = itemResult.Item1
                        current.ResolvedIds("UnitID") = itemResult.Item2
                    Next

                    ' Commits even when some items failed under continueOnRowFailure. Succeeded is
                    ' True, and those failures appear only in RowResults.
                    transaction.Commit()
                    Dim finalResult = New SilaImportSaveResult() With {.Succeeded = True, .SavedCount = createdCount}
                    finalResult.RowResults.AddRange(rowResults)
                    Return finalResult
                Catch ex As Exception
                    Try
                        ' Rolls back only while the transaction still has a connection, and
                        ' ignores rollback errors so the original message is the one returned.
                        If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Catch
                    End Try

                    Return FailNewItem(current, ex.Message)
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds the creation request, turning the policy's price field into a sale price or a cost.
    ''' With a CostField set, the cost comes from that field and the sale price is 0. With
    ''' PriceIsCost set, the price becomes the cost. Otherwise it is the sale price. For example, a
    ''' price of 12 with PriceIsCost gives ItemCost 12 and ItemSar 0, and with neither setting gives
    ''' ItemSar 12 and ItemCost 0. ApplyItemData then overrides these defaults with any item columns
    ''' present.
    ''' </summary>
    Friend Shared Function BuildNewItemRequest(row As SilaImportRow, categoryID As Long, context As VelratoImportHostContext, policy As SilaImportNewItemPolicy, currencies As Dictionary(Of String, Long)) As VelratoItemCreationRequest
        ' A missing field gives 0, and negative amounts are clamped to 0.
        Dim salePrice = If(policy.PriceField <> "" AndAlso row.HasValue(policy.PriceField), Math.Max(0D, row.GetDecimal(policy.PriceField, 0D)), 0D)
        Dim costPrice = If(policy.CostField <> "" AndAlso row.HasValue(policy.CostField), Math.Max(0D, row.GetDecimal(policy.CostField, 0D)), 0D)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DefultItemBarcode", row.GetText("ItemBarcode")},
            {"ItemType", 0},
            {"ItemMelsavel", 0D},
            {"ItemCost", If(policy.CostField <> "", costPrice, If(policy.PriceIsCost, salePrice, 0D))},
            {"ItemSar", If(policy.PriceIsCost OrElse policy.CostField <> "", 0D, salePrice)},
            {"ItemStopHaraka", 0}
        }

        Dim request As New VelratoItemCreationRequest() With {
            .ItemName = row.GetText("ItemName"),
            .ItemCode = row.GetText("ItemCode"),
            .ItemCategoryID = If(categoryID > 0, categoryID, CType(Nothing, Long?)),
            .UnitName = SilaItemImportProfile.EffectiveUnit(row, context),
            .Barcode = row.GetText("ItemBarcode"),
            .UnitSalePrice = If(policy.PriceIsCost OrElse policy.CostField <> "", 0D, salePrice),
            .SaveUser = context.SaveUser,
            .AdditionalItemValues = values
        }

        ApplyItemData(request, row, context, currencies)

        ' A filled serial column marks the item as serial-tracked, unless the row sets
        ' ItemHasSerialNumber explicitly.
        If policy.SerialField <> "" AndAlso row.HasValue(policy.SerialField) AndAlso Not row.GetBoolean("ItemHasSerialNumber").HasValue Then values("ItemHasSerialNumber") = 1

        Return request
    End Function

    ''' <summary>
    ''' Looks up an active item whose collapsed name equals the cleaned name, returning its ID and
    ''' its default unit. TOP(2) detects ambiguity, so no match and two matches both return Nothing.
    ''' An item without a default unit row is not found.
    ''' </summary>
    Friend Shared Function ExistingByName(connection As SqlConnection, transaction As SqlTransaction, name As String) As Tuple(Of Long, Long)
        Using cmd As New SqlCommand("SELECT TOP(2) i.ItemID,u.UnitID FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitDefult=1 WHERE " & SilaImportItemLookup.CollapsedSql("i.ItemName") & "=@Name AND ISNULL(i.Del,0)<>1", connection, transaction)
            cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 4000).Value = SilaImportTextNormalizer.Clean(name)

            Using reader = cmd.ExecuteReader()
                If Not reader.Read() Then Return Nothing

                Dim result = Tuple.Create(Of Long, Long)(Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture), Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture))

                If reader.Read() Then Return Nothing

                Return result
            End Using
        End Using
    End Function

    Friend Shared Sub EnsureStoreItem(connection As SqlConnection, transaction As SqlTransaction, storeID As Long, itemID As Long)
        ' Does nothing unless both IDs are positive.
        If storeID <= 0 OrElse itemID <= 0 Then Return

        ' UPDLOCK with HOLDLOCK keeps the existence check and the insert together, so two
        ' concurrent calls cannot both insert the same item and store pair. New rows start
        ' with StoreMelsavel 0.
        Using cmd As New SqlCommand("DECLARE @Inserted TABLE(ID bigint); IF NOT EXISTS(SELECT 1 FROM dbo.TblStoreItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@Item AND StoreID=@Store) INSERT dbo.TblStoreItem(ItemID,StoreID,StoreMelsavel) OUTPUT INSERTED.IDNumber INTO @Inserted VALUES(@Item,@Store,0)", connection, transaction)
            cmd.Parameters.Add("@Item", SqlDbType.BigInt).Value = itemID
            cmd.Parameters.Add("@Store", SqlDbType.BigInt).Value = storeID
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Builds a failure result for the whole save. The message is prefixed with the row number when
    ''' a row is known, while the row result keeps only the raw message. Callers use it after
    ''' everything has been rolled back.
    ''' </summary>
    Friend Shared Function FailNewItem(row As SilaImportRow, message As String) As SilaImportSaveResult
        Dim result = SilaImportSaveResult.Fail((If(row Is Nothing, "", "صف " & row.RowNo.ToString(CultureInfo.InvariantCulture) & ": ")) & "تعذر إنشاء الصنف الجديد: " & message & " — لم يُنشأ أي صنف ولم يدخل أي سطر.")

        If row IsNot Nothing Then
            result.RowResults.Add(New SilaImportRowResult() With {
                .ClientKey = row.ClientKey,
                .Status = SilaImportRowStatus.Failed,
                .Message = message
            })
        End If

        Return result
    End Function
End Class
