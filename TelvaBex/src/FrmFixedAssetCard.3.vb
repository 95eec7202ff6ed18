' Manages the fixed-asset card form. Its buttons delete an asset, print the grid and open the
' depreciation history, and it fills the card's editors either from the focused grid row or from a
' row fetched by asset ID. Each account or lookup name combo is paired with a hidden ID editor.
' Clicks, buttons and keys on a combo either open a search dialog that writes both editors or
' clear the pair. Picking an asset type copies the type's default accounts, useful life and
' salvage value into the card. The _assetTreePrefilledFromTree flag is shared state: it is reset
' whenever the asset account is loaded, picked or cleared, and while it is set, type defaults
' leave the asset account alone.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFixedAssetCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Deletion is a chain of checks. An asset ID must be present in FixedAssetID, CanDeleteAsset
    ''' must allow it, the user must confirm, and only a blank error string from DeleteAsset counts
    ''' as success.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Dim assetID As Long = FendaTraedAssetUiSupport.LongValue(FixedAssetID)
        If assetID = 0 Then
            XtraMessageBox.Show("الرجاء اختيار أصل للحذف", "بطاقة الأصول", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim reason As String = ""
        ' When CanDeleteAsset returns False, the warning shows whatever text reason holds after
        ' the call.
        If Not FendaTraedAssetService.CanDeleteAsset(assetID, reason) Then
            XtraMessageBox.Show(reason, "بطاقة الأصول", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If XtraMessageBox.Show("هل تريد حذف الأصل المحدد؟", "بطاقة الأصول", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return
        Dim err As String = FendaTraedAssetService.DeleteAsset(assetID)
        ' Whitespace-only error text counts as success. Any other text leaves the inputs and the
        ' grid untouched and shows the details dialog, so the user rereads the record instead of
        ' assuming the delete failed.
        If err.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", err, "FrmFixedAssetCard.BtnDelete_Click", Me, MessageBoxIcon.Warning)
            Return
        End If
        ' The inputs are cleared before reloading, so the deleted asset's ID no longer sits in
        ' FixedAssetID for a later delete or history request.
        ClearInputs()
        LoadData()
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Prints GridControl1, passing the form caption along with it.
        FendaTraedAssetUiSupport.PrintGrid(GridControl1, Me.Text)
    End Sub

    Private Sub BtnDepHistory_Click(sender As Object, e As EventArgs) Handles BtnDepHistory.Click
        Dim assetID As Long = FendaTraedAssetUiSupport.LongValue(FixedAssetID)
        ' An unsaved or empty card reads as ID 0, which has no history to show, so the dialog is
        ' not opened.
        If assetID = 0 Then
            XtraMessageBox.Show("الرجاء اختيار أو حفظ الأصل أولاً", "بطاقة الأصول", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim frm = New FrmFixedAssetDepreciation()
        ' OpenAssetHistory is called before the modal ShowDialog so the form opens already set to
        ' this asset.
        frm.OpenAssetHistory(assetID)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns one field as text, either from the given row or, when row is Nothing, from the
    ''' focused GridView1 row. A missing column, Nothing and DBNull all give "", so callers can Trim
    ''' and convert without null checks. For example, a row without a ParentAssetName column yields
    ''' "".
    ''' </summary>
    Private Function AssetValue(ByVal fieldName As String, Optional ByVal row As DataRow = Nothing) As String
        If row IsNot Nothing Then
            If Not row.Table.Columns.Contains(fieldName) OrElse row(fieldName) Is Nothing OrElse IsDBNull(row(fieldName)) Then
                Return ""
            End If
            Return Convert.ToString(row(fieldName))
        End If

        Return FendaTraedAssetUiSupport.FocusedValue(GridView1, fieldName)
    End Function

    Private Sub LoadAssetValuesIntoInputs(Optional ByVal row As DataRow = Nothing)
        ' Without a row, a focused handle below 0 (no data row focused) means there is nothing to
        ' load.
        If row Is Nothing AndAlso GridView1.FocusedRowHandle < 0 Then Return

        ' Every editor assignment happens inside the BeginLoading scope, and ReportLoaded runs
        ' only after that scope has been disposed.
        Using SaveStatus.BeginLoading()
            ' Loading a record resets the flag, so a later asset-type pick may again fill the
            ' asset account from the type defaults.
            _assetTreePrefilledFromTree = False
            FixedAssetID.Text = AssetValue("FixedAssetID", row)
            AssetCode.Text = AssetValue("AssetCode", row)
            AssetName.Text = AssetValue("AssetName", row)
            FendaTraedAssetUiSupport.SetLookupEditor(FixedAssetTypeID, FixedAssetTypeName, FendaTraedAssetService.ToLong(AssetValue("FixedAssetTypeID", row)), AssetValue("FixedAssetTypeName", row))
            FendaTraedAssetUiSupport.SetLookupEditor(ParentAssetID, ParentAssetName, FendaTraedAssetService.ToLong(AssetValue("ParentAssetID", row)), AssetValue("ParentAssetName", row))
            FendaTraedAssetUiSupport.SetComboValue(AssetStatus, AssetValue("AssetStatus", row))
            AcquisitionDate.EditValue = AssetValue("AcquisitionDate", row)
            ' The switch is on exactly when InServiceDate has non-blank text. When it is off, the
            ' date editor is not assigned and keeps its previous value.
            InServiceSwitch.IsOn = AssetValue("InServiceDate", row).Trim <> ""
            If InServiceSwitch.IsOn Then
                InServiceDate.EditValue = AssetValue("InServiceDate", row)
            End If
            UsefulLifeMonths.Text = FendaTraedAssetService.ToInt(AssetValue("UsefulLifeMonths", row)).ToString
            SalvageValue.EditValue = FendaTraedAssetService.ToDecimalSafe(AssetValue("SalvageValue", row))
            OriginalCost.EditValue = FendaTraedAssetService.ToDecimalSafe(AssetValue("OriginalCost", row))
            ' Account pairs go through SetAccountEditor, which blanks the name when the ID
            ' converts to 0, so a name never shows without an account ID.
            SetAccountEditor(AssetTreeID, AssetTreeName, FendaTraedAssetService.ToLong(AssetValue("AssetTreeID", row)), AssetValue("AssetTreeName", row))
            SetAccountEditor(AccumDepTreeID, AccumDepTreeName, FendaTraedAssetService.ToLong(AssetValue("AccumDepTreeID", row)), AssetValue("AccumDepTreeName", row))
            SetAccountEditor(DepExpenseTreeID, DepExpenseTreeName, FendaTraedAssetService.ToLong(AssetValue("DepExpenseTreeID", row)), AssetValue("DepExpenseTreeName", row))
            SetAccountEditor(GainTreeID, GainTreeName, FendaTraedAssetService.ToLong(AssetValue("GainTreeID", row)), AssetValue("GainTreeName", row))
            SetAccountEditor(LossTreeID, LossTreeName, FendaTraedAssetService.ToLong(AssetValue("LossTreeID", row)), AssetValue("LossTreeName", row))
            SetAccountEditor(InventoryTreeID, InventoryTreeName, FendaTraedAssetService.ToLong(AssetValue("InventoryTreeID", row)), AssetValue("InventoryTreeName", row))
            FendaTraedAssetUiSupport.SetLookupEditor(TreeCostID, TreeCostName, FendaTraedAssetService.ToLong(AssetValue("TreeCostID", row)), AssetValue("TreeCostName", row))
            FendaTraedAssetUiSupport.SetLookupEditor(StoreID, StoreName, FendaTraedAssetService.ToLong(AssetValue("StoreID", row)), AssetValue("StoreName", row))
            CustodyName.Text = AssetValue("CustodyName", row)
            FendaTraedAssetUiSupport.SetLookupEditor(ItemID, ItemName, FendaTraedAssetService.ToLong(AssetValue("ItemID", row)), AssetValue("ItemName", row))
            FendaTraedAssetUiSupport.SetLookupEditor(UnitID, UnitName, FendaTraedAssetService.ToLong(AssetValue("UnitID", row)), AssetValue("UnitName", row))
            AssetNote.Text = AssetValue("AssetNote", row)
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub LoadAssetByID(ByVal assetID As Long)
        ' An ID of 0, a null table or an empty result leaves the inputs unchanged. Otherwise the
        ' first row fills the editors through the row path of AssetValue.
        If assetID = 0 Then Return
        Dim dt As DataTable = TelvaBexModule.OBJ.GetDataTable(AssetCardSql(assetID))
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
        LoadAssetValuesIntoInputs(dt.Rows(0))
    End Sub

    Private Sub LoadFocusedRowIntoInputs()
        LoadAssetValuesIntoInputs()
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Only what IsGridRowDoubleClick accepts as a row double-click loads the focused row.
        ' Other double-clicks on the grid are ignored.
        If Not FendaTraedAssetUiSupport.IsGridRowDoubleClick(sender, e) Then Return
        LoadFocusedRowIntoInputs()
    End Sub

    Private Sub AccountName_ButtonClick(sender As Object, e As Controls.ButtonPressedEventArgs) Handles AssetTreeName.ButtonClick, AccumDepTreeName.ButtonClick, DepExpenseTreeName.ButtonClick, GainTreeName.ButtonClick, LossTreeName.ButtonClick, InventoryTreeName.ButtonClick
        ' The delete button is routed through the same KeyDown path as the Delete key after the
        ' click is marked on the sender, so button clearing and key clearing follow one rule set.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' This synthetic Delete still passes HandleAccountEditorKeyDown's TextEditStyle check,
            ' so the pair is cleared only when the combo is not in Standard style.
            AccountName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        Dim nameEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If nameEdit Is AssetTreeName Then
            ' Only the asset account combo can create an account. Its Up-kind button or its third
            ' button (index 2) starts creation, and every other button opens the account search.
            If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Up OrElse ReferenceEquals(e.Button, AssetTreeName.Properties.Buttons(2)) Then
                CreateAssetAccount()
            Else
                PickAccount(nameEdit)
            End If
        Else
            PickAccount(nameEdit)
        End If
    End Sub

    Private Sub AccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles AssetTreeName.KeyDown, AccumDepTreeName.KeyDown, DepExpenseTreeName.KeyDown, GainTreeName.KeyDown, LossTreeName.KeyDown, InventoryTreeName.KeyDown
        Dim nameEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
        ' The paired ID editor is resolved from the combo that raised the event.
        HandleAccountEditorKeyDown(AccountIdEditor(nameEdit), nameEdit, e)
    End Sub

    Private Sub AccountName_Click(sender As Object, e As EventArgs) Handles AssetTreeName.Click, AccumDepTreeName.Click, DepExpenseTreeName.Click, GainTreeName.Click, LossTreeName.Click, InventoryTreeName.Click
        Dim nameEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
        ' A plain click opens the search for every account combo except AssetTreeName. For that
        ' combo, the search is reached only through its buttons or keys.
        If nameEdit Is AssetTreeName Then Return
        PickAccount(nameEdit)
    End Sub

    ''' <summary>
    ''' Opens FrmSearchTree modally with ChildOnly off and the current TreeCost ID, then copies the
    ''' chosen TreeID and TreeName into the pair. A TreeID of 0 means nothing was chosen and leaves
    ''' the pair unchanged. A combo with no paired ID editor does nothing.
    ''' </summary>
    Private Sub PickAccount(ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit)
        Dim idEdit As DevExpress.XtraEditors.BaseEdit = AccountIdEditor(nameEdit)
        If idEdit Is Nothing Then Return

        Dim frm = New FrmSearchTree()
        frm.Text = "بحث الحسابات"
        frm.ChildOnly = False
        frm.SelectedTreeCostID = SelectedTreeCostId()
        frm.ShowDialog()
        frm.Dispose()
        If frm.TreeID = 0 Then Return

        If nameEdit Is AssetTreeName Then
            ' Picking the asset account here clears the flag, so a later asset-type pick will
            ' overwrite this choice with the type's default account when that default is nonzero.
            _assetTreePrefilledFromTree = False
        End If
        SetAccountEditor(idEdit, nameEdit, frm.TreeID, frm.TreeName)
    End Sub

    Private Sub CreateAssetAccount()
        ' The asset name is required because it becomes the new account's name, passed as
        ' TempTreeName below.
        If AssetName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجاء إدخال اسم الأصل أولاً", "بطاقة الأصول", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            AssetName.Focus()
            Return
        End If

        Dim pickerFrm = New FrmSearchTree()
        pickerFrm.Text = "اختيار الحساب الأب للأصل"
        ' Each row's parent column shows the parent's "TreeNum-TreeName". When there is no parent,
        ' the subquery returns NULL and ISNULL falls back to the row's own TreeName.
        Dim parentNameSql As String = "ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName"
        ' The IN subquery covers every TblTree row, so the picker lists all accounts.
        pickerFrm.SQLQuery = "SELECT *, " & parentNameSql & " FROM TblTree a WHERE TreeID IN (SELECT TreeID FROM TblTree) "
        pickerFrm.ChildOnly = False
        pickerFrm.ShowDialog()
        ' Cancelling the parent pick (TreeID 0) stops before any account card is created.
        If pickerFrm.TreeID = 0 Then Return

        ' The card is prefilled with the chosen parent, the asset name and a fixed type text,
        ' shown for creation, and disposed when the Using block ends.
        Using accountCard = SilaAccountScreens.CreateCard("")
            accountCard.TempParentTreeID = pickerFrm.TreeID
            accountCard.TempTreeName = AssetName.Text.Trim
            accountCard.TempTreeType = "ميزانية"
            SilaAccountScreens.ShowForCreation(accountCard, Me)
        End Using
    End Sub

    ''' <summary>
    ''' Matches each of the six account combos to its ID editor by reference. Any other control
    ''' yields Nothing, which PickAccount treats as a no-op.
    ''' </summary>
    Private Function AccountIdEditor(ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit) As DevExpress.XtraEditors.BaseEdit
        If nameEdit Is AssetTreeName Then Return AssetTreeID
        If nameEdit Is AccumDepTreeName Then Return AccumDepTreeID
        If nameEdit Is DepExpenseTreeName Then Return DepExpenseTreeID
        If nameEdit Is GainTreeName Then Return GainTreeID
        If nameEdit Is LossTreeName Then Return LossTreeID
        If nameEdit Is InventoryTreeName Then Return InventoryTreeID
        Return Nothing
    End Function

    Private Function SelectedTreeCostId() As Long
        Return FendaTraedAssetUiSupport.LongValue(TreeCostID)
    End Function

    ''' <summary>
    ''' An ID of 0 clears the name instead of showing treeName. For example, treeId 0 with treeName
    ''' "x" gives ID 0 and name "". Either editor may be Nothing and is then skipped.
    ''' </summary>
    Private Sub SetAccountEditor(ByVal idEdit As DevExpress.XtraEditors.BaseEdit, ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit, ByVal treeId As Long, ByVal treeName As String)
        If idEdit IsNot Nothing Then idEdit.EditValue = treeId
        If nameEdit IsNot Nothing Then
            If treeId = 0 Then
                nameEdit.Text = ""
            Else
                nameEdit.Text = treeName
            End If
        End If
    End Sub

    Private Sub ClearAccountEditor(ByVal idEdit As DevExpress.XtraEditors.BaseEdit, ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit)
        ' The ID is reset to 0 rather than Nothing, matching what SetAccountEditor writes when
        ' there is no account.
        If idEdit IsNot Nothing Then idEdit.EditValue = 0
        If nameEdit IsNot Nothing Then nameEdit.Text = ""
    End Sub

    Private Sub HandleAccountEditorKeyDown(ByVal idEdit As DevExpress.XtraEditors.BaseEdit, ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit, ByVal e As KeyEventArgs)
        If nameEdit Is Nothing OrElse e Is Nothing Then Return

        ' Enter on an empty combo, or Up or Down at any time, opens the search. Setting e.Handled
        ' stops the editor from also acting on the key.
        If (e.KeyCode = Keys.Enter AndAlso nameEdit.Text.Trim = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            PickAccount(nameEdit)
            e.Handled = True
        ElseIf (e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete) AndAlso nameEdit.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ' Clearing the asset account also resets the flag, so a later type pick may refill it.
            If idEdit Is AssetTreeID Then _assetTreePrefilledFromTree = False
            ClearAccountEditor(idEdit, nameEdit)
            e.Handled = True
        End If
    End Sub

    Private Sub LookupName_ButtonClick(sender As Object, e As Controls.ButtonPressedEventArgs) Handles FixedAssetTypeName.ButtonClick, ParentAssetName.ButtonClick, TreeCostName.ButtonClick, StoreName.ButtonClick, UnitName.ButtonClick
        ' Mirrors the account combos: the delete button becomes a synthetic Delete key, and any
        ' other button opens the lookup search for the sender.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            LookupName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            PickLookup(CType(sender, DevExpress.XtraEditors.ComboBoxEdit))
        End If
    End Sub

    Private Sub LookupName_KeyDown(sender As Object, e As KeyEventArgs) Handles FixedAssetTypeName.KeyDown, ParentAssetName.KeyDown, TreeCostName.KeyDown, StoreName.KeyDown, UnitName.KeyDown
        Dim nameEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
        ' Decided before the shared handler runs: Backspace or Delete on the item combo.
        Dim clearDependentLookups As Boolean = (nameEdit Is ItemName AndAlso (e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete))
        ' The shared handler gets the paired ID editor and a callback into PickLookup, so
        ' key-triggered searches use the same selection logic as button clicks.
        FendaTraedAssetUiSupport.HandleLookupEditorKeyDown(LookupIdEditor(nameEdit), nameEdit, e, Sub() PickLookup(nameEdit))
        ' The dependent unit pair is cleared only if the handler marked the key as handled.
        If clearDependentLookups AndAlso e.Handled Then
            FendaTraedAssetUiSupport.ClearLookupEditor(UnitID, UnitName)
        End If
    End Sub

    Private Sub LookupName_Click(sender As Object, e As EventArgs) Handles FixedAssetTypeName.Click, ParentAssetName.Click, TreeCostName.Click, StoreName.Click, UnitName.Click
        Dim nameEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
        FendaTraedAssetUiSupport.HandleLookupEditorClick(nameEdit, Sub() PickLookup(nameEdit))
    End Sub

    ''' <summary>
    ''' Matches each lookup combo to its ID editor by reference. Any other control yields Nothing.
    ''' </summary>
    Private Function LookupIdEditor(ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit) As DevExpress.XtraEditors.BaseEdit
        If nameEdit Is FixedAssetTypeName Then Return FixedAssetTypeID
        If nameEdit Is ParentAssetName Then Return ParentAssetID
        If nameEdit Is TreeCostName Then Return TreeCostID
        If nameEdit Is StoreName Then Return StoreID
        If nameEdit Is ItemName Then Return ItemID
        If nameEdit Is UnitName Then Return UnitID
        Return Nothing
    End Function

    ''' <summary>
    ''' Each combo dispatches to the matching selector with its SQL, lookup kind and dialog title.
    ''' The item selector also receives the store and unit pairs and the FixedAssetID, ParentAssetID
    ''' and FixedAssetTypeID editors. The unit search is scoped by the current item ID.
    ''' </summary>
    Private Sub PickLookup(ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit)
        If nameEdit Is FixedAssetTypeName Then
            FendaTraedAssetUiSupport.SelectLookupNameInto(FixedAssetTypeID, FixedAssetTypeName, FendaTraedAssetUiSupport.AssetTypeLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.AssetType, "بحث أنواع الأصول")
            ' Runs after every type pick, including a cancelled one. LoadTypeDefaults returns at
            ' once if the type ID is still 0.
            LoadTypeDefaults()
        ElseIf nameEdit Is ParentAssetName Then
            FendaTraedAssetUiSupport.SelectLookupNameInto(ParentAssetID, ParentAssetName, FendaTraedAssetUiSupport.AssetLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Asset, "بحث الأصول")
        ElseIf nameEdit Is TreeCostName Then
            FendaTraedAssetUiSupport.SelectTreeCostInto(TreeCostID, TreeCostName)
        ElseIf nameEdit Is StoreName Then
            FendaTraedAssetUiSupport.SelectLookupNameInto(StoreID, StoreName, FendaTraedAssetUiSupport.StoreLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Store, "بحث المخازن")
        ElseIf nameEdit Is ItemName Then
            FendaTraedAssetUiSupport.SelectItemInto(ItemID, ItemName, StoreID, StoreName, UnitID, UnitName, New Windows.Forms.Control() {FixedAssetID, ParentAssetID, FixedAssetTypeID})
        ElseIf nameEdit Is UnitName Then
            FendaTraedAssetUiSupport.SelectUnitInto(UnitID, UnitName, FendaTraedAssetUiSupport.LongValue(ItemID))
        End If
    End Sub

    ''' <summary>
    ''' Reads the type row with six account display names and copies only nonzero account IDs. For
    ''' example, a type with AccumDepTreeID 0 leaves the current accumulated-depreciation account in
    ''' place. Useful life and salvage value are always overwritten once the row is found.
    ''' </summary>
    Private Sub LoadTypeDefaults()
        Dim typeID As Long = FendaTraedAssetUiSupport.LongValue(FixedAssetTypeID)
        If typeID = 0 Then Return
        ' Each subquery formats one account as TreeNum converted to nvarchar, a hyphen, then
        ' TreeName. TOP(1) keeps the result scalar, and a missing account gives NULL, which
        ' Convert.ToString turns into "".
        Dim treeNames As String = String.Join(", ", New String() {
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.AssetTreeID) AS AssetTreeName",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.AccumDepTreeID) AS AccumDepTreeName",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.DepExpenseTreeID) AS DepExpenseTreeName",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.GainTreeID) AS GainTreeName",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.LossTreeID) AS LossTreeName",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.InventoryTreeID) AS InventoryTreeName"})
        ' ISNULL(fat.Del,0)<>1 treats a null Del as not deleted, so only rows flagged with exactly
        ' 1 are excluded.
        Dim sql As String = "SELECT fat.*, " & treeNames & " FROM TblFixedAssetType fat WHERE fat.FixedAssetTypeID=" & typeID & " AND ISNULL(fat.Del,0)<>1"
        Dim dt As DataTable = TelvaBexModule.OBJ.GetDataTable(sql)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
        Dim r As DataRow = dt.Rows(0)
        ' Only default asset tree when not prefilled from a tree account search.
        If Not _assetTreePrefilledFromTree Then
            SetAccountEditorIfPresent(AssetTreeID, AssetTreeName, FendaTraedAssetService.ToLong(r("AssetTreeID")), Convert.ToString(r("AssetTreeName")))
        End If
        SetAccountEditorIfPresent(AccumDepTreeID, AccumDepTreeName, FendaTraedAssetService.ToLong(r("AccumDepTreeID")), Convert.ToString(r("AccumDepTreeName")))
        SetAccountEditorIfPresent(DepExpenseTreeID, DepExpenseTreeName, FendaTraedAssetService.ToLong(r("DepExpenseTreeID")), Convert.ToString(r("DepExpenseTreeName")))
        SetAccountEditorIfPresent(GainTreeID, GainTreeName, FendaTraedAssetService.ToLong(r("GainTreeID")), Convert.ToString(r("GainTreeName")))
        SetAccountEditorIfPresent(LossTreeID, LossTreeName, FendaTraedAssetService.ToLong(r("LossTreeID")), Convert.ToString(r("LossTreeName")))
        SetAccountEditorIfPresent(InventoryTreeID, InventoryTreeName, FendaTraedAssetService.ToLong(r("InventoryTreeID")), Convert.ToString(r("InventoryTreeName")))
        ' These defaults replace whatever the user has already typed for useful life and salvage
        ' value.
        UsefulLifeMonths.Text = FendaTraedAssetService.ToInt(r("DefaultUsefulLifeMonths")).ToString
        SalvageValue.EditValue = FendaTraedAssetService.ToDecimalSafe(r("DefaultSalvageValue"))
    End Sub

    Private Sub SetAccountEditorIfPresent(ByVal idEdit As DevExpress.XtraEditors.BaseEdit, ByVal nameEdit As DevExpress.XtraEditors.ComboBoxEdit, ByVal treeId As Long, ByVal treeName As String)
        ' An ID of 0 is skipped, so a type without a default account never blanks an existing
        ' choice. SetAccountEditor, by contrast, clears the pair on 0.
        If treeId = 0 Then Return
        SetAccountEditor(idEdit, nameEdit, treeId, treeName)
    End Sub

    Private Sub IntegerText_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles UsefulLifeMonths.KeyPress
        ' Keystroke filtering for UsefulLifeMonths is delegated to AllowDicemal with a third
        ' argument of 0.
        TelvaBexModule.OBJ.AllowDicemal(sender, e, 0)
    End Sub

End Class
