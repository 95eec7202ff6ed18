' This form moves stock between inventory and fixed assets in two directions: converting an
' inventory item into a new asset, and transferring an existing asset back into inventory. Both
' are posted through FendaTraedAssetInventoryBridgeService, and the user sees the QaidID of the
' result. On load it wires the item pickers, checks access and the asset schema, resets every
' input and fills the grid with past inventory-related movements. Name combo boxes are paired with
' ID editors; mapping functions find the ID editor for a name editor, and pickers, clears and
' deletes always update the pair together. Double-clicking a grid row copies its values into the
' input group that matches its movement type.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid

Partial Public Class FrmFixedAssetInventoryTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The two item name editors get their open and clear actions through
    ''' VelratoItemPickerEditorSupport rather than through the Handles-based ButtonClick and Click
    ''' routing used for the other lookups. The second action resets the ID editor and the name
    ''' editor together.
    ''' </summary>
    Private Sub EnsureItemPickerEditors()
        VelratoItemPickerEditorSupport.Attach(ItemName,
            Sub() PickLookup(ItemName),
            Sub() FendaTraedAssetUiSupport.ClearLookupEditor(ItemID, ItemName))
        VelratoItemPickerEditorSupport.Attach(AssetToInventoryItemName,
            Sub() PickLookup(AssetToInventoryItemName),
            Sub() FendaTraedAssetUiSupport.ClearLookupEditor(AssetToInventoryItemID, AssetToInventoryItemName))
    End Sub

    ''' <summary>
    ''' Only Enter and Up/Down without Alt are forwarded to the shared lookup key handler, so
    ''' Alt+Up/Down and all other keys keep the editor's default behaviour. Disabled or read-only
    ''' editors and keys already handled elsewhere are ignored.
    ''' </summary>
    Private Sub ItemPickerLegacyNavigation(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ItemName.KeyDown, AssetToInventoryItemName.KeyDown
        Dim editor As BaseEdit = TryCast(sender, BaseEdit)
        If editor Is Nothing Then Exit Sub
        If Not editor.Enabled OrElse editor.Properties.ReadOnly OrElse e.Handled Then Exit Sub

        If e.KeyCode = Keys.Enter OrElse ((e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso Not e.Alt) Then
            LookupName_KeyDown(sender, e)
        End If
    End Sub

    Private Sub FrmFixedAssetInventoryTransfer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Pickers are attached first, before any early exit below.
        EnsureItemPickerEditors()
        ' A failed access check stops the load before any input is reset or any query runs.
        If Not FendaTraedAssetUiSupport.CheckFixedAssetFormAccess(Me, PermissionName, True) Then Exit Sub

        ' If the schema is not ready, the form closes instead of running the grid query against
        ' the movement tables.
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then
            Me.Close()
            Exit Sub
        End If

        ' Resetting before LoadData means the form always opens with default values rather than
        ' designer values.
        ClearInputs()
        LoadData()
    End Sub

    ''' <summary>
    ''' Both input groups are reset here. Quantities default to 1 and dates to today, so a transfer
    ''' posted without edits uses one unit and today's date.
    ''' </summary>
    Private Sub ClearInputs()
        AssetName.Text = ""
        FendaTraedAssetUiSupport.ClearLookupEditor(FixedAssetTypeID, FixedAssetTypeName)
        FendaTraedAssetUiSupport.ClearLookupEditor(ItemID, ItemName)
        FendaTraedAssetUiSupport.ClearLookupEditor(StoreID, StoreName)
        Quantity.Value = 1
        UnitCost.Value = 0
        ConvertDate.EditValue = DateTime.Today
        StartActive.IsOn = True
        ' UsefulLifeMonths is a text editor and is later read through IntValue, so it is reset to
        ' the text "0" rather than to a number.
        UsefulLifeMonths.Text = "0"
        SalvageValue.Value = 0

        ClearAccountEditors()

        FendaTraedAssetUiSupport.ClearLookupEditor(AssetToInventoryID, AssetToInventoryName)
        FendaTraedAssetUiSupport.ClearLookupEditor(AssetToInventoryItemID, AssetToInventoryItemName)
        FendaTraedAssetUiSupport.ClearLookupEditor(AssetToInventoryStoreID, AssetToInventoryStoreName)
        AssetToInventoryQty.Value = 1
        AssetToInventoryDate.EditValue = DateTime.Today
        TransferNote.Text = ""
    End Sub

    ''' <summary>
    ''' Each of the six account pairs is reset to ID 0 and empty text; ID 0 is how SetAccountEditor
    ''' and PickAccount represent "no account".
    ''' </summary>
    Private Sub ClearAccountEditors()
        ClearAccountEditor(AssetTreeID, AssetTreeName)
        ClearAccountEditor(AccumDepTreeID, AccumDepTreeName)
        ClearAccountEditor(DepExpenseTreeID, DepExpenseTreeName)
        ClearAccountEditor(GainTreeID, GainTreeName)
        ClearAccountEditor(LossTreeID, LossTreeName)
        ClearAccountEditor(InventoryTreeID, InventoryTreeName)
    End Sub

    ''' <summary>
    ''' The query lists movements of the three inventory-related types. A NULL Del counts as not
    ''' deleted, so only rows with Del = 1 are excluded. The asset display name uses AssetCode when
    ''' it is non-empty, otherwise FixedAssetID as text, followed by "-" and AssetName; for example,
    ''' an empty code, ID 42 and name "Printer" give "42-Printer". LEFT JOINs keep movements whose
    ''' store, item, unit or sheet row is missing, with NULL in those columns and an empty
    ''' QaidSheetName. The newest MovementID comes first.
    ''' </summary>
    Private Sub LoadData()
        Dim sql As String = "" &
            "SELECT m.MovementID, m.MovementDate, m.MovementType, " &
            "ISNULL(NULLIF(a.AssetCode,N''),CONVERT(nvarchar,a.FixedAssetID)) + N'-' + a.AssetName AS FixedAssetName, " &
            "m.FixedAssetID, m.StoreID, st.StoreName, m.ItemID, it.ItemName, m.UnitID, un.UnitName, m.Quantity, " &
            "m.CostAmount, m.BookValueAmount, m.QaidID, m.QaidDocumentType, m.QaidDocumentID, ISNULL(s.SheetName,N'') AS QaidSheetName, m.MovementNote " &
            "FROM TblFixedAssetMovement m " &
            "LEFT JOIN TblFixedAsset a ON m.FixedAssetID=a.FixedAssetID " &
            "LEFT JOIN TblSheet s ON s.SheetID=m.QaidDocumentType " &
            "LEFT JOIN TblStore st ON m.StoreID=st.StoreID " &
            "LEFT JOIN TblItem it ON m.ItemID=it.ItemID " &
            "LEFT JOIN TblUnity un ON m.UnitID=un.UnitID " &
            "WHERE ISNULL(m.Del,0)<>1 AND m.MovementType IN (N'AcquireFromInventory',N'TransferToInventory',N'InventorySaleLink') " &
            "ORDER BY m.MovementID DESC"
        ' BindGrid replaces the grid's data with the fresh query result each time this runs.
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, OBJ.GetDataTable(sql))
    End Sub

    ''' <summary>
    ''' Every value of the convert group is sent, together with the six account IDs and the
    ''' TransferNote shared by both directions; checking the values is left to the service. On
    ''' failure the inputs are kept so the user can correct them. On success the grid reloads, but
    ''' the inputs are not cleared, so a second click posts a second conversion.
    ''' </summary>
    Private Sub BtnConvertToAsset_Click(sender As Object, e As EventArgs) Handles BtnConvertToAsset.Click
        Dim result As FendaTraedAssetPostResult = FendaTraedAssetInventoryBridgeService.ConvertInventoryItemToAsset(
            AssetName.Text,
            FendaTraedAssetUiSupport.LongValue(FixedAssetTypeID),
            FendaTraedAssetUiSupport.LongValue(ItemID),
            FendaTraedAssetUiSupport.LongValue(StoreID),
            FendaTraedAssetUiSupport.DecValue(Quantity),
            FendaTraedAssetUiSupport.DecValue(UnitCost),
            FendaTraedAssetUiSupport.DateValue(ConvertDate, DateTime.Today),
            CBool(StartActive.IsOn),
            FendaTraedAssetUiSupport.LongValue(AssetTreeID),
            FendaTraedAssetUiSupport.LongValue(AccumDepTreeID),
            FendaTraedAssetUiSupport.LongValue(DepExpenseTreeID),
            FendaTraedAssetUiSupport.LongValue(GainTreeID),
            FendaTraedAssetUiSupport.LongValue(LossTreeID),
            FendaTraedAssetUiSupport.LongValue(InventoryTreeID),
            FendaTraedAssetUiSupport.IntValue(UsefulLifeMonths),
            FendaTraedAssetUiSupport.DecValue(SalvageValue),
            TransferNote.Text)
        If Not result.Success Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", result.ErrorMessage, "FrmFixedAssetInventoryTransfer.BtnConvertToAsset_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        XtraMessageBox.Show("تم التحويل بقيد رقم: " & result.QaidID, "تحويل المخزون إلى أصل", MessageBoxButtons.OK, MessageBoxIcon.Information)
        LoadData()
    End Sub

    Private Sub BtnAssetToInventory_Click(sender As Object, e As EventArgs) Handles BtnAssetToInventory.Click
        ' Only the asset-to-inventory group and the shared note are sent; the account editors play
        ' no part in this direction.
        Dim result As FendaTraedAssetPostResult = FendaTraedAssetInventoryBridgeService.TransferAssetToInventory(
            FendaTraedAssetUiSupport.LongValue(AssetToInventoryID),
            FendaTraedAssetUiSupport.LongValue(AssetToInventoryItemID),
            FendaTraedAssetUiSupport.LongValue(AssetToInventoryStoreID),
            FendaTraedAssetUiSupport.DecValue(AssetToInventoryQty),
            FendaTraedAssetUiSupport.DateValue(AssetToInventoryDate, DateTime.Today),
            TransferNote.Text)
        If Not result.Success Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", result.ErrorMessage, "FrmFixedAssetInventoryTransfer.BtnAssetToInventory_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        XtraMessageBox.Show("تم التحويل بقيد رقم: " & result.QaidID, "تحويل أصل إلى مخزون", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The grid is refreshed so the new movement appears at the top, since rows are ordered by
        ' descending MovementID.
        LoadData()
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' The form's own Text is passed along with the grid.
        FendaTraedAssetUiSupport.PrintGrid(GridControl1, Text)
    End Sub

    Private Sub AccountName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles AssetTreeName.ButtonClick, AccumDepTreeName.ButtonClick, DepExpenseTreeName.ButtonClick, GainTreeName.ButtonClick, LossTreeName.ButtonClick, InventoryTreeName.ButtonClick
        ' The delete button is routed through AccountName_KeyDown with a synthetic Delete key, so
        ' clicking it clears under the same rules as pressing the key.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            AccountName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Any other button opens the account search.
        PickAccount(CType(sender, ComboBoxEdit))
    End Sub

    Private Sub AccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles AssetTreeName.KeyDown, AccumDepTreeName.KeyDown, DepExpenseTreeName.KeyDown, GainTreeName.KeyDown, LossTreeName.KeyDown, InventoryTreeName.KeyDown
        Dim cbo As ComboBoxEdit = CType(sender, ComboBoxEdit)
        ' The ID editor is looked up from the name editor, so one handler serves all six account
        ' pairs.
        HandleAccountEditorKeyDown(AccountIdEditor(cbo), cbo, e)
    End Sub

    Private Sub AccountName_Click(sender As Object, e As EventArgs) Handles AssetTreeName.Click, AccumDepTreeName.Click, DepExpenseTreeName.Click, GainTreeName.Click, LossTreeName.Click, InventoryTreeName.Click
        PickAccount(CType(sender, ComboBoxEdit))
    End Sub

    ''' <summary>
    ''' The search opens only when the name editor maps to an ID editor. A returned TreeID of 0
    ''' leaves the current selection untouched. ChildOnly is set to False before the dialog is
    ''' shown.
    ''' </summary>
    Private Sub PickAccount(ByVal nameEdit As ComboBoxEdit)
        Dim idEditor As BaseEdit = AccountIdEditor(nameEdit)
        If idEditor IsNot Nothing Then
            Using frm As New FrmSearchTree()
                frm.Text = "بحث الحسابات"
                frm.ChildOnly = False
                frm.ShowDialog()
                If frm.TreeID <> 0 Then SetAccountEditor(idEditor, nameEdit, frm.TreeID, frm.TreeName)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for an editor outside the six account pairs. PickAccount then does nothing,
    ''' and a clear resets only the text.
    ''' </summary>
    Private Function AccountIdEditor(ByVal nameEdit As ComboBoxEdit) As BaseEdit
        If nameEdit Is AssetTreeName Then Return AssetTreeID
        If nameEdit Is AccumDepTreeName Then Return AccumDepTreeID
        If nameEdit Is DepExpenseTreeName Then Return DepExpenseTreeID
        If nameEdit Is GainTreeName Then Return GainTreeID
        If nameEdit Is LossTreeName Then Return LossTreeID
        If nameEdit Is InventoryTreeName Then Return InventoryTreeID
        Return Nothing
    End Function

    ''' <summary>
    ''' A treeId of 0 empties the text even when a name is supplied, which keeps ID and text
    ''' consistent.
    ''' </summary>
    Private Sub SetAccountEditor(ByVal idEdit As BaseEdit, ByVal nameEdit As ComboBoxEdit, ByVal treeId As Long, ByVal treeName As String)
        If idEdit IsNot Nothing Then idEdit.EditValue = treeId
        If nameEdit IsNot Nothing Then
            If treeId = 0 Then
                nameEdit.Text = ""
            Else
                nameEdit.Text = treeName
            End If
        End If
    End Sub

    Private Sub SetAccountEditorIfPresent(ByVal idEdit As BaseEdit, ByVal nameEdit As ComboBoxEdit, ByVal treeId As Long, ByVal treeName As String)
        ' A zero ID is ignored here, so an existing selection is never replaced by an empty value.
        If treeId = 0 Then Exit Sub
        SetAccountEditor(idEdit, nameEdit, treeId, treeName)
    End Sub

    Private Sub ClearAccountEditor(ByVal idEdit As BaseEdit, ByVal nameEdit As ComboBoxEdit)
        If idEdit IsNot Nothing Then idEdit.EditValue = 0
        If nameEdit IsNot Nothing Then nameEdit.Text = ""
    End Sub

    ''' <summary>
    ''' Enter opens the search only when the text is blank, while Up and Down always open it.
    ''' Backspace and Delete clear both editors only when the combo's text edit style is not
    ''' Standard; in Standard style the key edits the text as usual.
    ''' </summary>
    Private Sub HandleAccountEditorKeyDown(ByVal idEdit As BaseEdit, ByVal nameEdit As ComboBoxEdit, ByVal e As KeyEventArgs)
        If nameEdit Is Nothing OrElse e Is Nothing Then Exit Sub

        If (e.KeyCode = Keys.Enter AndAlso nameEdit.Text.Trim() = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            PickAccount(nameEdit)
            e.Handled = True
            Exit Sub
        End If

        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            If nameEdit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            ClearAccountEditor(idEdit, nameEdit)
            e.Handled = True
        End If
    End Sub

    Private Sub LoadFocusedRowIntoInputs()
        ' A negative handle means no data row has focus, so nothing is copied.
        If GridView1.FocusedRowHandle < 0 Then Exit Sub
        Dim movementType As String = FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementType")
        Dim assetId As Long = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetID"))
        Dim focusedAssetName As String = FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetName")
        ' Only AcquireFromInventory rows fill the convert group, and the asset type and accounts
        ' are not restored from the row. Every other type, TransferToInventory or
        ' InventorySaleLink, fills the asset-to-inventory group.
        If movementType = "AcquireFromInventory" Then
            AssetName.Text = focusedAssetName
            FendaTraedAssetUiSupport.SetLookupEditor(ItemID, ItemName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "ItemID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "ItemName"))
            FendaTraedAssetUiSupport.SetLookupEditor(StoreID, StoreName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "StoreID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "StoreName"))
            Quantity.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "Quantity"))
            UnitCost.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "CostAmount"))
            ConvertDate.EditValue = FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementDate")
        Else
            FendaTraedAssetUiSupport.SetLookupEditor(AssetToInventoryID, AssetToInventoryName, assetId, focusedAssetName)
            FendaTraedAssetUiSupport.SetLookupEditor(AssetToInventoryItemID, AssetToInventoryItemName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "ItemID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "ItemName"))
            FendaTraedAssetUiSupport.SetLookupEditor(AssetToInventoryStoreID, AssetToInventoryStoreName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "StoreID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "StoreName"))
            AssetToInventoryQty.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "Quantity"))
            AssetToInventoryDate.EditValue = FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementDate")
        End If
        ' The note is copied whichever group was filled.
        TransferNote.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementNote")
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Double-clicks that do not land on a grid row are ignored.
        If Not FendaTraedAssetUiSupport.IsGridRowDoubleClick(sender, e) Then Exit Sub
        LoadFocusedRowIntoInputs()
    End Sub

    ''' <summary>
    ''' The item editors are absent here because their buttons are wired in EnsureItemPickerEditors.
    ''' </summary>
    Private Sub LookupName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles FixedAssetTypeName.ButtonClick, StoreName.ButtonClick, AssetToInventoryName.ButtonClick, AssetToInventoryStoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            LookupName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        PickLookup(CType(sender, ComboBoxEdit))
    End Sub

    Private Sub LookupName_KeyDown(sender As Object, e As KeyEventArgs) Handles FixedAssetTypeName.KeyDown, StoreName.KeyDown, AssetToInventoryName.KeyDown, AssetToInventoryStoreName.KeyDown
        Dim nameEdit As ComboBoxEdit = CType(sender, ComboBoxEdit)
        ' The picker is passed as a callback, so the shared key handler decides when to open it.
        FendaTraedAssetUiSupport.HandleLookupEditorKeyDown(LookupIdEditor(nameEdit), nameEdit, e, Sub() PickLookup(nameEdit))
    End Sub

    Private Sub LookupName_Click(sender As Object, e As EventArgs) Handles FixedAssetTypeName.Click, StoreName.Click, AssetToInventoryName.Click, AssetToInventoryStoreName.Click
        Dim nameEdit As ComboBoxEdit = CType(sender, ComboBoxEdit)
        FendaTraedAssetUiSupport.HandleLookupEditorClick(nameEdit, Sub() PickLookup(nameEdit))
    End Sub

    ''' <summary>
    ''' Unlike the Handles lists, this includes the item editors, because ItemPickerLegacyNavigation
    ''' forwards their keys to LookupName_KeyDown.
    ''' </summary>
    Private Function LookupIdEditor(ByVal nameEdit As ComboBoxEdit) As BaseEdit
        If nameEdit Is FixedAssetTypeName Then Return FixedAssetTypeID
        If nameEdit Is ItemName Then Return ItemID
        If nameEdit Is StoreName Then Return StoreID
        If nameEdit Is AssetToInventoryName Then Return AssetToInventoryID
        If nameEdit Is AssetToInventoryItemName Then Return AssetToInventoryItemID
        If nameEdit Is AssetToInventoryStoreName Then Return AssetToInventoryStoreID
        Return Nothing
    End Function

    Private Sub PickLookup(ByVal nameEdit As ComboBoxEdit)
        If nameEdit Is FixedAssetTypeName Then
            FendaTraedAssetUiSupport.SelectLookupNameInto(FixedAssetTypeID, FixedAssetTypeName, FendaTraedAssetUiSupport.AssetTypeLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.AssetType, "بحث أنواع الأصول")
            ' LoadTypeDefaults runs after every asset type search, whatever the search returned.
            LoadTypeDefaults()
        ElseIf nameEdit Is ItemName Then
            ' The item picker fills the item pair and the store pair of the same group in one
            ' step.
            FendaTraedAssetUiSupport.SelectItemInto(ItemID, ItemName, StoreID, StoreName, Nothing, Nothing, {AssetName, FixedAssetTypeID})
        ElseIf nameEdit Is StoreName Then
            FendaTraedAssetUiSupport.SelectLookupNameInto(StoreID, StoreName, FendaTraedAssetUiSupport.StoreLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Store, "بحث المخازن")
        ElseIf nameEdit Is AssetToInventoryName Then
            FendaTraedAssetUiSupport.SelectLookupNameInto(AssetToInventoryID, AssetToInventoryName, FendaTraedAssetUiSupport.AssetLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Asset, "بحث الأصول")
        ElseIf nameEdit Is AssetToInventoryItemName Then
            FendaTraedAssetUiSupport.SelectItemInto(AssetToInventoryItemID, AssetToInventoryItemName, AssetToInventoryStoreID, AssetToInventoryStoreName, Nothing, Nothing, {AssetToInventoryID})
        ElseIf nameEdit Is AssetToInventoryStoreName Then
            FendaTraedAssetUiSupport.SelectLookupNameInto(AssetToInventoryStoreID, AssetToInventoryStoreName, FendaTraedAssetUiSupport.StoreLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Store, "بحث المخازن")
        End If
    End Sub

End Class
