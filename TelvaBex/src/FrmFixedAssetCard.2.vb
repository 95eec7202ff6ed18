' Runs the fixed-asset card form. On load it checks access and schema readiness, fills the status
' list, resets the inputs, binds the grid of non-deleted assets, and then applies any open or
' prefill request queued before the form existed. OpenAsset and PrefillFromTree store their
' arguments in pending fields, and ApplyPendingOpen consumes them. Saving passes every editor
' value to FendaTraedAssetService.SaveAsset in one call, then reloads the grid and the saved
' record. The status buttons reread the stored status before asking the user to confirm a change.
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmFixedAssetCard
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub EnsureItemPickerEditors()

        ' Wires ItemName to the picker support. The first callback opens the lookup for ItemName.
        ' The second clears the item and unit lookups together, so a unit chosen for a previous
        ' item is not left behind.
        VelratoItemPickerEditorSupport.Attach(
            ItemName,
            Sub() PickLookup(ItemName),
            Sub()
                FendaTraedAssetUiSupport.ClearLookupEditor(ItemID, ItemName)
                FendaTraedAssetUiSupport.ClearLookupEditor(UnitID, UnitName)
            End Sub)

    End Sub

    ''' <summary>
    ''' Sends Enter and plain Up or Down on ItemName to LookupName_KeyDown. Alt combinations pass
    ''' through untouched.
    ''' </summary>
    Private Sub ItemPickerLegacyNavigation(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown

        Dim edit = TryCast(sender, DevExpress.XtraEditors.BaseEdit)
        ' Ignores the key when the sender is not a DevExpress editor, when the editor is disabled
        ' or read-only, or when an earlier handler already marked the event handled.
        If edit Is Nothing OrElse Not edit.Enabled OrElse edit.Properties.ReadOnly OrElse e.Handled Then Return

        If e.KeyCode = Keys.Enter OrElse
           ((e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso Not e.Alt) Then
            LookupName_KeyDown(sender, e)
        End If

    End Sub

    Private Sub FrmFixedAssetCard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs before the access check, so the picker is wired even if that check returns early.
        EnsureItemPickerEditors()
        ' A failed access check only returns and does not close the form, unlike the schema check
        ' below.
        If Not FendaTraedAssetUiSupport.CheckFixedAssetFormAccess(Me, PermissionName, True) Then Return

        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then
            Me.Close()
            Return
        End If

        ' The ID is never typed. It comes from a loaded record or from the ID returned by
        ' SaveAsset.
        FixedAssetID.Properties.ReadOnly = True
        FillStatusList()
        ClearInputs()
        LoadData()
        ' Runs last, so a queued OpenAsset or PrefillFromTree overrides the blank inputs
        ' ClearInputs just set.
        ApplyPendingOpen()
    End Sub

    Private Sub FillStatusList()
        AssetStatus.Properties.Items.Clear()
        AssetStatus.Properties.Items.AddRange(FendaTraedAssetUiSupport.FixedAssetStatusItems())
    End Sub

    Private Function AssetCardSql(Optional assetID As Long = 0) As String
        ' Each account column gets a correlated subquery that shows the tree account as
        ' TreeNum-TreeName, and TOP(1) keeps the result scalar. For example, TreeNum 1201 and
        ' TreeName Vehicles give 1201-Vehicles.
        Dim treeNameExpr As String = "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.AssetTreeID) AS AssetTreeName"
        Dim accumTreeNameExpr As String = "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.AccumDepTreeID) AS AccumDepTreeName"
        Dim depExpName As String = "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.DepExpenseTreeID) AS DepExpenseTreeName"
        Dim gainTreeName As String = "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.GainTreeID) AS GainTreeName"
        Dim lossTreeName As String = "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.LossTreeID) AS LossTreeName"
        Dim inventTreeName As String = "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.InventoryTreeID) AS InventoryTreeName"
        ' The parent label uses the parent's code, or its ID when the code is null or empty. For
        ' example, an empty code, ID 7 and name Truck give 7-Truck.
        Dim selectList As String = String.Join(", ", {
            "fa.FixedAssetID", "fa.AssetCode", "fa.AssetName",
            "fa.FixedAssetTypeID", "ft.TypeName AS FixedAssetTypeName",
            "fa.ParentAssetID",
            "ISNULL(NULLIF(pa.AssetCode,N''),CONVERT(nvarchar,pa.FixedAssetID)) + N'-' + pa.AssetName AS ParentAssetName",
            "fa.AssetStatus", "fa.AcquisitionDate", "fa.InServiceDate", "fa.DepStartDate",
            "fa.UsefulLifeMonths", "fa.SalvageValue", "fa.DepRateAnnual",
            "fa.OriginalCost", "fa.CapitalizedCost", "fa.DisposedCost",
            "fa.AccumulatedDepreciation", "fa.CurrentBookValue",
            "fa.AssetTreeID", treeNameExpr, "fa.AccumDepTreeID", accumTreeNameExpr, "fa.DepExpenseTreeID", depExpName,
            "fa.GainTreeID", gainTreeName, "fa.LossTreeID", lossTreeName,
            "fa.InventoryTreeID", inventTreeName,
            "fa.TreeCostID", "tc.TreeCostName",
            "fa.StoreID", "st.StoreName",
            "fa.CustodyName",
            "fa.ItemID", "it.ItemName",
            "fa.UnitID", "un.UnitName",
            "fa.AssetNote"
        })
        ' Left joins keep assets whose type, parent, TreeCost, store, item or unit row is missing.
        ' The matching name columns then come back null.
        Dim fromClause As String = String.Join(" ", {
            "FROM TblFixedAsset fa",
            "LEFT JOIN TblFixedAssetType ft ON fa.FixedAssetTypeID=ft.FixedAssetTypeID",
            "LEFT JOIN TblFixedAsset pa ON fa.ParentAssetID=pa.FixedAssetID",
            "LEFT JOIN TblTreeCost tc ON fa.TreeCostID=tc.TreeCostID",
            "LEFT JOIN TblStore st ON fa.StoreID=st.StoreID",
            "LEFT JOIN TblItem it ON fa.ItemID=it.ItemID",
            "LEFT JOIN TblUnity un ON fa.UnitID=un.UnitID"
        })
        ' Rows whose Del is null or 0 are included, and only Del = 1 is excluded.
        Dim whereClause As String = "WHERE ISNULL(fa.Del,0)<>1"
        ' An assetID of 0 returns every non-deleted asset, with the highest ID first.
        If assetID <> 0 Then whereClause &= " AND fa.FixedAssetID=" & assetID
        Return "SELECT " & selectList & " " & fromClause & " " & whereClause & " ORDER BY fa.FixedAssetID DESC"
    End Function

    Private Sub LoadData()
        ' Rebinds the grid with the full list. Save and status changes call this to refresh it.
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1,
                                         OBJ.GetDataTable(AssetCardSql()))
    End Sub

    Private Sub ClearInputs()
        ' All resets run inside the SaveStatus.BeginLoading scope, and ReportNew runs only after
        ' that scope is disposed.
        Using SaveStatus.BeginLoading
            FixedAssetID.Text = ""
            ' Cleared so a fresh card does not count as prefilled. ApplyPendingOpen sets it again
            ' after a prefill.
            _assetTreePrefilledFromTree = False
            AssetCode.Text = ""
            AssetName.Text = ""
            FendaTraedAssetUiSupport.ClearLookupEditor(FixedAssetTypeID, FixedAssetTypeName)
            FendaTraedAssetUiSupport.ClearLookupEditor(ParentAssetID, ParentAssetName)
            ' The defaults are status Active, acquisition and in-service dates of today, the
            ' in-service switch on, and zero life, salvage and cost.
            FendaTraedAssetUiSupport.SetComboValue(AssetStatus, "Active")
            AcquisitionDate.EditValue = Date.Today
            InServiceSwitch.IsOn = True
            InServiceDate.EditValue = Date.Today
            UsefulLifeMonths.Text = "0"
            SalvageValue.Value = 0D
            OriginalCost.Value = 0D
            ClearAccountEditors()
            FendaTraedAssetUiSupport.ClearLookupEditor(TreeCostID, TreeCostName)
            FendaTraedAssetUiSupport.ClearLookupEditor(StoreID, StoreName)
            CustodyName.Text = ""
            FendaTraedAssetUiSupport.ClearLookupEditor(ItemID, ItemName)
            FendaTraedAssetUiSupport.ClearLookupEditor(UnitID, UnitName)
            AssetNote.Text = ""
        End Using
        SaveStatus.ReportNew()
        AssetName.Focus()
    End Sub

    Public Sub OpenAsset(assetID As Long)
        ' Applied at once only when the window handle exists; otherwise Load applies it. A second
        ' call before load replaces the first ID.
        _pendingOpenAssetID = assetID
        If IsHandleCreated AndAlso Not IsDisposed Then ApplyPendingOpen()
    End Sub

    Public Sub PrefillFromTree(assetTreeID As Long, assetName As String, Optional assetTreeDisplay As String = "")
        ' Like OpenAsset, this only queues values until the handle exists. An empty display
        ' defaults to empty so ApplyPendingOpen can fall back to the name.
        _pendingTreeAssetID = assetTreeID
        _pendingTreeAssetName = assetName
        _pendingTreeAssetDisplay = assetTreeDisplay
        If IsHandleCreated AndAlso Not IsDisposed Then ApplyPendingOpen()
    End Sub

    Private Sub ApplyPendingOpen()
        ' An open request takes priority. When both are pending, the asset is loaded and the
        ' prefill fields stay queued.
        If _pendingOpenAssetID <> 0 Then
            LoadAssetByID(_pendingOpenAssetID)
            ' Reset after loading so a later ApplyPendingOpen does not reload the same asset.
            _pendingOpenAssetID = 0
            Return
        End If
        If _pendingTreeAssetID <> 0 Then
            ClearInputs()
            AssetName.Text = _pendingTreeAssetName
            ' Convert.ToString turns Nothing into an empty string, so Trim cannot fail. An empty
            ' display falls back to the asset name; for example, display "" and name Laptop show
            ' Laptop.
            Dim treeDisplay = Convert.ToString(_pendingTreeAssetDisplay).Trim()
            SetAccountEditor(AssetTreeID, AssetTreeName, _pendingTreeAssetID,
                             If(treeDisplay = "", _pendingTreeAssetName, treeDisplay))
            ' Set after ClearInputs, because ClearInputs resets this flag to False.
            _assetTreePrefilledFromTree = True
            ' Cleared so the prefill is applied only once.
            _pendingTreeAssetID = 0
            _pendingTreeAssetName = ""
            _pendingTreeAssetDisplay = ""
        End If
    End Sub

    Private Sub ClearAccountEditors()
        ' Clears all six account editor pairs: asset, accumulated depreciation, depreciation
        ' expense, gain, loss and inventory.
        ClearAccountEditor(AssetTreeID, AssetTreeName)
        ClearAccountEditor(AccumDepTreeID, AccumDepTreeName)
        ClearAccountEditor(DepExpenseTreeID, DepExpenseTreeName)
        ClearAccountEditor(GainTreeID, GainTreeName)
        ClearAccountEditor(LossTreeID, LossTreeName)
        ClearAccountEditor(InventoryTreeID, InventoryTreeName)
    End Sub

    Private Function ValidateInputs() As Boolean
        ' Only a name that is blank after trimming is rejected here. Every other value goes to
        ' SaveAsset unchecked by this form.
        If AssetName.Text.Trim() = "" Then
            XtraMessageBox.Show("الرجاء إدخال اسم الأصل", "بطاقة الأصول",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            AssetName.Focus() : Return False
        End If
        Return True
    End Function

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ClearInputs()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If Not ValidateInputs() Then Exit Sub
        Dim inSvcDate As Date? = Nothing
        ' With the switch off, the in-service date stays Nothing whatever InServiceDate holds.
        ' With it on, the editor's value is used, or today if it has none.
        If InServiceSwitch.IsOn Then inSvcDate = FendaTraedAssetUiSupport.DateValue(InServiceDate, Date.Today)
        Dim newID As Long = 0
        ' The operation token is taken before saving and handed to ReportSaved. The failure path
        ' never reports it.
        Dim saveOperation = SaveStatus.BeginOperation()
        ' newID stays 0 unless SaveAsset sets it through the last argument.
        Dim errorText = FendaTraedAssetService.SaveAsset(
            FendaTraedAssetUiSupport.LongValue(FixedAssetID),
            AssetCode.Text, AssetName.Text,
            FendaTraedAssetUiSupport.LongValue(FixedAssetTypeID),
            FendaTraedAssetUiSupport.LongValue(ParentAssetID),
            FendaTraedAssetUiSupport.ComboText(AssetStatus),
            FendaTraedAssetUiSupport.DateValue(AcquisitionDate, Date.Today), inSvcDate,
            FendaTraedAssetUiSupport.IntValue(UsefulLifeMonths),
            FendaTraedAssetUiSupport.DecValue(SalvageValue),
            FendaTraedAssetUiSupport.DecValue(OriginalCost),
            FendaTraedAssetUiSupport.LongValue(AssetTreeID), FendaTraedAssetUiSupport.LongValue(AccumDepTreeID),
            FendaTraedAssetUiSupport.LongValue(DepExpenseTreeID), FendaTraedAssetUiSupport.LongValue(GainTreeID),
            FendaTraedAssetUiSupport.LongValue(LossTreeID), FendaTraedAssetUiSupport.LongValue(InventoryTreeID),
            FendaTraedAssetUiSupport.LongValue(TreeCostID),
            FendaTraedAssetUiSupport.LongValue(StoreID),
            CustodyName.Text,
            FendaTraedAssetUiSupport.LongValue(ItemID), FendaTraedAssetUiSupport.LongValue(UnitID),
            AssetNote.Text, newID)
        ' Any non-blank error text counts as failure. The inputs are kept, and the message reports
        ' an unconfirmed outcome.
        If errorText.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                errorText, "FrmFixedAssetCard.BtnSave_Click", Me, MessageBoxIcon.Warning)
            Return
        End If

        ' Invariant culture keeps the ID text free of culture-specific formatting.
        If newID <> 0 Then FixedAssetID.Text = newID.ToString(CultureInfo.InvariantCulture)
        SaveStatus.ReportSaved(saveOperation, "تم الحفظ")
        LoadData()
        ' When newID is 0, the editors keep the values the user entered.
        If newID <> 0 Then LoadAssetByID(newID)
    End Sub

    Private Sub BtnHeld_Click(sender As Object, e As EventArgs) Handles BtnHeld.Click
        ' Both buttons share one routine and differ only in the target status and the confirmation
        ' question.
        ChangeAssetStatusFromCard("HeldForSale", "تصنيف الأصل «محتفظ به للبيع»؟")
    End Sub

    Private Sub BtnActivate_Click(sender As Object, e As EventArgs) Handles BtnActivate.Click
        ChangeAssetStatusFromCard("Active", "تشغيل الأصل اعتباراً من اليوم؟")
    End Sub

    Private Sub ChangeAssetStatusFromCard(newStatus As String, question As String)
        Dim assetID = FendaTraedAssetUiSupport.LongValue(FixedAssetID)
        If assetID = 0 Then
            XtraMessageBox.Show("الرجاء اختيار أو حفظ الأصل أولاً", "بطاقة الأصول",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The status is read from the database rather than from the combo, so unsaved combo edits
        ' do not decide whether the change is allowed.
        Dim currentStatus = ""
        Dim dt = OBJ.GetDataTable("SELECT AssetStatus FROM TblFixedAsset WHERE FixedAssetID=" & assetID & " AND ISNULL(Del,0)<>1")
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            XtraMessageBox.Show("لم يتم العثور على الأصل.", "بطاقة الأصول",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Convert.ToString maps DBNull to an empty string, so a null status passes the checks
        ' below.
        currentStatus = Convert.ToString(dt.Rows(0)("AssetStatus"))

        If currentStatus = newStatus Then
            XtraMessageBox.Show("الأصل بهذه الحالة بالفعل.", "بطاقة الأصول",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Sold, Disposed and TransferredToInventory are final states, and neither button may
        ' change them.
        If currentStatus = "Sold" OrElse currentStatus = "Disposed" OrElse currentStatus = "TransferredToInventory" Then
            XtraMessageBox.Show("لا يمكن تغيير حالة أصل مباع أو مستبعد أو محوّل إلى المخزون.", "بطاقة الأصول",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Only a Yes answer proceeds; No leaves the asset unchanged.
        If XtraMessageBox.Show(question, "بطاقة الأصول",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

            ' The change takes effect today, and an empty string is passed as the last argument.
            Dim errorText = FendaTraedAssetService.SetAssetStatus(assetID, newStatus, Date.Today, "")
            If errorText.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    errorText, "FrmFixedAssetCard.ChangeAssetStatusFromCard", Me, MessageBoxIcon.Warning)
                Return
            End If

            ' Reloads the grid and then the card, so both show the stored status.
            LoadData()
            LoadAssetByID(assetID)
        End If
    End Sub

End Class
