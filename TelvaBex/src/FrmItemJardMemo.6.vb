' Drives the inventory-count memo's side entry panel and barcode scanning. A scan is resolved in
' this order: first the indexed unit barcodes, item codes or numeric item numbers among the loaded
' lines, then a text match over those lines, and last the barcode and item tables in the database.
' The found line fills the entry fields, and then either a +1 save is queued (add-one mode) or the
' recount question is asked before the user types a count. AskRecountChoice stores its answer in
' the _recount fields, and EffectiveCountedQuantity reads them back. SideEntryBaseline holds a
' signature of the fields; comparing against it tells whether the panel has unsaved input.
Imports Newtonsoft.Json
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ' =========================================================
    '  لوحة الإدخال — Baseline (للكشف عن بيانات غير محفوظة)
    '  SIDE ENTRY — Unsaved-data baseline
    ' =========================================================

    Private Function AskRecountChoice() As Boolean
        ' عندما يُعدّ المستخدم صنفاً سبق عدّه في هذه المذكرة، تسأله
        ' النافذة الحوارية: هل يحلّ هذا العدد محلّ القديم، أم يُضاف إليه؟
        ' Asks once per item: replace the earlier count, or add to it.
        ResetRecountChoice()
        ' A zero item number means nothing is loaded, so the caller may go on without asking.
        Dim itemNo As Long = OBJ.ToDec(ItemID.Text, Nothing)
        Dim key As String
        Dim oldQty As Decimal, oldFac As Decimal
        If itemNo = 0 Then Return True
        ' The key joins the item and the typed expiry date, so each item/expiry pair is counted
        ' separately.
        key = MakeKey(itemNo, SlahiaDate.Text.Trim())

        ' لم يُعدّ مسبقاً: لا سؤال يطرح.
        Dim oldUnit As String = ""
        ' If the pair was never counted in this memo, there is nothing to replace or add to, so no
        ' question is asked.
        If Not TryGetCountedBefore(key, oldQty, oldFac, oldUnit) Then Return True

        ' The format "0.###" drops trailing zeros, so an old quantity of 12.500 with unit "box"
        ' reads as "12.5 box"; a blank unit adds nothing.
        Dim oldText As String =
            oldQty.ToString("0.###", CultureInfo.CurrentCulture) &
            If(oldUnit.Trim() = "", "", " " & oldUnit.Trim())

        Dim args As XtraMessageBoxArgs = New XtraMessageBoxArgs() With {
            .Caption = "صنف معدود من قبل",
            .Text = "الصنف «" & ItemName.Text.Trim() & "» معدود من قبل في هذه المذكرة، وكميته " & oldText & vbCrLf &
                    "هل تضيف العدّ الجديد إليها، أم يحلّ محلها؟",
            .AllowHtmlText = DefaultBoolean.False,
            .Icon = SystemIcons.Question,
            .DefaultButtonIndex = 0}
        args.Buttons = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
        AddHandler args.Showing,
            Sub(sender As Object, e As XtraMessageShowingArgs)
                e.Buttons(DialogResult.Yes).Text = "إضافة إليها"
                e.Buttons(DialogResult.No).Text = "استبدالها"
                e.Buttons(DialogResult.Cancel).Text = "إلغاء"
            End Sub

        Dim dr As DialogResult = XtraMessageBox.Show(args)

        ' Cancel clears the panel and returns False, which stops AfterItemResolved before the
        ' count field gets focus.
        If dr = DialogResult.Cancel Then
            ClearItemFields()
            Txt_Barcode.Focus()
            SetStatus("أُلغي العدّ؛ بقيت الكمية القديمة " & oldText & ".")
            Return False
        End If

        ' The choice is tied to this key. EffectiveCountedQuantity ignores it if the item or date
        ' changes afterwards.
        _recountKey = key
        _recountAdd = (dr = DialogResult.Yes)
        _recountOldQuantity = oldQty
        _recountOldFactor = oldFac
        Return True
    End Function

    Private Function EffectiveCountedQuantity(typed As Decimal) As Decimal
        ' بعد اختيار «إضافة إليها»: تُعاد حساب الكمية الجديدة بحيث يجمع المحرك
        ' ما عُدّ سابقاً مع المُدخل الآن داخل حقل العدّ.
        ' Once "add to earlier count" is chosen, returns the value to type into
        ' the counted field so the engine adds old + new.
        Dim baseFactor As Decimal
        ' With no add choice, or no choice recorded, the typed count goes to the engine as it is,
        ' so it replaces the old count.
        If Not _recountAdd OrElse _recountKey = "" Then Return typed
        ' The stored key is compared with the panel's current item and date, so an add choice made
        ' for another item or expiry is never applied.
        If _recountKey <> MakeKey(OBJ.ToDec(ItemID.Text, Nothing), SlahiaDate.Text.Trim()) Then Return typed

        ' Example: old 2 at factor 12, typed 5 in a unit of factor 6: (2*12 + 5*6)/6 = 9. Old 1 at
        ' factor 1, typed 1 at factor 3: 4/3 rounds to 1.333.
        baseFactor = If(_quickUnitFactor > 0, _quickUnitFactor, 1D)
        Return Math.Round((_recountOldQuantity * _recountOldFactor + typed * baseFactor) /
                          baseFactor, 3)
    End Function

    Private Function BuildSideEntrySignature() As String
        ' A panel with no item, no name and no count produces an empty signature, which
        ' HasUnsavedSideEntry treats as nothing to lose.
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 AndAlso ItemName.Text.Trim() = "" AndAlso
           PhysicalKmia.Text.Trim() = "" Then
            Return ""
        End If

        ' ChrW(30) separates the fields, so values that would run together as plain text still
        ' give different signatures.
        Return String.Join(ChrW(30), {
            ItemID.Text.Trim(), Txt_Barcode.Text.Trim(), ItemName.Text.Trim(),
            ItemCategory.Text.Trim(), ItemAlwasf.Text.Trim(),
            UnitID.Text.Trim(), UnitName.Text.Trim(), UnitKmia.Text.Trim(),
            SlahiaDate.Text.Trim(), PhysicalKmia.Text.Trim(), ItemCost.Text.Trim()})
    End Function

    Private Function HasUnsavedSideEntry() As Boolean
        Dim signature As String = BuildSideEntrySignature()

        ' An empty panel never counts as unsaved.
        If signature = "" Then Return False
        ' An empty baseline is set at every scan, so any filled panel after a scan counts as
        ' unsaved until a baseline is taken. Otherwise any ordinal difference in any field counts.
        Return SideEntryBaseline = "" OrElse Not String.Equals(signature, SideEntryBaseline, StringComparison.Ordinal)
    End Function

    Private Function ConfirmDiscardUnsavedSideEntry() As Boolean
        ' The dialog appears only when there is something to discard. Only Yes lets the caller go
        ' on.
        If Not HasUnsavedSideEntry() Then Return True

        Return XtraMessageBox.Show(
            "توجد بيانات عد أو تعديلات في لوحة الإدخال لم تحفظ بعد. هل تريد تركها والمتابعة؟",
            "مذكرة الجرد",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Warning) = DialogResult.Yes
    End Function

    Private Sub LoadGridRowToEntry(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row As DataRow = view.GetFocusedDataRow()

        If row Is Nothing Then Exit Sub

        ' The row's own unit is used, unlike a scan, where a unit barcode can override it.
        FillEntryFromRow(row, CLng(Dec(row, "UnitID")), Convert.ToString(row("UnitName")), Dec(row, "UnitKmia"))

        ' The stored count is shown only on lines already counted (JardDone = 1). An uncounted
        ' line leaves the field blank, so a zero is not mistaken for a count.
        PhysicalKmia.Text = If(Dec(row, "JardDone") = 1,
                               Dec(row, "PhysicalKmia").ToString("0.000", Globalization.CultureInfo.InvariantCulture),
                               "")

        Txt_Barcode.Text = DefaultBarcodeOf(CLng(Dec(row, "ItemID")))
        ' The baseline is taken after every field, the barcode included, has been filled, so a
        ' freshly loaded row does not count as unsaved.
        SideEntryBaseline = BuildSideEntrySignature()
        UpdateQuickPreview()
    End Sub

    Private Sub FillEntryFromRow(ByVal row As DataRow, ByVal unitNo As Long,
                                 ByVal unitText As String, ByVal unitFactor As Decimal)
        ' Loading any item drops the previous recount choice, so AskRecountChoice must run after
        ' this fill, never before.
        ResetRecountChoice()
        ItemID.Text = CLng(Dec(row, "ItemID")).ToString(Globalization.CultureInfo.InvariantCulture)
        ItemName.Text = Convert.ToString(row("ItemName")).Trim()
        UnitID.Text = unitNo.ToString(Globalization.CultureInfo.InvariantCulture)
        UnitName.Text = If(unitText, "").Trim()
        ' A zero or negative unit factor falls back to 1, so later divisions by this factor cannot
        ' divide by zero.
        _quickUnitFactor = If(unitFactor > 0, unitFactor, 1D)
        UnitKmia.Text = _quickUnitFactor.ToString("0.000",
                                                  CultureInfo.InvariantCulture)

        ' A DBNull expiry leaves the date blank instead of failing in CDate.
        If row("SlahiaDate") IsNot DBNull.Value Then
            SlahiaDate.Text = CDate(row("SlahiaDate")).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Else
            SlahiaDate.Text = ""
        End If

        ItemMelsavel.Text = Dec(row, "BookKmia").ToString("0.000",
                                                        CultureInfo.InvariantCulture)
        ItemCost.Text = Dec(row, "ItemCost").ToString("0.000000",
                                                       CultureInfo.InvariantCulture)
        SelectedItemCategoryID = CLng(Dec(row, "ItemCategoryID"))
        ' ItemCategory and ItemAlwasf are read only when the line's table has those columns;
        ' otherwise they are blank.
        ItemCategory.Text =
            If(row.Table.Columns.Contains("ItemCategory"),
               Convert.ToString(row("ItemCategory")), "")
        ItemAlwasf.Text =
            If(row.Table.Columns.Contains("ItemAlwasf"),
               Convert.ToString(row("ItemAlwasf")), "")
        ' Without an ItemHasSlahia column, the item is treated as expiry-tracked when the line
        ' carries an expiry date.
        CurrentItemHasSlahia =
            If(row.Table.Columns.Contains("ItemHasSlahia"),
               Dec(row, "ItemHasSlahia") = 1, SlahiaDate.Text.Trim() <> "")
        ' The date can be edited only when saving is enabled and the item tracks expiry.
        SlahiaDate.Enabled = BtnSaveLine.Enabled AndAlso CurrentItemHasSlahia
    End Sub

    Private Function DefaultBarcodeOf(ByVal itemNo As Long) As String
        ' ابحث عن باركود الوحدة الأساسية (UnitID = 0) لصنف معيّن.
        ' Find the default unit barcode (UnitID = 0) for a given item.
        For Each kv As KeyValuePair(Of String, ScanTarget) In _scanBarcodes
            ' The first barcode found for the item with unit 0 is returned. With several, which
            ' one comes first depends on the dictionary's order. The result is empty when there is
            ' none.
            If kv.Value.ItemID = itemNo AndAlso kv.Value.UnitID = 0 Then
                Return kv.Key
            End If
        Next
        Return ""
    End Function

    Private Sub UpdateQuickPreview()
        ' يعرض في شريط الحالة نتيجة العدّ بالمحرّك المشترك: الدفتري، ثمّ
        ' العجز أو الزيادة بالوحدة الأساسية.
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 OrElse PhysicalKmia.Text.Trim() = "" Then Exit Sub

        Dim res As VelratoInventoryCountResult
        Dim resText As String

        Try
            ' The count goes through EffectiveCountedQuantity, so an add choice is included in the
            ' preview. CalcQema is applied to the count and the cost text.
            res = VelratoInventoryCountCalculator.Calculate(
                CDec(OBJ.ToDec(ItemMelsavel.Text, Nothing)),
                EffectiveCountedQuantity(CDec(OBJ.ToDec(CalcQema(PhysicalKmia.Text), Nothing))),
                CDec(OBJ.ToDec(UnitKmia.Text, Nothing)),
                CDec(OBJ.ToDec(CalcQema(ItemCost.Text), Nothing)))
        Catch
            ' Any calculation failure leaves the previous status text in place and shows no
            ' preview.
            Exit Sub
        End Try

        ' Shortage is checked first, then surplus; if both are zero, the line reads as matching.
        resText = If(res.ShortageQuantity > 0,
            "عجز " & res.ShortageQuantity.ToString("0.###", CultureInfo.CurrentCulture),
            If(res.SurplusQuantity > 0,
            "زيادة " & res.SurplusQuantity.ToString("0.###", CultureInfo.CurrentCulture), "مطابق"))

        SetStatus(ItemName.Text.Trim() &
                  ": الدفتري " & CDec(OBJ.ToDec(ItemMelsavel.Text, Nothing)).ToString("0.###", CultureInfo.CurrentCulture) &
                  " | " & resText & " (بالوحدة الأساسية)")
    End Sub

    ' =========================================================
    '  مسح الباركود — Enter في حقل باركود الصنف
    '  Barcode scan — Enter in the barcode field
    ' =========================================================
    Private Function SqlText(ByVal value As String) As String
        ' Doubling single quotes lets the text sit inside the N'...' literals built below. A
        ' Nothing value becomes an empty string.
        Return If(value Is Nothing, "", value.Replace("'", "''"))
    End Function

    Private Function ResolveBarcodeRow(ByVal barcodeText As String) As DataRow
        Dim code As String = SqlText(barcodeText.Trim())
        Dim result As DataTable
        ' An empty code returns Nothing without querying.
        If code = "" Then Return Nothing

        ' الجدول المرجعي الأصلي: الباركود الخاص بكل وحدة.
        result = OBJ.GetDataTable("SELECT TOP(1) ItemID, ISNULL(BarcodeUnitID,0) AS UnitID, " &
                                  "ISNULL(ItemBarcode,N'') AS ItemBarcode FROM TblBarcode " &
                                  "WHERE ItemBarcode=N'" & code & "'")
        ' A per-unit barcode in TblBarcode wins. Its unit comes from BarcodeUnitID, and a null
        ' unit becomes 0.
        If result IsNot Nothing AndAlso result.Rows.Count <> 0 Then Return result.Rows(0)

        ' احتياطياً: الباركود الرئيسي للصنف أو كود الصنف نفسه، بالوحدة الافتراضية.
        result = OBJ.GetDataTable("SELECT TOP(1) i.ItemID, ISNULL((SELECT TOP(1) UnitID " &
                                  "FROM TblUnity WHERE ItemID=i.ItemID AND ISNULL(UnitDefult,0)=1),0) AS UnitID, " &
                                  "ISNULL(i.DefultItemBarcode,N'') AS ItemBarcode FROM TblItem i " &
                                  "WHERE ISNULL(i.Del,0)<>1 AND (ISNULL(i.DefultItemBarcode,N'')=N'" & code &
                                  "' OR CONVERT(nvarchar(50),i.ItemID)=N'" & code & "')")
        ' The fallback matches either the item's main barcode or its item number as text, and
        ' skips items whose Del flag is 1. The unit is the item's default unit in TblUnity, or 0
        ' if none is flagged.
        Return If(result IsNot Nothing AndAlso result.Rows.Count <> 0,
                  result.Rows(0), Nothing)
    End Function

    Private Sub Txt_Barcode_KeyDown(sender As Object, e As KeyEventArgs) Handles Txt_Barcode.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' Suppressing the key press stops Enter from also reaching the control after the scan is
        ' handled.
        e.SuppressKeyPress = True

        Try
            If Not CanUseSheetItems(True) Then
                Exit Sub
            End If

            ' With no store chosen, Enter opens the store picker instead of resolving the scan.
            If OBJ.ToDec(StoreID.Text, Nothing) = 0 Then
                StoreName_ButtonClick(Nothing, Nothing)
                Exit Sub
            End If

            Dim scanText As String = Txt_Barcode.Text.Trim()
            ' A blank scan opens the item search instead.
            If scanText = "" Then
                BtnSearchItem_Click(Nothing, Nothing)
                Exit Sub
            End If

            ' The baseline is cleared before resolving, so whatever the scan loads counts as
            ' unsaved input.
            SideEntryBaseline = ""

            ' البحث أولاً في أسطر المذكرة المحمّلة.
            If ResolveScanLocally(scanText) Then
                AfterItemResolved()
                Return
            End If

            ' البحث في أسطر المذكرة عن النص الممسوح.
            Dim rows As List(Of DataRow) =
                If(_rows Is Nothing, New List(Of DataRow),
                              Enumerable.ToList(Enumerable.Where(
                    Enumerable.Cast(Of DataRow)(_rows.Rows),
                                        Function(r) SearchBarcode(r, scanText))))
            Dim itemNos As List(Of Long) =
                rows.Select(Function(r) CLng(Dec(r, "ItemID"))).Distinct().ToList()

            ' One distinct item can still span several lines, for example different expiry dates.
            ' The first matching line fills the panel.
            If itemNos.Count = 1 Then
                Dim first As DataRow = rows(0)
                FillEntryFromRow(first, CLng(Dec(first, "UnitID")),
                                 Convert.ToString(first("UnitName")), Dec(first, "UnitKmia"))

                ' For an item without expiry, any date copied from the line is cleared.
                If Not CurrentItemHasSlahia Then
                    SlahiaDate.Text = ""
                End If

                AfterItemResolved()
                Return
            End If

            ' Several distinct items match, so the grid is filtered by the scan and the user picks
            ' from it.
            If itemNos.Count > 1 Then
                ' أكثر من صنف: يُصفّى الجدول ليختار المستخدم منه.
                GridView1.ApplyFindFilter(scanText)
                SetStatus("وُجد " & ItemsCountText(itemNos.Count, True) &
                          " بهذا الاسم؛ اختر من الجدول واكتب الكمية في «المعدود».")
                GridControl1.Focus()
                Return
            End If

            ' لم يوجد في أسطر المذكرة: البحث في جداول الباركود والأصناف.
            Dim itm As DataRow = ResolveBarcodeRow(scanText)
            If itm Is Nothing Then
                XtraMessageBox.Show("لم يتم العثور على صنف بهذا الباركود.", "مذكرة الجرد",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                LoadItem(OBJ.ToDec(itm("ItemID"), Nothing), OBJ.ToDec(itm("UnitID"), Nothing))
                ' The next step runs only if LoadItem actually set an item number.
                If OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then AfterItemResolved()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.Txt_Barcode_KeyDown",
                Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Function ResolveScanLocally(ByVal scanText As String) As Boolean
        ' Without loaded lines, nothing can be resolved locally.
        If _rows Is Nothing Then Return False

        Dim target As ScanTarget = Nothing
        Dim itemNo As Long = 0
        Dim matches As List(Of DataRow)

        ' 1) باركود وحدة مفهرس، ثم كود مرتبط بالصنف.
        If _scanBarcodes.TryGetValue(scanText, target) Then
            itemNo = target.ItemID
        ElseIf _codeToItem.TryGetValue(scanText, itemNo) Then
            target = Nothing
        Else
            ' 2) كود الصنف نفسه إن كان رقمياً.
            Dim numeric As Long
            If Long.TryParse(scanText, Globalization.NumberStyles.Integer,
                             CultureInfo.InvariantCulture, numeric) Then
                itemNo = numeric
            End If
        End If

        ' A negative, zero or non-numeric scan that matched no index is left to the text search.
        If itemNo <= 0 Then Return False

        matches = _rowIndex.Values.Where(
                    Function(r) CLng(Dec(r, "ItemID")) = itemNo).ToList()
        If matches.Count = 0 Then Return False

        ' عند تعدد السطور وفيها أسطر ذات تاريخ صلاحية، تُستبعد أسطر الأصناف
        ' ذات الصلاحية التي لا تحمل تاريخاً.
        If matches.Count > 1 AndAlso matches.Any(Function(r) SlahiaTextOf(r) <> "") Then
            matches = matches.Where(
                        Function(r) SlahiaTextOf(r) <> "" OrElse
                                    Not r.Table.Columns.Contains("ItemHasSlahia") OrElse
                                    Dec(r, "ItemHasSlahia") <> 1).ToList()
        End If

        Dim picked As DataRow = matches(0)
        Dim typedDate As String = SlahiaDate.Text.Trim()
        ' يُفضّل السطر الذي يطابق تاريخ الصلاحية المكتوب في اللوحة.
        If matches.Count > 1 Then
            Dim sameDate As DataRow = matches.FirstOrDefault(
                        Function(r) SlahiaTextOf(r) = typedDate)
            If sameDate IsNot Nothing Then picked = sameDate
        End If

        ' A scanned unit barcode with a positive unit overrides the line's unit and factor.
        If target IsNot Nothing AndAlso target.UnitID > 0 Then
            FillEntryFromRow(picked, target.UnitID, target.UnitName, target.UnitFactor)
        Else
            FillEntryFromRow(picked, CLng(Dec(picked, "UnitID")),
                             Convert.ToString(picked("UnitName")), Dec(picked, "UnitKmia"))
        End If

        ' FillEntryFromRow copied the picked line's date. If no line matched the typed date, it is
        ' cleared so the user must choose the expiry.
        If CurrentItemHasSlahia AndAlso matches.Count > 1 AndAlso
           Not matches.Any(Function(r) SlahiaTextOf(r) = typedDate) Then
            SlahiaDate.Text = ""
        End If

        Return True
    End Function

    Private Sub AfterItemResolved()
        ' Clearing the baseline makes the resolved item count as unsaved entry.
        SideEntryBaseline = ""

        ' An expiry-tracked item with no date stops here and waits for the date. Add-one mode is
        ' remembered in _quickAddOnePending so the +1 can follow once the date is given.
        If CurrentItemHasSlahia AndAlso SlahiaDate.Text.Trim() = "" Then
            _quickAddOnePending = IsAddOneMode()
            SetStatus(ItemName.Text.Trim() &
                      ": اختر تاريخ الصلاحية ثم Enter.")
            SlahiaDate.Select()
            Exit Sub
        End If

        If IsAddOneMode() Then
            AddOneAndSave()
            Exit Sub
        End If

        ' If the user cancels the recount question, the panel has already been cleared, so the
        ' count field is not focused.
        If Not AskRecountChoice() Then Exit Sub

        UpdateQuickPreview()
        PhysicalKmia.Select()
        PhysicalKmia.SelectAll()
    End Sub

    Private Function IsAddOneMode() As Boolean
        ' Index 1 of ScanMode is the mode where each scan adds one.
        Return ScanMode.SelectedIndex = 1
    End Function

    Private Sub AddOneAndSave()
        Dim itemNo As Long, key As String
        Dim currentUnit As Long, currentFactor As Decimal
        Dim target As Long, targetFactor As Decimal, qty As Decimal
        Dim newUnit As Long, requestedUnit As String
        Dim newFactor As Decimal, newQty As Decimal
        Dim row As DataRow = Nothing
        Dim existing As SaveRequest = Nothing

        ' The pending +1 flag is cleared first, so it cannot fire twice even when a check below
        ' exits.
        _quickAddOnePending = False

        If Not SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "Create", True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء مذكرة جرد.",
                                "الصلاحيات", MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            Exit Sub
        End If

        If Not CanUseSheetItems(True) Then Exit Sub
        If Not EnsureSession() Then Exit Sub

        itemNo = OBJ.ToDec(ItemID.Text, Nothing)
        key = MakeKey(itemNo, SlahiaDate.Text.Trim())
        currentUnit = OBJ.ToDec(UnitID.Text, Nothing)
        currentFactor = If(_quickUnitFactor > 0, _quickUnitFactor, 1D)

        ' يبدأ العدّ من الوحدة والكمية المطلوب حفظها أو المحفوظة سابقاً
        ' لهذا الصنف/الصلاحية.
        target = currentUnit
        targetFactor = currentFactor
        qty = 0D
        _rowIndex.TryGetValue(key, row)
        ' A queued but unsaved request for this key takes priority over the line's stored count,
        ' so rapid repeated scans build on each other.
        If _requested.TryGetValue(key, existing) Then
            target = existing.UnitID
            targetFactor = existing.UnitFactor
            qty = existing.Quantity
        ElseIf row IsNot Nothing AndAlso Dec(row, "JardDone") = 1 Then
            target = CLng(Dec(row, "UnitID"))
            targetFactor = If(Dec(row, "UnitKmia") > 0, Dec(row, "UnitKmia"), 1D)
            qty = Dec(row, "PhysicalKmia")
        End If

        ' With nothing counted yet, or the same unit, the new quantity is simply the old one plus
        ' 1.
        If qty = 0 OrElse target = currentUnit Then
            newUnit = currentUnit
            requestedUnit = UnitName.Text.Trim()
            newFactor = currentFactor
            newQty = qty + 1D
        Else
            ' وحدتان مختلفتان: يُحسب المجموع بالوحدة الأساسية ثم يُحفظ بالوحدة الأصغر.
            Dim baseQty As Decimal = qty * targetFactor + currentFactor
            If currentFactor <= targetFactor Then
                newUnit = currentUnit
                requestedUnit = UnitName.Text.Trim()
                newFactor = currentFactor
            Else
                newUnit = target
                newFactor = targetFactor
                requestedUnit = If(existing IsNot Nothing, existing.UnitName,
                                   If(row Is Nothing, "", Convert.ToString(row("UnitName"))))
            End If
            ' Dividing by the smaller factor keeps the result whole when both factors are whole.
            ' It is still rounded to 3 decimals.
            newQty = Math.Round(baseQty / newFactor, 3)
        End If

        Dim request As New SaveRequest With {
            .Key = key, .FullSave = False, .ItemID = itemNo,
            .UnitID = newUnit, .UnitName = requestedUnit,
            .UnitFactor = newFactor, .Quantity = newQty,
            .SlahiaText = SlahiaDate.Text.Trim(),
            .DisplayName = ItemName.Text.Trim(), .Reveal = True
        }
        ' A partial save is queued with FullSave False, and the status line shows the new total in
        ' the chosen unit.
        EnqueueSave(request)
        SetStatus("+1: " & request.DisplayName & " = " &
                  newQty.ToString("0.###", CultureInfo.CurrentCulture) & If(requestedUnit.Trim() = "", "", " " & requestedUnit.Trim()))
        ' The panel is cleared and focus returns to the barcode field, ready for the next scan.
        ClearItemFields()
        Txt_Barcode.Focus()
    End Sub

    Private Sub Txt_Barcode_GotFocus(sender As Object, e As EventArgs) Handles Txt_Barcode.GotFocus
        ' Selecting the text on focus means the next scan replaces the previous code instead of
        ' appending to it.
        Txt_Barcode.SelectAll()
    End Sub
End Class
