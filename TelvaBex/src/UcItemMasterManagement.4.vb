' Drives the interactive side of the item master screen for categories, code series and stores.
' Tree and grid double-clicks load a record into the editor fields, and the "New" buttons reset
' those fields with codes proposed by the server. The save buttons rebuild a record from the
' fields and pass it to ExecuteSave. The ID text boxes are the shared state: loaders and pickers
' write them, and save handlers read them back, with "0" marking a new record. The cached
' _categories and _series lists feed search and inheritance lookups, and _isBinding mutes tree and
' grid reactions while binding.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class UcItemMasterManagement
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Rebuilds the list from the installed printers while keeping the current choice. EditValue is
    ''' saved first because clearing Items can drop it, and it is written back afterwards even if
    ''' that printer is no longer installed. Enumeration errors are swallowed, so the list may hold
    ''' only the placeholder. The placeholder is inserted at index 0 after the loop so it sits above
    ''' every printer name.
    ''' </summary>
    Private Shared Sub FillPrinterCombo(editor As ComboBoxEdit)

        Dim selected = editor.EditValue
        editor.Properties.Items.Clear()

        Try
            For Each printerName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters

                editor.Properties.Items.Add(printerName)

            Next
        Catch

        End Try

        editor.Properties.Items.Insert(0, "بدون")

        editor.EditValue = selected

    End Sub

    ''' <summary>
    ''' Null, blank or placeholder values select item 0, which after FillPrinterCombo is the
    ''' placeholder; an empty list gets an empty string. Any other value is assigned trimmed,
    ''' whether or not it is in the list, so " P1 " shows as "P1".
    ''' </summary>
    Private Shared Sub SetPrinterCombo(editor As ComboBoxEdit, stored As String)
        Dim value As String = If(stored, "").Trim

        If value = "" OrElse value = "بدون" Then

            editor.EditValue = If(editor.Properties.Items.Count > 0, editor.Properties.Items(0), "")

        Else

            editor.EditValue = value

        End If

    End Sub

    ''' <summary>
    ''' Inverse of SetPrinterCombo: the placeholder maps back to an empty string, so a category with
    ''' no printer stores "" instead of the display text. A null EditValue also yields "" through
    ''' Convert.ToString.
    ''' </summary>
    Private Shared Function PrinterComboValue(editor As ComboBoxEdit) As String
        Dim value As String = Convert.ToString(editor.EditValue).Trim

        Return If(value = "بدون", "", value)

    End Function
    Private Sub RestoreCategoryFocus(categoryID As Long)

        ' IDs of zero or below belong to new or unset records, so there is nothing to refocus; a
        ' node that no longer exists leaves focus where it is.
        If categoryID <= 0 Then Exit Sub

        Dim node = TreeListCategories.FindNodeByKeyID(categoryID)
        If node IsNot Nothing Then TreeListCategories.FocusedNode = node

    End Sub

    Private Shared Sub RestoreGridFocus(view As GridView, fieldName As String, entityID As Long)

        If entityID <= 0 Then Exit Sub

        ' LocateByValue returns a negative handle when no row holds the ID, and in that case the
        ' focused row is left unchanged.
        Dim handle As Integer = view.LocateByValue(fieldName, entityID)
        If handle >= 0 Then view.FocusedRowHandle = handle

    End Sub

#Region "Categories"
    Private Sub TreeListCategories_DoubleClick(sender As Object, e As EventArgs) Handles TreeListCategories.DoubleClick

        ' Double-clicks are ignored while data is being bound, so a refresh cannot load a
        ' half-bound record.
        If _isBinding Then Exit Sub
        ' DoubleClick carries no location, so the current cursor position is converted into tree
        ' coordinates for the hit test.
        Dim point = TreeListCategories.PointToClient(MousePosition)
        Dim hit = TreeListCategories.CalcHitInfo(point)

        If hit Is Nothing OrElse hit.Node Is Nothing Then Exit Sub
        ' Only a click on a cell or on the row body loads the category; expand buttons, indicators
        ' and empty space do nothing.
        If hit.HitInfoType <> HitInfoType.Cell AndAlso hit.HitInfoType <> HitInfoType.Row Then Exit Sub

        LoadCategory(TreeListCategories.GetDataRecordByNode(hit.Node))

    End Sub

    Private Sub TreeListCategories_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeListCategories.MouseDown

        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        Dim hit = TreeListCategories.CalcHitInfo(e.Location)
        ' Captures the node under a right-click, or Nothing over empty space, so the context menu
        ' and its handlers act on that node.
        _categoryContextNode = If(hit Is Nothing, Nothing, hit.Node)

        If _categoryContextNode IsNot Nothing Then TreeListCategories.FocusedNode = _categoryContextNode

    End Sub

    Private Sub CategoryTreeContextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CategoryTreeContextMenu.BeforePopup

        ' The menu shows either only the root-add item (no node) or the sibling, child and edit
        ' items (node present), never both groups.
        Dim hasNode = _categoryContextNode IsNot Nothing
        MenuCategoryAddRoot.Enabled = True
        MenuCategoryAddRoot.Visibility = If(hasNode, BarItemVisibility.Never, BarItemVisibility.Always)
        MenuCategoryAddSibling.Enabled = hasNode
        MenuCategoryAddSibling.Visibility = If(hasNode, BarItemVisibility.Always, BarItemVisibility.Never)
        MenuCategoryAddChild.Enabled = hasNode
        MenuCategoryAddChild.Visibility = If(hasNode, BarItemVisibility.Always, BarItemVisibility.Never)
        MenuCategoryEdit.Enabled = hasNode
        MenuCategoryEdit.Visibility = If(hasNode, BarItemVisibility.Always, BarItemVisibility.Never)

    End Sub

    Private Sub TreeListCategories_MouseUp(sender As Object, e As MouseEventArgs) Handles TreeListCategories.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        Dim hit = TreeListCategories.CalcHitInfo(e.Location)
        ' A right-click with no node is accepted only on empty tree area, where the menu then
        ' offers only the root-add item; clicks on headers or other parts without a node show no
        ' menu.
        If hit Is Nothing OrElse (hit.Node Is Nothing AndAlso hit.HitInfoType <> HitInfoType.Empty) Then Exit Sub

        _categoryContextNode = hit.Node
        If hit.Node IsNot Nothing Then TreeListCategories.FocusedNode = hit.Node
        CategoryTreeContextMenu.ShowPopup(TreeListCategories.PointToScreen(e.Location))

    End Sub

    Private Sub MenuCategoryAddRoot_Click(sender As Object, e As ItemClickEventArgs) Handles MenuCategoryAddRoot.ItemClick

        BeginNewCategory(Nothing)

    End Sub

    Private Sub MenuCategoryAddSibling_Click(sender As Object, e As ItemClickEventArgs) Handles MenuCategoryAddSibling.ItemClick

        Dim category = ContextCategory()
        ' A sibling shares the context category's parent, so the sibling of a root category (no
        ' parent) becomes a new root.
        If category IsNot Nothing Then BeginNewCategory(category.ParentCategoryID)

    End Sub

    Private Sub MenuCategoryAddChild_Click(sender As Object, e As ItemClickEventArgs) Handles MenuCategoryAddChild.ItemClick

        Dim category = ContextCategory()
        ' A child uses the context category's own ID as its parent.
        If category IsNot Nothing Then BeginNewCategory(category.CategoryID)

    End Sub

    Private Sub MenuCategoryEdit_Click(sender As Object, e As ItemClickEventArgs) Handles MenuCategoryEdit.ItemClick

        Dim category = ContextCategory()
        If category IsNot Nothing Then LoadCategory(category)

    End Sub

    Private Function ContextCategory() As VelratoItemCategoryLookup
        ' Returns Nothing when no node was captured or its record is not a category lookup, and
        ' each menu handler then does nothing.
        Return If(_categoryContextNode Is Nothing, Nothing, TryCast(TreeListCategories.GetDataRecordByNode(_categoryContextNode), VelratoItemCategoryLookup))
    End Function

    Private Sub TreeListCategories_ColumnFilterChanged(sender As Object, e As EventArgs) Handles TreeListCategories.ColumnFilterChanged

        If _isBinding Then Exit Sub
        Dim filterText = TreeListCategories.FindFilterText.Trim
        ' Clearing the find box resets the tree only when the previous filter was non-empty; the
        ' tree is collapsed and scrolled back to the first root node.
        If filterText = "" Then

            If _lastCategorySearchText <> "" Then

                TreeListCategories.CollapseAll()

                If TreeListCategories.Nodes.Count > 0 Then

                    TreeListCategories.FocusedNode = TreeListCategories.Nodes(0)
                    TreeListCategories.MakeNodeVisible(TreeListCategories.Nodes(0))

                End If

                TreeListCategories.TopVisibleNodeIndex = 0

            End If

        Else

            ' For non-empty text, the best match is picked from the cached _categories list, not
            ' from the nodes the filter shows.
            Dim bestCategory = SilaItemCategorySelectorLogic.FindBestSearchMatch(_categories, filterText)

            If bestCategory IsNot Nothing Then

                Dim node = TreeListCategories.FindNodeByKeyID(bestCategory.CategoryID)
                If node IsNot Nothing Then
                    Dim parentNode = node.ParentNode

                    ' Walks up to the root and expands each ancestor so the matched node can
                    ' actually be shown and focused.
                    While parentNode IsNot Nothing

                        parentNode.Expanded = True
                        parentNode = parentNode.ParentNode

                    End While

                    TreeListCategories.FocusedNode = node
                    TreeListCategories.MakeNodeVisible(node)

                End If

            End If

        End If

        ' Recorded after both branches, so the next empty filter knows whether a search came
        ' before it.
        _lastCategorySearchText = filterText

    End Sub

#End Region

#Region "Category Series"
    Private Sub GridViewSeries_DoubleClick(sender As Object, e As EventArgs) Handles GridViewSeries.DoubleClick

        If _isBinding OrElse GridViewSeries.GridControl Is Nothing Then Exit Sub
        Dim point = GridViewSeries.GridControl.PointToClient(MousePosition)
        Dim hit = GridViewSeries.CalcHitInfo(point)

        ' Only a real data row counts: group rows have negative handles, and clicks outside row
        ' cells are ignored.
        If hit Is Nothing OrElse hit.RowHandle < 0 OrElse Not (hit.InRow OrElse hit.InRowCell) Then Exit Sub

        LoadSeries(GridViewSeries.GetRow(hit.RowHandle))

    End Sub

    Private Sub LoadCategory(record As Object)
        Dim category = TryCast(record, VelratoItemCategoryLookup)
        If category Is Nothing Then Exit Sub

        TxtCategoryID.Text = category.CategoryID.ToString
        TxtCategoryCode.Text = category.DisplayHierarchyCode
        TxtCategoryName.Text = category.CategoryName
        TxtCategoryParentID.Text = If(category.ParentCategoryID.HasValue, category.ParentCategoryID.Value.ToString, "")
        CboCategoryParent.Text = CategoryDisplayName(category.ParentCategoryID)
        TxtCategoryPath.Text = category.DisplayPath
        SpnCategorySortOrder.EditValue = category.SortOrder
        ChkCategoryActive.Checked = category.IsActive
        EnsureRestaurantPrinterMode()
        SetPrinterCombo(CboCategoryTalabyaPrinter, category.TalabyaPrinter)
        SetPrinterCombo(CboCategoryBarPrinter, category.BarPrinter)
        ' The series is set last because UpdateInheritedSeriesPrompt reads TxtCategoryParentID,
        ' which must already hold this category's parent.
        SetCategorySeries(category.ItemCodeSeriesID)

    End Sub

    Private Sub SetCategorySeries(seriesID As Long)

        ' A positive ID is shown only if it exists in the cached _series list. A zero or unknown
        ' ID clears both fields, so a link to a series missing from the cache looks the same as no
        ' link. An inactive series gets a marker suffix after its preview text.
        Dim series = _series.FirstOrDefault(Function(s) s.SeriesID = seriesID)
        If seriesID > 0 AndAlso series IsNot Nothing Then
            TxtCategorySeriesID.Text = seriesID.ToString
            CboCategorySeries.Text = FrmItemMasterUiLogic.SeriesPreviewText(series) & If(series.IsActive, "", " (موقوف)")
        Else
            TxtCategorySeriesID.Text = ""
            CboCategorySeries.Text = ""
        End If
        UpdateInheritedSeriesPrompt()

    End Sub

    Private Sub UpdateInheritedSeriesPrompt()

        ' The prompt is based on the parent's ID, not the category's own, so it shows the series
        ' the category would inherit when its own field is empty. It becomes "" when nothing
        ' resolves.
        Dim inherited = FrmItemMasterUiLogic.ResolveEffectiveSeries(_categories, _series, ReadNullableLong(TxtCategoryParentID.Text))
        CboCategorySeries.Properties.NullValuePrompt = If(inherited Is Nothing, "", "موروث: " & FrmItemMasterUiLogic.SeriesPreviewText(inherited))
        CboCategorySeries.Properties.NullValuePromptShowForEmptyValue = True

    End Sub

    Private Sub CboCategorySeries_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CboCategorySeries.ButtonClick

        ' Delete clears the link and Plus opens the series editor; any other button opens the
        ' picker.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then

            SetCategorySeries(0)
            Exit Sub

        End If

        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Plus Then

            EditCategorySeries()
            Exit Sub

        End If

        SelectCategorySeries()

    End Sub

    Private Sub CboCategorySeries_KeyDown(sender As Object, e As KeyEventArgs) Handles CboCategorySeries.KeyDown

        ' Backspace and Delete clear the whole link instead of editing the text, and Enter or the
        ' arrow keys open the picker. Setting e.Handled stops the editor from acting on the key
        ' itself.
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then

            SetCategorySeries(0)
            e.Handled = True

        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then

            SelectCategorySeries()
            e.Handled = True

        End If

    End Sub

    Private Sub SelectCategorySeries()

        If Not RequireConnection() Then Exit Sub

        Dim DT = CreateSearchTable()

        ' Only active series are offered, so an inactive series cannot be newly chosen, although
        ' an existing link to one still displays.
        For Each series In _series.Where(Function(s) s.IsActive)

            DT.Rows.Add(0, series.SeriesID, series.SeriesName, FrmItemMasterUiLogic.SeriesPreviewText(series), "", "")

        Next

        Using form As New FrmSearch

            form.DT = DT
            form.GridView1.Columns.ColumnByName("colName").Caption = "تسلسل الأرقام"
            Dim owner As IWin32Window = FindForm()
            ' Falls back to an ownerless dialog when the control is not hosted on a form.
            If owner Is Nothing Then form.ShowDialog() Else form.ShowDialog(owner)
            ' A ReturnedNo of zero or less means nothing was picked, and the current series stays
            ' as it is.
            If form.ReturnedNo <= 0 Then Exit Sub

            SetCategorySeries(CLng(form.ReturnedNo))

        End Using

    End Sub

    Private Sub EditCategorySeries()

        If Not RequireConnection() Then Exit Sub

        ' Opens the series card for the current link, or 0 when the field is empty; a non-positive
        ' result leaves everything unchanged.
        Dim seriesID = FrmItemCodeSeriesCard.EditSeries(FindForm(), ConnectionString, SaveUser, ReadLong(TxtCategorySeriesID.Text))
        If seriesID <= 0 Then Exit Sub

        Try

            ' The cache is reloaded before SetCategorySeries, which looks the ID up in _series;
            ' otherwise a newly created series would display as empty. If the reload fails, the
            ' field keeps its old value.
            _series = VelratoItemMasterDataService.LoadCodeSeries(ConnectionString, True)

        Catch ex As Exception

            ShowException("تعذر تحميل تسلسلات الأرقام.", ex)
            Exit Sub

        End Try

        SetCategorySeries(seriesID)

    End Sub


#End Region

#Region "Stores"

    Private Sub GridViewStores_DoubleClick(sender As Object, e As EventArgs) Handles GridViewStores.DoubleClick

        ' Same hit-test rules as the series grid: only real data rows under the cursor load a
        ' store.
        If _isBinding OrElse GridViewStores.GridControl Is Nothing Then Exit Sub
        Dim point = GridViewStores.GridControl.PointToClient(MousePosition)
        Dim hit = GridViewStores.CalcHitInfo(point)

        If hit Is Nothing OrElse hit.RowHandle < 0 OrElse Not (hit.InRow OrElse hit.InRowCell) Then Exit Sub

        LoadStore(GridViewStores.GetRow(hit.RowHandle))

    End Sub

    Private Sub LoadStore(record As Object)
        Dim store = TryCast(record, VelratoStoreLookup)
        If store Is Nothing Then Exit Sub

        TxtStoreID.Text = store.StoreID.ToString
        TxtStoreName.Text = store.StoreName
        ' A StoreTreeID of zero or less means no linked account, so both the ID and the name are
        ' left blank.
        TxtStoreTreeID.Text = If(store.StoreTreeID > 0, store.StoreTreeID.ToString, "")
        CboStoreTree.Text = If(store.StoreTreeID > 0, store.StoreTreeName, "")

        LoadStoreBranch(store)

    End Sub

    Private Sub ApplyStoreBranchMode()

        Dim shown As Boolean
        Try
            ' The branch UI appears only when the branch setting is on and the schema check
            ' passes. AndAlso skips the schema query when the setting is off, and any exception
            ' hides the UI.
            shown = VelratoBranchSettings.IsEnabled() AndAlso VelratoBranchService.SchemaReady(ConnectionString)
        Catch
            shown = False
        End Try
        ApplyStoreBranchLayout(shown)

    End Sub

    Private Sub ApplyStoreBranchLayout(shown As Boolean)

        ' Repeated calls with the same value change nothing. The designer layout must therefore
        ' match the starting value of _storeBranchShown, because a first call that equals it is
        ' skipped.
        If shown = _storeBranchShown Then Exit Sub
        _storeBranchShown = shown

        LblStoreBranch.Visible = shown
        CboStoreBranch.Visible = shown
        ColStoreBranchName.Visible = shown
        If shown Then ColStoreBranchName.VisibleIndex = 2

        ' The panel grows or shrinks by the same amount the branch row changes; showing a
        ' zero-height row adds 34 pixels, and hiding it removes the row's current height.
        Dim rowHeight = If(shown, 34.0F, 0.0F)
        Dim delta = CInt(rowHeight - TableStoreEditor.RowStyles(2).Height)
        TableStoreEditor.RowStyles(2).Height = rowHeight
        PanelStoreEditor.Height += delta

    End Sub

    Private Sub LoadStoreBranch(value As VelratoStoreLookup)

        ' A null store, or one without a branch, gives 0 and clears both fields. BranchName is
        ' read only when the ID is positive, which also means the store is not null.
        Dim branchID = If(value IsNot Nothing AndAlso value.BranchID.HasValue, value.BranchID.Value, 0L)
        TxtStoreBranchID.Text = If(branchID > 0, branchID.ToString, "")
        CboStoreBranch.Text = If(branchID > 0, value.BranchName, "")

    End Sub

    Private Sub CboStoreBranch_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CboStoreBranch.ButtonClick

        ' Delete clears both the ID and the name; any other button opens the branch picker.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
            TxtStoreBranchID.Text = ""
            CboStoreBranch.Text = ""
            Exit Sub
        End If

        SelectStoreBranch()

    End Sub

    Private Sub CboStoreBranch_KeyDown(sender As Object, e As KeyEventArgs) Handles CboStoreBranch.KeyDown

        ' Same key handling as the series editor: Backspace and Delete clear the link, and Enter
        ' or the arrows open the picker.
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            TxtStoreBranchID.Text = ""
            CboStoreBranch.Text = ""
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            SelectStoreBranch()
            e.Handled = True
        End If

    End Sub

    Private Sub SelectStoreBranch()

        Using form As New FrmBranch
            form.ConnectionString = ConnectionString
            form.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Dim owner As IWin32Window = FindForm()
            If owner Is Nothing Then form.ShowDialog() Else form.ShowDialog(owner)

            ' A zero ReturnedNo means the dialog closed without a choice, and the current branch
            ' is kept.
            If form.ReturnedNo = 0 Then Exit Sub
            TxtStoreBranchID.Text = form.ReturnedNo.ToString
            CboStoreBranch.Text = form.ReturnedName
        End Using

    End Sub

    Private Sub ApplyStoreAccountMode()

        ' The account picker and its grid column are active only when stores must carry an
        ' account.
        CboStoreTree.Enabled = StoreAccountRequired
        ColStoreTreeName.Visible = StoreAccountRequired

        Dim button = StoreAccountPlusButton()
        ' The plus button is shown only when CanCreateStoreAccount passes, so it is hidden when
        ' permission or the parent account is missing.
        If button IsNot Nothing Then button.Visible = CanCreateStoreAccount()

    End Sub

    ''' <summary>
    ''' Returns the first Plus-kind button on the account editor, or Nothing if the designer defines
    ''' none.
    ''' </summary>
    Private Function StoreAccountPlusButton() As DevExpress.XtraEditors.Controls.EditorButton

        For Each button As DevExpress.XtraEditors.Controls.EditorButton In CboStoreTree.Properties.Buttons
            If button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Plus Then Return button
        Next
        Return Nothing

    End Function

    Private Function CanCreateStoreAccount() As Boolean

        ' All three must hold: accounts are required, the user may edit stores, and a parent
        ' account is configured.
        Return StoreAccountRequired AndAlso CanEditStores AndAlso StoreAccountParentTreeID > 0

    End Function

    Private Sub CreateStoreAccount()

        ' Checks run in this order: no permission shows a message, accounts not required exits
        ' silently, and a missing parent account shows a warning.
        If Not CanEditStores Then

            ShowStorePermissionDenied(False)
            Exit Sub

        End If

        If Not StoreAccountRequired Then Exit Sub

        If StoreAccountParentTreeID <= 0 Then
            XtraMessageBox.Show("لم يُحدد حساب المخزون الرئيسي في إعدادات الحسابات الثابتة.", "حساب مخزون جديد", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim createdTreeID As Long = 0
        ' The account card is prefilled with the configured parent and the current store name; a
        ' cancelled or failed creation returns a non-positive ID.
        Using form = SilaAccountScreens.CreateCard("")

            form.TempParentTreeID = StoreAccountParentTreeID
            form.TempTreeName = TxtStoreName.Text.Trim
            form.Text = "حساب مخزون جديد"
            createdTreeID = SilaAccountScreens.ShowForCreation(form, FindForm())

        End Using

        LinkStoreAccount(createdTreeID)

    End Sub

    Private Sub LinkStoreAccount(treeID As Long)
        If treeID <= 0 Then Exit Sub
        TxtStoreTreeID.Text = treeID.ToString
        ' The display name is read from the database for the new ID, so the editor shows the
        ' account as it was stored.
        CboStoreTree.Text = VelratoItemMasterDataService.LoadTreeDisplayName(ConnectionString, treeID)
    End Sub

#End Region

#Region "Code Series"
    Private Sub LoadSeries(record As Object)
        Dim series = TryCast(record, VelratoItemCodeSeriesLookup)
        If series Is Nothing Then Exit Sub

        TxtSeriesID.Text = series.SeriesID.ToString
        TxtSeriesCode.Text = series.SeriesCode
        TxtSeriesName.Text = series.SeriesName
        TxtSeriesPrefix.Text = series.Prefix
        TxtSeriesSuffix.Text = series.Suffix
        SpnSeriesDigitCount.EditValue = series.DigitCount
        SpnSeriesNextNumber.EditValue = series.NextNumber
        ChkSeriesDefault.Checked = series.IsDefault
        ChkSeriesAllowManual.Checked = series.AllowManual
        ChkSeriesActive.Checked = series.IsActive
        ' The preview is refreshed only after every series field has been written.
        UpdateSeriesPreview()

    End Sub

#End Region

#Region "New"
    Private Sub BtnCategoryNew_Click(sender As Object, e As EventArgs) Handles BtnCategoryNew.Click

        ' ResolveCategoryNewParent decides the parent from the current ID, the name text and the
        ' parent field.
        Dim parentID = FrmItemMasterUiLogic.ResolveCategoryNewParent(ReadLong(TxtCategoryID.Text), TxtCategoryName.Text, ReadNullableLong(TxtCategoryParentID.Text))
        BeginNewCategory(parentID)

    End Sub

    Private Sub BtnSeriesNew_Click(sender As Object, e As EventArgs) Handles BtnSeriesNew.Click

        BeginNewSeries()

    End Sub

    Private Sub BtnStoreNew_Click(sender As Object, e As EventArgs) Handles BtnStoreNew.Click

        BeginNewStore()

    End Sub

    Private Sub BeginNewStore()

        If Not RequireConnection() Then Exit Sub

        ' "0" marks a new store for the save path.
        TxtStoreID.Text = "0"
        TxtStoreName.Text = ""

        TxtStoreTreeID.Text = ""
        CboStoreTree.Text = ""
        ' Re-evaluated here so the plus button reflects the current permissions and settings
        ' before the user types.
        ApplyStoreAccountMode()

        LoadStoreBranch(Nothing)
        TxtStoreName.Focus()

    End Sub

    Private Sub BeginNewCategory(parentCategoryID As Long?)

        If Not RequireConnection() Then Exit Sub

        ' The reset is inside Try because the code proposal queries the database. If that query
        ' throws, the ID is already "0" while the other fields keep the previous record's values.
        Try

            TxtCategoryID.Text = "0"
            TxtCategoryCode.Text = VelratoItemMasterDataService.ProposeCategoryHierarchyCode(ConnectionString, parentCategoryID)
            TxtCategoryName.Text = ""
            TxtCategoryParentID.Text = If(parentCategoryID.HasValue, parentCategoryID.Value.ToString, "")
            CboCategoryParent.Text = CategoryDisplayName(parentCategoryID)
            TxtCategoryPath.Text = ""
            SpnCategorySortOrder.EditValue = 0
            ChkCategoryActive.Checked = True
            EnsureRestaurantPrinterMode()
            SetPrinterCombo(CboCategoryTalabyaPrinter, "")
            SetPrinterCombo(CboCategoryBarPrinter, "")

            ' The series is cleared after the parent is set, so the inherited-series prompt
            ' reflects the new parent.
            SetCategorySeries(0)
            UpdateCategoryPathPreview()
            TxtCategoryName.Focus()

        Catch ex As Exception

            ShowException("تعذر اقتراح كود فئة جديد.", ex)

        End Try

    End Sub

    Private Sub BeginNewSeries()

        If Not RequireConnection() Then Exit Sub

        ' As with categories, a failed code proposal leaves the ID at "0" and the other fields
        ' unchanged.
        Try

            TxtSeriesID.Text = "0"
            TxtSeriesCode.Text = VelratoItemMasterDataService.ProposeCodeSeriesCode(ConnectionString)
            TxtSeriesName.Text = ""
            TxtSeriesPrefix.Text = ""
            TxtSeriesSuffix.Text = ""
            ' Defaults for a new series: six digits, numbering from 1, manual codes allowed,
            ' active and not the default series.
            SpnSeriesDigitCount.EditValue = 6
            SpnSeriesNextNumber.EditValue = 1L
            ChkSeriesDefault.Checked = False
            ChkSeriesAllowManual.Checked = True
            ChkSeriesActive.Checked = True
            UpdateSeriesPreview()
            TxtSeriesName.Focus()

        Catch ex As Exception

            ShowException("تعذر اقتراح كود سلسلة جديد.", ex)

        End Try

    End Sub

#End Region

#Region "Save"

    Private Sub BtnCategorySave_Click(sender As Object, e As EventArgs) Handles BtnCategorySave.Click

        If Not RequireConnection() Then Exit Sub

        Dim categoryID = ReadLong(TxtCategoryID.Text)
        ' Protected categories are refused before any record is built, so nothing reaches the
        ' service.
        If IsProtectedCategory(categoryID) Then

            ShowServiceError("ITEM_CATEGORY_PROTECTED")
            Exit Sub

        End If

        ' Printer fields go through PrinterComboValue, so the placeholder is saved as "". An empty
        ' series field becomes 0, meaning the category has no series of its own.
        Dim category = New VelratoItemCategoryLookup With {
            .CategoryID = categoryID,
            .CategoryCode = "",
            .CategoryName = TxtCategoryName.Text,
            .ParentCategoryID = ReadNullableLong(TxtCategoryParentID.Text),
            .SortOrder = ReadInteger(SpnCategorySortOrder.EditValue),
            .IsActive = True,
            .TalabyaPrinter = PrinterComboValue(CboCategoryTalabyaPrinter),
            .BarPrinter = PrinterComboValue(CboCategoryBarPrinter),
            .ItemCodeSeriesID = ReadLong(TxtCategorySeriesID.Text)
        }

        ' The service call is passed as a lambda, so ExecuteSave runs it itself; the section value
        ' identifies which area was saved.
        ExecuteSave(Function() VelratoItemMasterDataService.SaveCategory(category, ConnectionString, SaveUser), UcItemMasterSection.Category)

    End Sub

    Private Sub BtnSeriesSave_Click(sender As Object, e As EventArgs) Handles BtnSeriesSave.Click

        If Not RequireConnection() Then Exit Sub

        Dim seriesID = ReadLong(TxtSeriesID.Text)

        ' Protected series are refused before validation or saving.
        If IsProtectedSeries(seriesID) Then

            ShowServiceError("ITEM_CODE_SERIES_PROTECTED")
            Exit Sub

        End If

        Dim digitCount = ReadInteger(SpnSeriesDigitCount.EditValue)
        Dim nextNumber = ReadLong(SpnSeriesNextNumber.EditValue)
        ' Prefix, suffix, digit count and next number are validated together before a record is
        ' built; a failure shows the service message and nothing is saved.
        Dim validation = VelratoItemMasterDataService.ValidateCodeSeries(TxtSeriesPrefix.Text.Trim, TxtSeriesSuffix.Text.Trim, digitCount, nextNumber)

        If Not validation.IsValid Then

            ShowServiceError(validation.Message)
            Exit Sub

        End If

        Dim series = New VelratoItemCodeSeriesLookup With {
            .SeriesID = seriesID,
            .SeriesCode = TxtSeriesCode.Text,
            .SeriesName = TxtSeriesName.Text,
            .Prefix = TxtSeriesPrefix.Text,
            .Suffix = TxtSeriesSuffix.Text,
            .DigitCount = digitCount,
            .NextNumber = nextNumber,
            .IsDefault = ChkSeriesDefault.Checked,
            .AllowManual = ChkSeriesAllowManual.Checked,
            .IsActive = ChkSeriesActive.Checked
        }

        ' Saved through the same ExecuteSave path as categories, tagged with the code series
        ' section.
        ExecuteSave(Function() VelratoItemMasterDataService.SaveCodeSeries(series, ConnectionString, SaveUser), UcItemMasterSection.CodeSeries)

    End Sub


#End Region

End Class
