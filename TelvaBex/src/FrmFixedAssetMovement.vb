' Lists fixed-asset movements in a grid and lets the user enter, save, delete and reopen them.
' Load checks access and the schema, then applies security, fills the movement types, clears the
' inputs, loads the grid and applies any asset filter requested earlier. Double-clicking a grid
' row copies it into the editors, or opens the linked journal when the QaidID cell is clicked.
' Save passes the editor values to FendaTraedAssetService.AddMovement. _assetFilterID narrows
' every grid query, and _loadedMovementId ties the classification editor to the movement on
' screen.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base

Public Class FrmFixedAssetMovement
    ''' <summary>
    ''' Permission key checked in Load before anything else runs.
    ''' </summary>
    Private Const PermissionName As String = "BarFixedAssetMovement"
    ''' <summary>
    ''' Asset to restrict the grid to; 0 means no filter. OpenAssetMovements can set it before the
    ''' form is shown, and Load then applies it.
    ''' </summary>
    Private _assetFilterID As Long
    ''' <summary>
    ''' Movement whose classification is shown, or 0 for a new entry. It is written only by
    ''' ShowClassification and read lazily by the classification binding's lambdas, so the binding
    ''' always sees the current value.
    ''' </summary>
    Private _loadedMovementId As Long
    ''' <summary>
    ''' ItemName gets the shared item-picker behaviour here. Its clear callback also clears the
    ''' unit, because the unit choice depends on the item.
    ''' </summary>
    Private Sub EnsureItemPickerEditors()
        VelratoItemPickerEditorSupport.Attach(ItemName,
                                           Sub() PickLookup(ItemName),
                                           Sub()
                                               FendaTraedAssetUiSupport.ClearLookupEditor(ItemID, ItemName)
                                               FendaTraedAssetUiSupport.ClearLookupEditor(UnitID, UnitName)
                                           End Sub)
    End Sub
    ''' <summary>
    ''' ItemName is not in LookupName_KeyDown's Handles list, so Enter and Up/Down without Alt are
    ''' forwarded to it from here. Disabled or read-only editors and already handled keys are left
    ''' alone.
    ''' </summary>
    Private Sub ItemPickerLegacyNavigation(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        Dim edit = TryCast(sender, BaseEdit)
        If edit Is Nothing OrElse Not edit.Enabled OrElse edit.Properties.ReadOnly OrElse e.Handled Then Exit Sub
        If e.KeyCode = Keys.Enter OrElse ((e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso Not e.Alt) Then LookupName_KeyDown(sender, e)
    End Sub

    Private Sub FrmFixedAssetMovement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EnsureItemPickerEditors()
        ' The picker is attached before the access check. A failed schema check closes the form,
        ' while a failed access check only stops the rest of Load.
        If Not FendaTraedAssetUiSupport.CheckFixedAssetFormAccess(Me, PermissionName, True) Then Exit Sub
        ' التأكد من نجاح إنشاء المخطط
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then
            Close()
            Exit Sub
        End If

        ' ClearInputs runs before LoadData so the editors start empty. ApplyPendingAssetFilter
        ' runs last, so a filter set earlier fills the asset editor and reloads the grid.
        ApplySecurity()
        FillMovementTypes()
        ClearInputs()
        LoadData()
        ApplyPendingAssetFilter()
        ' The identity is rebuilt from _loadedMovementId on each call. The refresh callback
        ' re-reads the stored level through ShowClassification for the same movement.
        VelratoDocumentClassificationBinding.Attach(Me,
                                                 ClassificationEditor,
                                                 Function() New VelratoDocumentClassificationIdentity("assetmovement", _loadedMovementId, 0),
                                                 Function() "",
                                                 Sub(stored As SilaDocumentClassificationLevel) ShowClassification(_loadedMovementId),
                                                 New Control() {ClassificationWatch, MovementNote, QaidID, FatoraID, DocumentType, ClassificationEditor.DocumentClassification})
    End Sub

    ''' <summary>
    ''' The id is written with the invariant culture, so 1234 becomes "movement:1234" with no group
    ''' separators. The stored level is read only for a positive id; 0 shows Normal.
    ''' </summary>
    Private Sub ShowClassification(movementId As Long)
        _loadedMovementId = movementId
        ClassificationWatch.Text = "movement:" & movementId.ToString(Globalization.CultureInfo.InvariantCulture)
        ClassificationEditor.Level = If(movementId > 0, VelratoDocumentClassificationFamilies.ReadLevel("TblFixedAssetMovement", "MovementID", movementId), SilaDocumentClassificationLevel.Normal)
    End Sub

    ''' <summary>
    ''' Without the delete permission the button is both hidden and disabled. BtnDelete_Click checks
    ''' the permission again.
    ''' </summary>
    Private Sub ApplySecurity()
        Dim canDelete = FendaTraedAssetUiSupport.HasFixedAssetPermission("BarFixedAssetMovementDelete")
        BtnDelete.Visible = canDelete
        BtnDelete.Enabled = canDelete
    End Sub

    ''' <summary>
    ''' The combo is refilled from the support list and preselected to "Addition".
    ''' </summary>
    Private Sub FillMovementTypes()
        MovementType.Properties.Items.Clear()
        MovementType.Properties.Items.AddRange(FendaTraedAssetUiSupport.FixedAssetMovementItems())
        FendaTraedAssetUiSupport.SetComboValue(MovementType, "Addition")
    End Sub

    ''' <summary>
    ''' All resets happen inside the SaveStatus loading scope, which is closed before the form is
    ''' marked as a new entry. The document fields are set to the text "0" rather than left blank.
    ''' </summary>
    Private Sub ClearInputs()
        Using SaveStatus.BeginLoading()
            FendaTraedAssetUiSupport.ClearLookupEditor(FixedAssetID, FixedAssetName)
            MovementDate.EditValue = Date.Today
            CostAmount.Value = 0
            AccumDepRelease.Value = 0
            BookValueAmount.Value = 0
            ProceedsAmount.Value = 0
            Quantity.Value = 0
            QaidID.Text = "0"
            FatoraID.Text = "0"
            DocumentType.Text = "0"
            FendaTraedAssetUiSupport.ClearLookupEditor(StoreID, StoreName)
            FendaTraedAssetUiSupport.ClearLookupEditor(ItemID, ItemName)
            FendaTraedAssetUiSupport.ClearLookupEditor(UnitID, UnitName)
            FendaTraedAssetUiSupport.ClearLookupEditor(TreeCostID, TreeCostName)
            MovementNote.Text = ""
        End Using
        ShowClassification(0)
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' The filter is concatenated from a Long, so it can only add digits. For example,
    ''' _assetFilterID = 15 appends " AND m.FixedAssetID=15". Rows with Del = 1 are excluded, a NULL
    ''' Del counts as 0, and the newest MovementID comes first.
    ''' </summary>
    Private Sub LoadData()
        Dim assetFilter = If(_assetFilterID = 0, "", " AND m.FixedAssetID=" & _assetFilterID)
        ' The asset's code is used when it is not blank, otherwise its id as text, followed by "-"
        ' and the name. For example, an empty code, id 7 and name Truck give "7-Truck".
        ' QaidSheetName falls back to an empty string.
        Dim cols = String.Join(", ", {
            "m.MovementID",
            "ISNULL(NULLIF(a.AssetCode,N''),CONVERT(nvarchar,a.FixedAssetID)) + N'-' + a.AssetName AS FixedAssetName",
            "m.FixedAssetID",
            "m.MovementDate",
            "m.MovementType",
            "m.CostAmount",
            "m.AccumDepRelease",
            "m.BookValueAmount",
            "m.ProceedsAmount",
            "m.Quantity",
            "m.QaidID",
            "m.QaidDocumentType",
            "m.QaidDocumentID",
            "ISNULL(s.SheetName,N'') AS QaidSheetName",
            "m.FatoraID",
            "m.DocumentType",
            "m.StoreID",
            "st.StoreName",
            "m.ItemID",
            "it.ItemName",
            "m.UnitID",
            "un.UnitName",
            "m.TreeCostID",
            "tc.TreeCostName",
            "m.IsPosted",
            "m.IsApproved",
            "m.MovementNote"
        })
        ' LEFT JOINs keep a movement even when its asset, store, item, unit or cost centre row is
        ' missing; those names come back NULL. The sheet is matched on QaidDocumentType.
        Dim joins = String.Join(" ", {
            "FROM TblFixedAssetMovement m",
            "LEFT JOIN TblFixedAsset a ON m.FixedAssetID=a.FixedAssetID",
            "LEFT JOIN TblSheet s ON s.SheetID=m.QaidDocumentType",
            "LEFT JOIN TblStore st ON m.StoreID=st.StoreID",
            "LEFT JOIN TblItem it ON m.ItemID=it.ItemID",
            "LEFT JOIN TblUnity un ON m.UnitID=un.UnitID",
            "LEFT JOIN TblTreeCost tc ON m.TreeCostID=tc.TreeCostID"
        })
        Dim sql = "SELECT " & cols & " " & joins & " WHERE ISNULL(m.Del,0)<>1" & assetFilter & " ORDER BY m.MovementID DESC"
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, TelvaBexModule.OBJ.GetDataTable(sql))
    End Sub

    ''' <summary>
    ''' Public entry point for showing one asset's movements. Before the handle exists, only the id
    ''' is stored, and Load applies it later.
    ''' </summary>
    Public Sub OpenAssetMovements(assetId As Long)
        _assetFilterID = assetId
        If IsHandleCreated AndAlso Not IsDisposed Then ApplyPendingAssetFilter()
    End Sub

    Private Sub ApplyPendingAssetFilter()
        ' A zero filter means no asset was requested, so the editor and grid are left as they are.
        If _assetFilterID = 0 Then Exit Sub
        FendaTraedAssetUiSupport.SetLookupEditor(FixedAssetID, FixedAssetName, _assetFilterID,
                                                FendaTraedAssetUiSupport.LookupDisplay(FendaTraedAssetUiSupport.FixedAssetLookupKind.Asset, _assetFilterID, 0))
        LoadData()
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        LoadData()
    End Sub

    ''' <summary>
    ''' Fills the amounts from the asset's remaining figures. For example, CapitalizedCost 10000,
    ''' DisposedCost 2000 and AccumulatedDepreciation 3000 give cost 8000, release 3000 and book
    ''' value 5000. The asset's cost centre is copied into the cost centre editor.
    ''' </summary>
    Private Sub BtnCalcBook_Click(sender As Object, e As EventArgs) Handles BtnCalcBook.Click
        Dim asset = FendaTraedAssetService.GetAssetRow(FendaTraedAssetUiSupport.LongValue(FixedAssetID))
        ' Stops with a warning when GetAssetRow returns Nothing for the asset id in the editor.
        If asset Is Nothing Then
            XtraMessageBox.Show("الأصل غير موجود", "حركات الأصول", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim remainingCost As Decimal = FendaTraedAssetService.ToDecimalSafe(asset("CapitalizedCost")) - FendaTraedAssetService.ToDecimalSafe(asset("DisposedCost"))
        Dim remainingAccumulated As Decimal = FendaTraedAssetService.ToDecimalSafe(asset("AccumulatedDepreciation"))
        CostAmount.EditValue = remainingCost
        AccumDepRelease.EditValue = remainingAccumulated
        BookValueAmount.EditValue = remainingCost - remainingAccumulated
        Dim treeId = FendaTraedAssetService.ToLong(asset("TreeCostID"))
        FendaTraedAssetUiSupport.SetLookupEditor(TreeCostID, TreeCostName, treeId, FendaTraedAssetUiSupport.LookupDisplay(FendaTraedAssetUiSupport.FixedAssetLookupKind.TreeCost, treeId, 0))
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' The movement is flagged as Qaid-linked when either QaidID or FatoraID is nonzero.
        Dim isQaid As Boolean = FendaTraedAssetUiSupport.LongValue(QaidID) <> 0 OrElse FendaTraedAssetUiSupport.LongValue(FatoraID) <> 0
        ' The operation token from BeginOperation must be handed back to ReportSaved so the status
        ' matches this save.
        Dim operation = SaveStatus.BeginOperation()
        ' Arguments are positional and must follow AddMovement's order. Date.Today is the fallback
        ' date. The two fixed zeros are passed unchanged. The classification level is sent as -1
        ' when labels are disabled.
        Dim err = FendaTraedAssetService.AddMovement(FendaTraedAssetUiSupport.LongValue(FixedAssetID), FendaTraedAssetUiSupport.ComboText(MovementType),
                                                    FendaTraedAssetUiSupport.DateValue(MovementDate, Date.Today), FendaTraedAssetUiSupport.DecValue(CostAmount),
                                                    FendaTraedAssetUiSupport.DecValue(AccumDepRelease), FendaTraedAssetUiSupport.DecValue(BookValueAmount),
                                                    FendaTraedAssetUiSupport.DecValue(ProceedsAmount), FendaTraedAssetUiSupport.DecValue(Quantity),
                                                    FendaTraedAssetUiSupport.LongValue(QaidID), FendaTraedAssetUiSupport.LongValue(FatoraID),
                                                    FendaTraedAssetUiSupport.LongValue(DocumentType),
                                                    FendaTraedAssetUiSupport.LongValue(StoreID), FendaTraedAssetUiSupport.LongValue(ItemID), FendaTraedAssetUiSupport.LongValue(UnitID), FendaTraedAssetUiSupport.LongValue(TreeCostID),
                                                    isQaid, MovementNote.Text, 0, 0, If(Not SilaDocumentClassification.LabelEnabled(), -1, CInt(ClassificationEditor.Level)))
        ' An empty or whitespace-only result means success, and only then is the grid reloaded.
        ' Unlike delete, the inputs are kept after a save.
        If err.Trim = "" Then
            SaveStatus.ReportSaved(operation, "تم الحفظ")
            LoadData()
        Else
            ' On any other result the error text is shown, with a message telling the user to
            ' re-read the record before retrying because the outcome is unconfirmed.
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", err, "FrmFixedAssetMovement.BtnSave_Click", Me, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Prints the grid with the form caption as its title.
        FendaTraedAssetUiSupport.PrintGrid(GridControl1, [Text])
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' The permission is rechecked here even though ApplySecurity hides the button.
        If Not FendaTraedAssetUiSupport.HasFixedAssetPermission("BarFixedAssetMovementDelete") Then
            XtraMessageBox.Show("عذراً... ليس لديك صلاحية حذف حركات الأصول", "حركات الأصول", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim movementId = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementID"))
        ' A zero id means no row is focused or the row has no MovementID.
        If movementId = 0 Then
            XtraMessageBox.Show("الرجاء اختيار حركة أصل من السجل أولاً.", "حذف حركة أصل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim reason As String = ""
        Dim attachedJournalId As Long = 0
        ' The service decides whether deletion is allowed and fills the reason shown to the user
        ' when it is not.
        If Not FendaTraedAssetService.CanDeleteMovement(movementId, reason, attachedJournalId) Then
            XtraMessageBox.Show(reason, "حذف حركة أصل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim assetName As String = Convert.ToString(FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetName"))
        Dim movementTypeLabel As String = FendaTraedAssetUiSupport.MovementDisplay(Convert.ToString(FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementType")))
        ' The asset name and readable movement type come from the focused row. Button2 makes No
        ' the default answer.
        Dim answer = XtraMessageBox.Show("هل تريد تأكيد حذف حركة الأصل؟" & vbCrLf &
                                         "الأصل: " & assetName & vbCrLf &
                                         "الحركة: " & movementTypeLabel,
                                         "تأكيد الحذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
        If answer = DialogResult.No Then Exit Sub

        ' On success the grid is reloaded and the inputs are cleared, which also resets the
        ' classification to 0. Any error text goes to the same unconfirmed-outcome dialog used by
        ' save.
        Dim deleteError = FendaTraedAssetService.DeleteMovement(movementId)
        If deleteError.Trim = "" Then
            LoadData()
            ClearInputs()
        Else
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", deleteError, "FrmFixedAssetMovement.BtnDelete_Click", Me, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' A negative handle means no data row is focused. Each grid column is copied into its editor
    ''' inside the loading scope. The classification and loaded status are set after the scope
    ''' closes, from the row's MovementID.
    ''' </summary>
    Private Sub LoadFocusedRowIntoInputs()
        If GridView1.FocusedRowHandle < 0 Then Exit Sub
        Using SaveStatus.BeginLoading()
            FendaTraedAssetUiSupport.SetLookupEditor(FixedAssetID, FixedAssetName,
                                                    FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetID")),
                                                    FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetName"))
            FendaTraedAssetUiSupport.SetComboValue(MovementType, FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementType"))
            MovementDate.EditValue = FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementDate")
            CostAmount.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "CostAmount"))
            AccumDepRelease.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "AccumDepRelease"))
            BookValueAmount.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "BookValueAmount"))
            ProceedsAmount.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "ProceedsAmount"))
            Quantity.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "Quantity"))
            QaidID.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "QaidID")
            FatoraID.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "FatoraID")
            DocumentType.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "DocumentType")
            FendaTraedAssetUiSupport.SetLookupEditor(StoreID, StoreName,
                                                    FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "StoreID")),
                                                    FendaTraedAssetUiSupport.FocusedValue(GridView1, "StoreName"))
            FendaTraedAssetUiSupport.SetLookupEditor(ItemID, ItemName,
                                                    FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "ItemID")),
                                                    FendaTraedAssetUiSupport.FocusedValue(GridView1, "ItemName"))
            FendaTraedAssetUiSupport.SetLookupEditor(UnitID, UnitName,
                                                    FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "UnitID")),
                                                    FendaTraedAssetUiSupport.FocusedValue(GridView1, "UnitName"))
            FendaTraedAssetUiSupport.SetLookupEditor(TreeCostID, TreeCostName,
                                                    FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "TreeCostID")),
                                                    FendaTraedAssetUiSupport.FocusedValue(GridView1, "TreeCostName"))
            MovementNote.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementNote")
        End Using
        ShowClassification(FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "MovementID")))
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Ignores double-clicks outside a data row. A double-click on the QaidID column opens the
        ' journal instead of loading the row.
        If Not FendaTraedAssetUiSupport.IsGridRowDoubleClick(sender, e) Then Exit Sub
        If GridView1.FocusedColumn IsNot Nothing AndAlso GridView1.FocusedColumn.FieldName = "QaidID" Then
            OpenFocusedQaid()
            Exit Sub
        End If
        LoadFocusedRowIntoInputs()
    End Sub

    ''' <summary>
    ''' The journal is opened from the row's hidden QaidDocumentType and QaidDocumentID columns,
    ''' together with QaidID.
    ''' </summary>
    Private Sub OpenFocusedQaid()
        Dim qaidId = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "QaidID"))
        Dim docType = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "QaidDocumentType"))
        Dim docId = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "QaidDocumentID"))
        FendaTraedAssetUiSupport.OpenFixedAssetQaid(qaidId, docType, docId, "حركات الأصول")
    End Sub

    ''' <summary>
    ''' A delete button is treated like pressing Delete and routed through LookupName_KeyDown. Any
    ''' other button opens that editor's picker.
    ''' </summary>
    Private Sub LookupName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles FixedAssetName.ButtonClick, StoreName.ButtonClick, UnitName.ButtonClick, TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            LookupName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        PickLookup(DirectCast(sender, ComboBoxEdit))
    End Sub

    ''' <summary>
    ''' The paired ID editor comes from LookupIdEditor. For ItemName, a Back or Delete that the
    ''' support code handled also clears the unit.
    ''' </summary>
    Private Sub LookupName_KeyDown(sender As Object, e As KeyEventArgs) Handles FixedAssetName.KeyDown, StoreName.KeyDown, UnitName.KeyDown, TreeCostName.KeyDown
        Dim nameEdit = DirectCast(sender, ComboBoxEdit)
        Dim clearsDependent = nameEdit Is ItemName AndAlso (e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete)

        FendaTraedAssetUiSupport.HandleLookupEditorKeyDown(LookupIdEditor(nameEdit), nameEdit, e, Sub() PickLookup(nameEdit))

        If clearsDependent AndAlso e.Handled Then
            FendaTraedAssetUiSupport.ClearLookupEditor(UnitID, UnitName)
        End If
    End Sub

    Private Sub LookupName_Click(sender As Object, e As EventArgs) Handles FixedAssetName.Click, StoreName.Click, UnitName.Click, TreeCostName.Click
        Dim nameEdit = DirectCast(sender, ComboBoxEdit)
        FendaTraedAssetUiSupport.HandleLookupEditorClick(nameEdit, Sub() PickLookup(nameEdit))
    End Sub

    ''' <summary>
    ''' Maps each name editor to the ID editor it fills. An editor not listed here gets Nothing.
    ''' </summary>
    Private Function LookupIdEditor(nameEdit As ComboBoxEdit) As BaseEdit
        If nameEdit Is FixedAssetName Then Return FixedAssetID
        If nameEdit Is TreeCostName Then Return TreeCostID
        If nameEdit Is StoreName Then Return StoreID
        If nameEdit Is ItemName Then Return ItemID
        If nameEdit Is UnitName Then Return UnitID
        Return Nothing
    End Function

    ''' <summary>
    ''' Each name editor has its own picker. The item picker also receives the store and unit
    ''' editors plus the header editors. The unit picker is limited to the current ItemID. Unlisted
    ''' editors do nothing.
    ''' </summary>
    Private Sub PickLookup(nameEdit As ComboBoxEdit)
        If nameEdit Is FixedAssetName Then FendaTraedAssetUiSupport.SelectLookupNameInto(FixedAssetID, FixedAssetName, FendaTraedAssetUiSupport.AssetLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Asset, "بحث الأصول") : Exit Sub
        If nameEdit Is TreeCostName Then FendaTraedAssetUiSupport.SelectTreeCostInto(TreeCostID, TreeCostName) : Exit Sub
        If nameEdit Is StoreName Then FendaTraedAssetUiSupport.SelectLookupNameInto(StoreID, StoreName, FendaTraedAssetUiSupport.StoreLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Store, "بحث المخازن") : Exit Sub
        If nameEdit Is ItemName Then FendaTraedAssetUiSupport.SelectItemInto(ItemID, ItemName, StoreID, StoreName, UnitID, UnitName, {FixedAssetID, MovementType, QaidID, FatoraID, DocumentType}) : Exit Sub
        If nameEdit Is UnitName Then FendaTraedAssetUiSupport.SelectUnitInto(UnitID, UnitName, FendaTraedAssetUiSupport.LongValue(ItemID))
    End Sub
End Class
