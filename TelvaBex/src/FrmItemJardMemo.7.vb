' Runs the item entry part of the count memo form: finding an item, choosing its unit and expiry
' date, and queuing the counted line for saving. BtnSearchItem_Click and the unit and expiry
' pickers all lead into LoadItem or AfterExpiryChosen, which fill the shared entry fields (ItemID,
' UnitID, SlahiaDate, _quickUnitFactor, CurrentItemHasSlahia). BtnSaveLine_Click reads those same
' fields, builds a SaveRequest keyed by item and expiry text, and clears the fields for the next
' scan. Several handlers call each other directly with Nothing arguments. Each handler therefore
' checks for a missing item first and sends the user to the search instead.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ' ============================================================
    '  Item lookup / detail section.
    ' ============================================================

    Private Sub BtnSaveLine_Click(sender As Object, e As EventArgs) Handles BtnSaveLine.Click
        ' The checks run in a fixed order: permission, sheet, item, unit, name, cost sign,
        ' zero-cost confirmation, then session. Each failing check returns early without changing
        ' any field.
        Try
            If Not SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "Create", True) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء مذكرة جرد.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            If Not CanUseSheetItems(True) Then Return
            ' A missing item or unit opens the matching picker and then returns without saving.
            ' The user has to press save again after choosing.
            If OBJ.ToDec(ItemID.Text) = 0 Then
                XtraMessageBox.Show("اختر الصنف أولاً", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                BtnSearchItem_Click(Nothing, Nothing)
                Return
            End If
            If OBJ.ToDec(UnitID.Text) = 0 Then
                XtraMessageBox.Show("اختر الوحدة أولاً", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                UnitName_ButtonClick(Nothing, Nothing)
                Return
            End If
            If ItemName.Text.Trim() = "" Then
                XtraMessageBox.Show("اسم الصنف لا يمكن أن يكون فارغاً.",
                                    "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ShowItemDetailsRow(True)
                ItemName.Select()
                Return
            End If
            ' Cost text goes through CalcQema before conversion, so an expression typed in the box
            ' is checked by its evaluated value, not by its raw text.
            If CDec(OBJ.ToDec(CalcQema(ItemCost.Text))) < 0D Then
                XtraMessageBox.Show("تكلفة الصنف لا يمكن أن تكون سالبة.",
                                    "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ShowItemDetailsRow(True)
                ItemCost.Select()
                Return
            End If
            ' A zero cost is allowed but needs a Yes. Answering No puts focus back on the cost
            ' with its text selected, so the user can overwrite it.
            If CDec(OBJ.ToDec(CalcQema(ItemCost.Text))) = 0D AndAlso _
               XtraMessageBox.Show("تكلفة الصنف صفر، لذلك ستكون قيمة أي فرق جرد لهذا السطر صفراً." & vbCrLf &
                                   "هل تريد حفظ السطر بهذه التكلفة؟",
                                   "تنبيه تكلفة الجرد", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) =
               DialogResult.No Then
                ShowItemDetailsRow(True)
                ItemCost.Select()
                ItemCost.SelectAll()
                Return
            End If
            ' The session is only ensured after every input check has passed, so cancelled or
            ' invalid saves never require one.
            If Not EnsureSession() Then Return
            ' Both boxes are rewritten with fixed precision (3 places for quantity, 6 for cost)
            ' before the request reads them back. The queued values therefore match what the user
            ' sees after normalisation.
            PhysicalKmia.Text = OBJ.ToDec(CalcQema(PhysicalKmia.Text), "0.000")
            ItemCost.Text = OBJ.ToDec(CalcQema(ItemCost.Text), "0.000000")

            ' The key combines item id and expiry text, so one item with two expiry dates gives
            ' two separate lines. A unit factor that is zero or less falls back to 1.
            Dim r As New SaveRequest With {
                .Key = MakeKey(OBJ.ToDec(ItemID.Text), SlahiaDate.Text.Trim()),
                .FullSave = True,
                .ItemID = OBJ.ToDec(ItemID.Text),
                .UnitID = OBJ.ToDec(UnitID.Text),
                .UnitName = UnitName.Text.Trim(),
                .UnitFactor = If(_quickUnitFactor > 0, _quickUnitFactor, 1D),
                .Quantity = EffectiveCountedQuantity(OBJ.ToDec(PhysicalKmia.Text)),
                .SlahiaText = SlahiaDate.Text.Trim(),
                .ItemName = ItemName.Text.Trim(),
                .ItemAlwasf = ItemAlwasf.Text.Trim(),
                .ItemCost = OBJ.ToDec(ItemCost.Text),
                .DisplayName = ItemName.Text.Trim(),
                .Reveal = True
            }

            SetStatus("جارٍ حفظ " & r.DisplayName & "…")
            ' Status is set before queuing. The fields are then cleared right away and focus
            ' returns to the barcode box, ready for the next scan.
            EnqueueSave(r)

            ClearItemFields()
            Txt_Barcode.Focus()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, NameOf(FrmItemJardMemo) & "." & NameOf(BtnSaveLine_Click), Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    ''' <summary>
    ''' Enter in the quantity box saves the line. SuppressKeyPress keeps the Enter character out of
    ''' the editor.
    ''' </summary>
    Private Sub PhysicalKmia_KeyDown(sender As Object, e As KeyEventArgs) Handles PhysicalKmia.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            BtnSaveLine_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub PhysicalKmia_Leave(sender As Object, e As EventArgs) Handles PhysicalKmia.Leave
        UpdateQuickPreview()
    End Sub

    Private Sub PhysicalKmia_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PhysicalKmia.KeyPress
        ' The decimal limit of 3 matches the "0.000" format applied to the quantity on save.
        OBJ.AllowDicemal(CType(sender, TextEdit), e, 3)
    End Sub

    Private Sub CountGroup_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles CountGroup.CustomButtonChecked
        ShowItemDetailsRow(True)
    End Sub

    Private Sub CountGroup_CustomButtonUnchecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles CountGroup.CustomButtonUnchecked
        ShowItemDetailsRow(False)
    End Sub

    ''' <summary>
    ''' Row 1 of CountEditors takes row 0's height when shown and 0 when hidden. The cost label and
    ''' editor stay hidden unless _canViewAmounts is set, whatever show is.
    ''' </summary>
    Private Sub ShowItemDetailsRow(show As Boolean)
        Dim rowH As Single = CountEditors.RowStyles(0).Height
        CountEditors.RowStyles(1).Height = If(show, rowH, 0.0F)
        For Each ctl As Control In New Control() {LblItemName, ItemName, LblItemCategory, ItemCategory, LblItemAlwasf, ItemAlwasf, LblItemMelsavel, ItemMelsavel}
            ctl.Visible = show
        Next
        LblItemCost.Visible = show AndAlso _canViewAmounts
        ItemCost.Visible = show AndAlso _canViewAmounts

        If CountGroup.CustomHeaderButtons.Count > 0 Then
            Dim gb = TryCast(CountGroup.CustomHeaderButtons(0), GroupBoxButton)
            ' The header button is only set when its state differs. Setting it raises
            ' CustomButtonChecked or CustomButtonUnchecked, which call back into this method, so
            ' the check stops an endless loop.
            If gb IsNot Nothing AndAlso gb.Checked <> show Then gb.Checked = show
        End If

        ' The group height is derived from MemoGroup. For example, MemoGroup at 120 with rowH 30
        ' gives 150 when shown and 120 when hidden.
        CountGroup.Height = MemoGroup.Height + If(show, CInt(rowH), 0)
    End Sub

    Private Sub BtnSearchItem_Click(sender As Object, e As EventArgs) Handles BtnSearchItem.Click
        Try
            If Not CanUseSheetItems(True) Then Return
            ' A store is required before searching. With none set, the store picker opens and the
            ' search is abandoned.
            If OBJ.ToDec(StoreID.Text) = 0 Then
                SetStatus("اختر المخزن.")
                StoreName_ButtonClick(Nothing, Nothing)
                Return
            End If
            ' ItemID is reset to 0 before the dialog opens, so a nonzero value afterwards means
            ' the user picked an item.
            TempFrmSearchItem.ItemID = 0
            TempFrmSearchItem.DocumentType_Sheet = OBJ.ToDec(SheetID.Text)
            TempFrmSearchItem.AllowFatoraItemGroupSheet = SheetAllowFatoraItemGroupSheet
            ' Hand the journal's filter context through to the search form:
            ' the displayed category label, the current selection and the
            ' active group / classification filters.
            TempFrmSearchItem.ItemCategory.Text = JardItemCategoryFilter.Text
            TempFrmSearchItem.SelectedItemCategoryID = SelectedJardFilterCategoryID
            TempFrmSearchItem.SelectedItemFilterGroupID = JardFilterController?.SelectedGroupID
            TempFrmSearchItem.SelectedItemFilterClassificationID = JardFilterController?.SelectedClassificationID
            TempFrmSearchItem.StoreID.Text = StoreID.Text
            TempFrmSearchItem.StoreName.Text = StoreName.Text
            TempFrmSearchItem.FormBorderStyle = FormBorderStyle.Sizable
            TempFrmSearchItem.MinimizeBox = False
            ' The remembered dialog state is kept per sheet. For example, sheet 7 gives the key
            ' "FrmItemJardMemo|7".
            TempFrmSearchItem.RememberStateKey = "FrmItemJardMemo|" & OBJ.ToDec(SheetID.Text)
            TempFrmSearchItem.ShowDialog()
            If TempFrmSearchItem.ItemID <> 0 Then
                SideEntryBaseline = ""
                ' Resolve locally first; fall back to loading the item
                ' when it is outside the loaded set.
                If Not ResolveScanLocally(TempFrmSearchItem.ItemID.ToString(CultureInfo.InvariantCulture)) Then
                    LoadItem(TempFrmSearchItem.ItemID)
                End If
                ' AfterItemResolved only runs when the entry still holds an item after resolving
                ' or loading.
                If OBJ.ToDec(ItemID.Text) <> 0 Then AfterItemResolved()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, NameOf(FrmItemJardMemo) & "." & NameOf(BtnSearchItem_Click), Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Sub LoadItem(itemNo As Long, Optional unitNo As Long = 0)
        ' Any earlier recount choice is cleared first, so a newly loaded item starts without one.
        ResetRecountChoice()
        Dim dt As DataTable = SilaItemJardMemoService.LoadItemDetails( _
            itemNo, OBJ.ToDec(StoreID.Text), OBJ.ToDec(SheetID.Text), unitNo, SlahiaDate.Text.Trim(), OBJ.ToDec(SessionID.Text))
        ' An empty or missing result shows a warning and leaves every entry field as it was.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            XtraMessageBox.Show("الصنف غير متاح في مخزن الجرد الحالي.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim r As DataRow = dt.Rows(0)
        ItemID.Text = OBJ.ToDec(r("ItemID")).ToString()
        ItemName.Text = Convert.ToString(r("ItemName")).Trim()
        UnitID.Text = OBJ.ToDec(r("UnitID")).ToString()
        UnitName.Text = Convert.ToString(r("UnitName")).Trim()
        ' _quickUnitFactor keeps the row's UnitKmia when it is positive and otherwise uses 1. It
        ' is the factor BtnSaveLine_Click later puts into the request.
        _quickUnitFactor = If(Dec(r, "UnitKmia") > 0, Dec(r, "UnitKmia"), 1D)
        UnitKmia.Text = OBJ.ToDec(r("UnitKmia"), "0.000")
        ' The book balance starts as the row's BookKmia. It is then replaced by the ledger balance
        ' for this store and expiry. If that lookup throws, the row's value is kept.
        Dim book As String = OBJ.ToDec(r("BookKmia"), "0.000")
        Try
            ' The ItemHasSlahia column is optional. When it is absent the item is treated as
            ' having no expiry date.
            Dim hasSlahia As Boolean = r.Table.Columns.Contains("ItemHasSlahia") _
                AndAlso CBool(OBJ.ToDec(r("ItemHasSlahia")) = 1)
            book = SilaItemJardMemoService.LoadLedgerBookBalance( _
                itemNo, OBJ.ToDec(StoreID.Text), SlahiaDate.Text.Trim(), hasSlahia).ToString("0.000", CultureInfo.InvariantCulture)
        Catch
        End Try
        ItemMelsavel.Text = book
        ItemCost.Text = OBJ.ToDec(r("ItemCost"), "0.000000")
        ' The row's numeric category id.
        SelectedItemCategoryID = OBJ.ToDec(r("ItemCategoryID"))
        ItemCategory.Text = If(r.Table.Columns.Contains("ItemCategory"), Convert.ToString(r("ItemCategory")), "")
        If r.Table.Columns.Contains("ItemAlwasf") Then ItemAlwasf.Text = Convert.ToString(r("ItemAlwasf")).Trim()
        CurrentItemHasSlahia = r.Table.Columns.Contains("ItemHasSlahia") AndAlso CBool(OBJ.ToDec(r("ItemHasSlahia")) = 1)
        ' Items without expiry dates get an empty expiry text, so their save key uses an empty
        ' expiry part. The expiry box is only enabled when saving is enabled and the item has
        ' expiry dates.
        If Not CurrentItemHasSlahia Then SlahiaDate.Text = ""
        SlahiaDate.Enabled = BtnSaveLine.Enabled AndAlso CurrentItemHasSlahia
        ' A barcode already scanned is kept. The item's default barcode only fills an empty box.
        If Txt_Barcode.Text.Trim() = "" Then
            Txt_Barcode.Text = Convert.ToString(r("DefultItemBarcode")).Trim()
        End If
        UpdateQuickPreview()
    End Sub

    ' ============================================================
    '  Unit / Expiry combos.
    ' ============================================================

    Private Sub UnitName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles UnitName.ButtonClick
        ' The delete button is routed through UnitName_KeyDown as a Delete key, which clears the
        ' unit id, name and factor together.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            UnitName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Return
        End If
        If OBJ.ToDec(ItemID.Text) = 0 Then
            BtnSearchItem_Click(Nothing, Nothing)
            Return
        End If
        Dim Frm As New FrmSearch
        ' The picker lists this item's units with their conversion factor shown in Col5.
        Frm.Query = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5 FROM TblUnity WHERE ItemID=" & OBJ.ToDec(ItemID.Text)
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        Frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Frm.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
        Frm.ShowDialog()
        If Frm.ReturnedNo <> 0 Then
            UnitID.Text = Frm.ReturnedNo
            UnitName.Text = Frm.ReturnedName
            UnitKmia.Text = Frm.ReturnedCol5
            ' After a unit is picked, LoadItem reloads the details for that unit and overwrites
            ' the unit fields from the returned row. Focus then moves to the quantity.
            LoadItem(OBJ.ToDec(ItemID.Text), OBJ.ToDec(UnitID.Text))
            PhysicalKmia.Select()
            PhysicalKmia.SelectAll()
        End If
    End Sub

    Private Sub UnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles UnitName.KeyDown
        ' Up, Down, or Enter with no unit chosen all open the unit picker. Enter with a unit set
        ' moves on to the expiry box when the item needs one and it is empty, and otherwise to the
        ' quantity.
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down _
            OrElse (e.KeyCode = Keys.Enter AndAlso (OBJ.ToDec(UnitID.Text) = 0 OrElse UnitName.Text.Trim() = "")) Then
            e.SuppressKeyPress = True
            UnitName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If CurrentItemHasSlahia AndAlso SlahiaDate.Text.Trim() = "" Then
                SlahiaDate.Select()
            Else
                PhysicalKmia.Select()
                PhysicalKmia.SelectAll()
            End If
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            UnitID.Text = "" : UnitName.Text = "" : UnitKmia.Text = ""
        End If
    End Sub

    Private Sub SlahiaDate_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SlahiaDate.ButtonClick
        ' The plus button creates a new expiry date, and the delete button only clears the text.
        ' Neither opens the picker.
        If e IsNot Nothing AndAlso e.Button.Kind = ButtonPredefines.Plus Then
            AddNewExpiryDate()
            Return
        End If
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SlahiaDate.Text = ""
            Return
        End If
        If OBJ.ToDec(ItemID.Text) = 0 Then
            BtnSearchItem_Click(Nothing, Nothing)
            Return
        End If
        Dim Frm As New FrmSearch
        ' Rows are grouped per expiry date with their balances summed, so the highest balance
        ' comes first. CONVERT style 120 on nvarchar(10) gives yyyy-mm-dd text. The id columns are
        ' fixed at 0, so a choice is detected by ReturnedName and not by ReturnedNo.
        Frm.Query = "SELECT i=0, no=0, CONVERT(nvarchar(10),SlahiaDate,120) AS name, SUM(SlahiaMelsavel) AS Col5 " &
                    "FROM TblSlahiaDate WHERE ItemID=" & OBJ.ToDec(ItemID.Text) &
                    " AND StoreID=" & OBJ.ToDec(StoreID.Text) &
                    " GROUP BY SlahiaDate ORDER BY Col5 DESC"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "تاريخ الصلاحية"
        Frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Frm.GridView1.Columns.ColumnByName("colCol5").Caption = "الرصيد"
        Frm.ShowDialog()
        If Frm.ReturnedName.Trim() <> "" Then
            SlahiaDate.Text = Frm.ReturnedName.Trim()
            AfterExpiryChosen()
        End If
    End Sub

    ''' <summary>
    ''' Runs after any expiry is chosen, whether picked, typed or newly added.
    ''' </summary>
    Private Sub AfterExpiryChosen()
        Dim itemNo As Long = OBJ.ToDec(ItemID.Text)
        If itemNo = 0 Then Return
        ' Fill from the loaded row for this item and expiry when it is
        ' indexed, keeping the chosen expiry text; otherwise load the item.
        Dim found As DataRow = Nothing
        ' When a loaded row exists for this item and expiry, the entry is filled from it. The
        ' current unit, factor and expiry text are captured beforehand, and the expiry text is
        ' written back afterwards, so the user's choice survives the fill. With no such row, the
        ' item is reloaded for the current unit.
        If _rowIndex.TryGetValue(MakeKey(itemNo, SlahiaDate.Text.Trim()), found) Then
            Dim unitNo As Long = OBJ.ToDec(UnitID.Text)
            Dim unitText As String = UnitName.Text
            Dim unitFactor As Decimal = _quickUnitFactor
            Dim slahiaText As String = SlahiaDate.Text
            FillEntryFromRow(found, unitNo, unitText, unitFactor)
            SlahiaDate.Text = slahiaText
        Else
            LoadItem(itemNo, OBJ.ToDec(UnitID.Text))
        End If
        ' A pending add-one request in add-one mode saves right away and skips the focus step.
        ' Otherwise the quantity box only gets focus in add-one mode or when AskRecountChoice
        ' returns True.
        If _quickAddOnePending AndAlso IsAddOneMode() Then
            AddOneAndSave()
            Return
        End If
        If IsAddOneMode() OrElse AskRecountChoice() Then
            PhysicalKmia.Select()
            PhysicalKmia.SelectAll()
        End If
    End Sub

    Private Sub AddNewExpiryDate()
        ' Adding a date needs an item that has expiry dates and access to the expiry dates screen.
        ' Without access, the user can still pick an existing date.
        If Not CurrentItemHasSlahia OrElse OBJ.ToDec(ItemID.Text) = 0 Then Return
        If Not GlobalVariables.FormAccess("تواريخ الصلاحية", False) Then
            XtraMessageBox.Show("ليست لديك صلاحية إنشاء تاريخ صلاحية جديد. يمكنك اختيار تاريخ موجود من القائمة.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim inputArgs = New DevExpress.XtraEditors.XtraInputBoxArgs()
        inputArgs.Caption = "إضافة تاريخ صلاحية"
        inputArgs.Prompt = "تاريخ الصلاحية"
        inputArgs.DefaultButtonIndex = 0
        ' The input box proposes today plus three days as the default.
        inputArgs.DefaultResponse = Date.Now.Date.AddDays(3)
        Dim de As New DateEdit
        de.Properties.CalendarView = DevExpress.XtraEditors.Repository.CalendarView.Vista
        de.Properties.Mask.EditMask = SysDateFormat
        inputArgs.Editor = de
        Dim result As Object = DevExpress.XtraEditors.XtraInputBox.Show(inputArgs)
        If result IsNot Nothing AndAlso IsDate(result) Then
            ' The new date is written as invariant yyyy-MM-dd, the same form the picker returns.
            ' The expiry text feeds MakeKey, so both paths produce matching keys.
            SlahiaDate.Text = CDate(result).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            AfterExpiryChosen()
        End If
    End Sub

    Private Sub SlahiaDate_KeyDown(sender As Object, e As KeyEventArgs) Handles SlahiaDate.KeyDown
        ' Up, Down, or Enter on an empty expiry for an item that needs one all open the expiry
        ' picker. Any other Enter accepts the typed text through AfterExpiryChosen.
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down _
            OrElse (e.KeyCode = Keys.Enter AndAlso CurrentItemHasSlahia AndAlso SlahiaDate.Text.Trim() = "") Then
            e.SuppressKeyPress = True
            SlahiaDate_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            AfterExpiryChosen()
        End If
    End Sub

End Class
