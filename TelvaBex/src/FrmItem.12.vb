' Handles the item card's lookup editors and master-data shortcuts: the category and code-series
' pickers, renaming and activating item filter groups and classifications, barcode unit selection,
' free-text combo value pickers, price and quantity field formatting, and tab switching. Lookups
' either open a search or selector dialog and write an ID/name pair into paired editors, or hand
' off to the embedded master management control through BeginMasterCreation. A shared gesture
' tracker, _itemMasterPlusGesture, is started on mouse-down over a plus (or category delete)
' button and ended on a later message, so the Click that follows the button press does not reopen
' a picker. _itemMasterContext records where the master tab was entered from, and saved or changed
' masters refresh lookups, names and grids.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports DevExpress.Spreadsheet

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub MenuRenameItemFilter_Click(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MenuRenameItemFilter.ItemClick
        ' Branch databases may refuse this edit; the branch check runs before the general mutation
        ' permission check.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseNewItemGroup(Me) Then
            Exit Sub
        End If
        If Not AllowItemChildMutation(False) Then Exit Sub
        ' The context is used as a tuple: Item1 picks group (True) or classification (False),
        ' Item2 is the entity ID, Item3 the current name and Item4 the current active flag;
        ' Nothing means no filter node is selected.
        Dim context = CurrentItemFilterContext()
        If context Is Nothing Then Exit Sub

        ' Convert.ToString turns a Nothing result into an empty string, so cancelling the input
        ' box and entering only spaces both end at the next check.
        Dim newName As String = Convert.ToString(XtraInputBox.Show("أدخل الاسم الجديد:", "إعادة التسمية", context.Item3)).Trim
        ' The comparison is case-sensitive, so changing only letter case (for example "abc" to
        ' "Abc") still counts as a rename and goes to the service.
        If newName = "" OrElse String.Equals(newName, context.Item3, StringComparison.CurrentCulture) Then Exit Sub

        ' The acting user number comes from User converted through OBJ.ToDec and narrowed to Long;
        ' the same conversion is used by every service call in this file.
        Dim result = If(context.Item1,
            SilaItemFilterDimensionService.RenameGroup(Me.ItemMasterConnectionString, context.Item2, newName, CLng(OBJ.ToDec(User, Nothing))),
            SilaItemFilterDimensionService.RenameClassification(Me.ItemMasterConnectionString, context.Item2, newName, CLng(OBJ.ToDec(User, Nothing))))
        If Not result.IsSuccess Then
            XtraMessageBox.Show(result.Message, "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Lookups are reloaded before names are re-resolved so the item card shows the new text on
        ' its current group or classification.
        RefreshItemMasterLookups()
        RefreshCurrentItemMasterNames()
    End Sub

    Private Sub MenuToggleItemFilter_Click(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MenuToggleItemFilter.ItemClick
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseNewItemGroup(Me) Then
            Exit Sub
        End If
        If Not AllowItemChildMutation(False) Then Exit Sub
        Dim context = CurrentItemFilterContext()
        If context Is Nothing Then Exit Sub

        ' The requested state is the inverse of the current one: Item4 True gives targetActive
        ' False, so the prompt and the service call ask to deactivate.
        Dim targetActive As Boolean = Not context.Item4
        Dim actionTitle As String = If(targetActive, "تنشيط", "إيقاف")
        If XtraMessageBox.Show("هل تريد " & actionTitle & " [ " & context.Item3 & " ]؟", "تعريفات الصنف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim result = If(context.Item1,
            SilaItemFilterDimensionService.SetGroupActive(Me.ItemMasterConnectionString, context.Item2, targetActive, CLng(OBJ.ToDec(User, Nothing))),
            SilaItemFilterDimensionService.SetClassificationActive(Me.ItemMasterConnectionString, context.Item2, targetActive, CLng(OBJ.ToDec(User, Nothing))))
        ' On failure the service message is shown and no refresh happens, leaving the screen as it
        ' was.
        If Not result.IsSuccess Then
            XtraMessageBox.Show(result.Message, "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        RefreshItemMasterLookups()
        RefreshCurrentItemMasterNames()
    End Sub

    Private Sub ItemCategoryName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemCategoryName.ButtonClick
        ' The delete button clears both the ID and the display name, then ends the gesture started
        ' in MasterLookup_MouseDown so the Click that follows is ignored.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            Me.ItemCategoryID.Text = ""
            Me.ItemCategoryName.Text = ""
            ScheduleItemMasterPlusGestureEnd(sender)
            Exit Sub
        End If
        ' A plus press is fully handled by HandleMasterLookupPlus, which returns True even when
        ' the shortcut is not allowed, so the selector never opens for it.
        If HandleMasterLookupPlus(sender, e, UcItemMasterSection.Category, FrmItemMasterEntryOrigin.CategoryShortcut, Nothing) Then Exit Sub

        ' The selector is preselected with the editor's current category, falling back to
        ' _originalItemCategoryID when the ID box is empty.
        Dim selectedCategoryID = NullableMasterID(ItemCategoryID)
        If Not selectedCategoryID.HasValue Then
            selectedCategoryID = _originalItemCategoryID
        End If

        ' Whether the tree selector may create or change categories is decided from the current
        ' user number and user row, and passed in.
        Dim childMutationAllowed = IsItemChildMutationAllowed(
            VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
            TelvaBexModule.UserDr,
            False)
        Dim result = FrmItemCategoryTreeSelector.SelectCategory(
            Me,
            ItemMasterConnectionString,
            selectedCategoryID,
            False,
            "ItemCard",
            childMutationAllowed,
            CLng(OBJ.ToDec(User, Nothing)))
        If result.WasSelected Then
            ' A category created inside the selector is not in the cached lookups yet, so they are
            ' reloaded before the new ID and path are written.
            If result.WasCreated Then
                RefreshItemMasterLookups()
            End If
            Me.ItemCategoryID.Text = result.CategoryID.ToString
            Me.ItemCategoryName.Text = result.DisplayPath
            ItemCategoryName.Select()
        End If
    End Sub

    Private Sub ItemCategoryName_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles ItemCategoryName.KeyDown
        ' Enter, Up and Down open the selector; Back and Delete clear the pair without any dialog.
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ItemCategoryName_ButtonClick(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            Me.ItemCategoryID.Text = ""
            Me.ItemCategoryName.Text = ""
            e.Handled = True
        End If
    End Sub

    Private Sub ItemCategoryName_Click(sender As Object, e As EventArgs) Handles ItemCategoryName.Click
        ' A Click that belongs to a plus or delete button press is skipped; otherwise the selector
        ' opens only when the editor's text is not directly editable.
        If _itemMasterPlusGesture.IsGestureActive(sender) Then Exit Sub
        If CType(Me.ItemCategoryName.Properties, RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemCategoryName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub ItemCodeSeriesName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemCodeSeriesName.ButtonClick
        ' The plus shortcut is tried before the saved-item check; CanBeginManagementShortcut
        ' receives whether the item is new (ItemID 0).
        If HandleMasterLookupPlus(sender, e, UcItemMasterSection.CodeSeries, FrmItemMasterEntryOrigin.CodeSeriesShortcut, Nothing) Then Exit Sub
        ' A non-zero ItemID means a saved item, whose code series cannot be changed from this
        ' picker.
        If OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then Exit Sub
        Using searchForm = ShowMasterSearch("Series", "سلسلة الأرقام")
            ' A ReturnedNo of zero or less means nothing was picked; leaving inside the Using
            ' block still disposes the search form.
            If searchForm.ReturnedNo <= 0 Then Exit Sub
            Me.ItemCodeSeriesID.Text = searchForm.ReturnedNo.ToString
            Me.ItemCodeSeriesName.Text = searchForm.ReturnedName
        End Using
        ItemCodeSeriesName.Select()
    End Sub

    Private Sub ItemCodeSeriesName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemCodeSeriesName.KeyDown
        ' Keys are ignored for saved items, matching the ButtonClick rule.
        If OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then Exit Sub
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ItemCodeSeriesName_ButtonClick(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ' Back and Delete restore the default series instead of clearing it, then re-resolve
            ' names so the editor shows that series' name; a lookup failure is reported and the
            ' old value stays.
            Try
                Me.ItemCodeSeriesID.Text = SilaItemSavePreparationService.ResolveDefaultSeriesID(Me.ItemMasterConnectionString).ToString
                RefreshCurrentItemMasterNames()
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر استعادة سلسلة الأرقام الافتراضية.", ex, "FrmItem.ItemCodeSeriesName_KeyDown", Me, "تعذر استعادة سلسلة الأرقام الافتراضية: " & ex.Message, MessageBoxIcon.Error, "")
            End Try
            e.Handled = True
        End If
    End Sub

    Private Sub ItemCodeSeriesName_Click(sender As Object, e As EventArgs) Handles ItemCodeSeriesName.Click
        If _itemMasterPlusGesture.IsGestureActive(sender) Then Exit Sub
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
            If CType(Me.ItemCodeSeriesName.Properties, RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ItemCodeSeriesName_ButtonClick(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub MasterLookup_MouseDown(sender As Object, e As MouseEventArgs) Handles ItemCategoryName.MouseDown, ItemCodeSeriesName.MouseDown
        If e Is Nothing Then Exit Sub
        ' The plus button starts a gesture on both editors, but the delete button only on the
        ' category editor, because only the category editor's delete path ends a gesture.
        If VelratoComboBoxEditDeleteSupport.IsEditorButtonAtPoint(sender, e.Location, DevExpress.XtraEditors.Controls.ButtonPredefines.Plus) OrElse (sender Is ItemCategoryName AndAlso VelratoComboBoxEditDeleteSupport.IsEditorButtonAtPoint(sender, e.Location, DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)) Then
            _itemMasterPlusGesture.BeginGesture(sender)
        End If
    End Sub

    Private Function HandleMasterLookupPlus(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs,
                                           section As UcItemMasterSection, origin As FrmItemMasterEntryOrigin,
                                           parentCategoryID As Long?) As Boolean
        ' Any press that is not the plus button returns False so the caller continues with its
        ' normal handling.
        If e Is Nothing OrElse e.Button Is Nothing OrElse e.Button.Kind <> DevExpress.XtraEditors.Controls.ButtonPredefines.Plus Then Return False
        Try
            If FrmItemMasterUiLogic.CanBeginManagementShortcut(origin, OBJ.ToDec(ItemID.Text, Nothing) = 0) Then
                BeginMasterCreation(section, parentCategoryID, origin, TryCast(sender, BaseEdit))
            End If
        Finally
            ScheduleItemMasterPlusGestureEnd(sender)
        End Try
        ' True is returned for every plus press, allowed or not, which tells callers to stop.
        Return True
    End Function

    Private Sub MasterLookup_MouseUp(sender As Object, e As MouseEventArgs) Handles ItemCategoryName.MouseUp, ItemCodeSeriesName.MouseUp
        ScheduleItemMasterPlusGestureEnd(sender)
    End Sub

    Private Sub ScheduleItemMasterPlusGestureEnd(editor As Object)
        ' Nothing is scheduled when no gesture is active for this editor.
        If Not _itemMasterPlusGesture.IsGestureActive(editor) Then Exit Sub
        Dim editorControl = TryCast(editor, Control)
        ' BeginInvoke needs a live window handle, so a disposed or handle-less editor ends the
        ' gesture at once.
        If editorControl Is Nothing OrElse editorControl.IsDisposed OrElse Not editorControl.IsHandleCreated Then
            _itemMasterPlusGesture.EndGesture(editor)
            Exit Sub
        End If
        ' Ending on a posted message keeps the gesture active until already-queued input, such as
        ' the Click raised after a button press, has been processed.
        editorControl.BeginInvoke(New Action(Sub() _itemMasterPlusGesture.EndGesture(editor)))
    End Sub

    Private Sub UcItemMasterManagement1_BackRequested(sender As Object, e As EventArgs) Handles UcItemMasterManagement1.BackRequested
        ReturnFromItemMaster()
    End Sub

    Private Sub UcItemMasterManagement1_MastersChanged(sender As Object, e As EventArgs) Handles UcItemMasterManagement1.MastersChanged
        Try
            RefreshItemMasterLookups()
            RefreshCurrentItemMasterNames()
            ' Grid and store reloads are started without waiting; only exceptions raised before
            ' the returned tasks are handed off reach the Catch.
            RunItemRefreshWithoutWaiting(FillGrid(""))
            RunItemRefreshWithoutWaiting(FillStore(""))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحديث تعريفات شاشة الصنف.", ex, "FrmItem.UcItemMasterManagement1_MastersChanged", Me, "تعذر تحديث تعريفات شاشة الصنف: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub UcItemMasterManagement1_MasterSaved(sender As Object, e As UcItemMasterSavedEventArgs) Handles UcItemMasterManagement1.MasterSaved
        If e Is Nothing OrElse e.EntityID <= 0 Then Exit Sub
        ' Navigation and refreshing use separate Try blocks so a failure selecting the saved
        ' entity does not stop the lookup and grid refresh.
        Try
            ApplyMasterSavedNavigation(e)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تم حفظ التعريف، لكن تعذر اختياره تلقائياً.", ex, "FrmItem.UcItemMasterManagement1_MasterSaved", Me, "تم حفظ التعريف، لكن تعذر اختياره تلقائياً: " & ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

        Try
            RefreshItemMasterLookups()
            RunItemRefreshWithoutWaiting(FillGrid(""))
            ' The store grid is reloaded only when the saved master was a store.
            If e.Section = UcItemMasterSection.Store Then
                RunItemRefreshWithoutWaiting(FillStore(""))
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تم حفظ التعريف، لكن تعذر تحديث قوائم شاشة الصنف.", ex, "FrmItem.UcItemMasterManagement1_MasterSaved", Me, "تم حفظ التعريف، لكن تعذر تحديث قوائم شاشة الصنف: " & ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub ApplyMasterSavedNavigation(e As UcItemMasterSavedEventArgs)
        If e Is Nothing OrElse e.EntityID <= 0 Then Exit Sub
        ' When the master tab was opened without a shortcut context, a DirectManagement context
        ' for the saved section is created and kept, returning to the last item page or the main
        ' page.
        Dim context = If(_itemMasterContext, New ItemMasterEntryContext With {
            .Origin = FrmItemMasterEntryOrigin.DirectManagement,
            .RequestedSection = e.Section,
            .ReturnPage = If(_lastItemPage, XtraTabPageMain)})
        _itemMasterContext = context
        ' Only the ReturnAndSelect disposition writes the saved entity into the card and leaves
        ' the master tab; any other disposition stays on the management page.
        If FrmItemMasterUiLogic.ResolveManagementSaveDisposition(context.Origin, context.RequestedSection, e.Section, e.WasCreated) <> FrmItemMasterSaveDisposition.ReturnAndSelect Then
            Exit Sub
        End If
        ' The display text falls back to the plain name when it is blank, for example a category
        ' saved with an empty path shows its name.
        Dim displayText = If(String.IsNullOrWhiteSpace(e.EntityDisplayText), e.EntityName, e.EntityDisplayText)
        If e.Section = UcItemMasterSection.Category Then
            Me.ItemCategoryID.Text = e.EntityID.ToString
            Me.ItemCategoryName.Text = displayText
        ElseIf e.Section = UcItemMasterSection.CodeSeries Then
            Me.ItemCodeSeriesID.Text = e.EntityID.ToString
            Me.ItemCodeSeriesName.Text = displayText
        End If
        ' The source editor is captured before ReturnFromItemMaster because _itemMasterContext is
        ' cleared whenever the item tab control leaves the master page.
        Dim returningEditor = context.SourceEditor
        ReturnFromItemMaster()
        If returningEditor IsNot Nothing AndAlso Not returningEditor.IsDisposed Then returningEditor.Select()
    End Sub

    Private Sub BarcodeUnitName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles BarcodeUnitName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' The delete click is marked so BarcodeUnitName_Click consumes it instead of opening
            ' the search, and clearing reuses the Delete key path.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            BarcodeUnitName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Using search As New FrmSearch
        ' Only units of the current item are listed, with UnitKmia shown in the extra fixed column
        ' beside the unit name.
        search.Query = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5 FROM TblUnity WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing)
        search.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        search.GridView1.Columns.ColumnByName("colCol5").Visible = True
        search.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
        search.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        search.ShowDialog()
        If search.ReturnedNo <> Nothing Then
            Me.BarcodeUnitID.Text = search.ReturnedNo
            Me.BarcodeUnitName.Text = search.ReturnedName
            ' Focus moves to Altol when GroupControlCysarex is shown, otherwise straight to the
            ' barcode field.
            If Me.GroupControlCysarex.Visible Then
                Me.Altol.Select()
            Else
                Me.ItemBarcode.Select()
            End If
        End If
        End Using
    End Sub

    Private Sub BarcodeUnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles BarcodeUnitName.KeyDown
        ' The search opens on Up or Down, or on Enter when StopAutoSelectUnity is 1 and the unit
        ' text is empty; Enter with "Box" typed does nothing here.
        If ((ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And (BarcodeUnitName.Text.Trim = "")) Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            BarcodeUnitName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            ' Clearing happens only when the text is not directly editable; in Standard style Back
            ' and Delete edit the text normally.
            If CType(Me.BarcodeUnitName.Properties, RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Me.BarcodeUnitID.Text = ""
                Me.BarcodeUnitName.Text = ""
            End If
        End If
    End Sub

    Private Sub BarcodeUnitName_Click(sender As Object, e As EventArgs) Handles BarcodeUnitName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If CType(Me.BarcodeUnitName.Properties, RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            BarcodeUnitName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The reorder-limit label includes the default unit name, or drops it when no default unit is
    ''' set.
    ''' </summary>
    Private Sub TextChanged_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DefultUnitName.TextChanged
        If DefultUnitName.Text = "" Then
            LabelItemMelsavelLow.Text = "حد الطلب :"
        Else
            LabelItemMelsavelLow.Text = "حد الطلب - [ " & DefultUnitName.Text & " ] :"
        End If
    End Sub

    Private Sub ItemAlraqmAltejary_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemStoreName.ButtonClick, ItemModel.ButtonClick, ItemNote.ButtonClick, ItemCarModel.ButtonClick, ItemMadeYear.ButtonClick, ItemCarName.ButtonClick, ItemPartNumber.ButtonClick, ItemAlraqmAltejary.ButtonClick, ItemSecondName.ButtonClick, ItemAlmaqas.ButtonClick, ItemGlassColor.ButtonClick, ItemGlassType.ButtonClick
        ' One picker serves all these combos: the control's Name is used as the TblItem column to
        ' list distinct values from, and its Tag as the column caption.
        Dim Combo As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(Combo) Then Exit Sub
        Using search As New FrmSearch
        search.Query = "SELECT DISTINCT i=0, no=0, " & Combo.Name & " AS name FROM TblItem WHERE " & Combo.Name & " IS NOT NULL AND " & Combo.Name & "<>'' "
        search.GridView1.Columns.ColumnByName("colName").Caption = Combo.Tag
        search.ShowDialog()
        ' An empty ReturnedName means nothing was picked, so the combo keeps its text.
        If search.ReturnedName <> "" Then
            Combo.Text = search.ReturnedName
            Combo.Select()
        End If
        End Using
    End Sub

    Private Sub ItemAlraqmAltejary_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemStoreName.KeyDown, ItemModel.KeyDown, ItemNote.KeyDown, ItemCarModel.KeyDown, ItemMadeYear.KeyDown, ItemCarName.KeyDown, ItemPartNumber.KeyDown, ItemAlraqmAltejary.KeyDown, ItemSecondName.KeyDown, ItemAlmaqas.KeyDown, ItemGlassColor.KeyDown, ItemGlassType.KeyDown
        Dim Combo As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(Combo) Then Exit Sub
        ' Same opening rule as the barcode unit: Up or Down, or Enter with StopAutoSelectUnity
        ' equal to 1 and an empty combo.
        If ((ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And (Combo.Text.Trim = "")) Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            ' The combo is passed as sender so the shared picker knows which column to query; the
            ' event args are not used there.
            ItemAlraqmAltejary_ButtonClick(sender, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If CType(Combo.Properties, RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Combo.Text = ""
            End If
        End If
    End Sub

    Private Sub ItemAlraqmAltejary_Click(sender As Object, e As EventArgs) Handles ItemStoreName.Click, ItemModel.Click, ItemNote.Click, ItemCarModel.Click, ItemMadeYear.Click, ItemCarName.Click, ItemPartNumber.Click, ItemAlraqmAltejary.Click, ItemSecondName.Click, ItemAlmaqas.Click, ItemGlassColor.Click, ItemGlassType.Click
        Dim Combo As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(Combo) Then Exit Sub
        If CType(Combo.Properties, RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemAlraqmAltejary_ButtonClick(sender, Nothing)
        End If
    End Sub

    Private Sub Sar_Leave(sender As Object, e As EventArgs) Handles ItemSarJJ.Leave, UnitSar.Leave, ItemSarJ.Leave, ItemSar.Leave
        Dim TXT As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If IsNothing(TXT) Then Exit Sub
        ' The trimmed text is passed through CalcQema and written back through OBJ.ToDec with the
        ' "n3" format.
        TXT.Text = OBJ.ToDec(CalcQema(TXT.Text.Trim), "n3")
        ' In car-system mode leaving ItemSarJJ moves focus on to CarIDNo.
        If TXT.Name = ItemSarJJ.Name AndAlso ProgDr("SystemEdit_Car") = 1 Then
            CarIDNo.Select()
        End If
    End Sub

    Private Sub Kmia_Leave(sender As Object, e As EventArgs) Handles UnitKmia.Leave
        Dim TXT As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If IsNothing(TXT) Then Exit Sub
        ' The quantity field uses the fixed "0.000" format instead of "n3".
        TXT.Text = OBJ.ToDec(CalcQema(TXT.Text.Trim), "0.000")
    End Sub

    Private Sub _Enter(sender As Object, e As EventArgs) Handles ItemSarJJ.Enter, UnitSar.Enter, ItemSarJ.Enter, ItemSar.Enter, UnitKmia.Enter
        Dim TXT As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        ' Selecting all on entry lets typing replace the whole value.
        TXT.Select()
        TXT.SelectAll()
    End Sub

    Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        ' All seven sub-grids are reloaded without waiting on every tab change, whichever tab was
        ' chosen; only the focus target below depends on the tab.
        RunItemRefreshWithoutWaiting(FillUnity(""))
        RunItemRefreshWithoutWaiting(FillBarcode(""))
        RunItemRefreshWithoutWaiting(FillSlahiaDate(""))
        RunItemRefreshWithoutWaiting(FillStore(""))
        RunItemRefreshWithoutWaiting(FillSerialNumber(""))
        RunItemRefreshWithoutWaiting(FillItemGift(""))
        RunItemRefreshWithoutWaiting(FillItemNisba(""))

        If XtraTabControl1.SelectedTabPage.Name = XtraTabPageUnity.Name Then
            Me.UnitName.Select()
        ElseIf XtraTabControl1.SelectedTabPage.Name = XtraTabPageBarcode.Name Then
            If Me.GroupControlCysarex.Visible Then
                Me.Altol.Select()
            Else
                Me.ItemBarcode.Select()
            End If

        ElseIf XtraTabControl1.SelectedTabPage.Name = XtraTabPageStore.Name Then
            Me.GridControl5.Select()
        ElseIf XtraTabControl1.SelectedTabPage.Name = XtraTabPageItemNisba.Name Then
            Me.GridControlItemNisba.Select()
        End If
    End Sub

    Private Sub XtraTabControlItem_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControlItem.SelectedPageChanged
        ' The command panel switches mode before the context is prepared.
        ApplyItemMasterCommandPanelMode(XtraTabControlItem.SelectedTabPage Is XtraTabPageItemMaster)
        If XtraTabControlItem.SelectedTabPage Is XtraTabPageItemMaster Then
            ' A context left by a shortcut is kept; opening the master tab directly gets a
            ' DirectManagement context on the category section.
            If _itemMasterContext Is Nothing Then
                _itemMasterContext = New ItemMasterEntryContext With {
                    .Origin = FrmItemMasterEntryOrigin.DirectManagement,
                    .RequestedSection = UcItemMasterSection.Category,
                    .ReturnPage = If(_lastItemPage, XtraTabPageMain),
                    .SourceEditor = Nothing
                }
            End If
            ' The management control gets the connection and user on every entry, before host
            ' options are applied and the requested section is shown.
            UcItemMasterManagement1.ConnectionString = ItemMasterConnectionString
            UcItemMasterManagement1.SaveUser = CLng(OBJ.ToDec(User, Nothing))
            ApplyItemMasterHostOptions()
            UcItemMasterManagement1.SelectSection(_itemMasterContext.RequestedSection)
        Else
            ' Leaving for any other page records it as the return page and drops the context, so
            ' the next direct entry starts fresh.
            _lastItemPage = XtraTabControlItem.SelectedTabPage
            _itemMasterContext = Nothing
        End If

        ' Focus goes to the item name on the main page or the tree name on the other info page;
        ' other pages keep their default focus.
        If XtraTabControlItem.SelectedTabPage.Name = XtraTabPageMain.Name Then
            Me.ItemName.Select()
            ItemName.SelectAll()
        ElseIf XtraTabControlItem.SelectedTabPage.Name = XtraTabPageSolteNixMontajInfo.Name Then
            Me.ItemTreeName.Select()
        End If
    End Sub

End Class
