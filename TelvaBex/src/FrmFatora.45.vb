' Handles the produced-item section of the invoice form and the item shortcut tools. The search
' button checks that both stores are set, then opens TempFrmSearchItem. Before the dialog opens,
' it captures a selection guard, and it applies the pick only while that guard still allows it.
' Applying the pick fills the produced-item fields and calls GetMontajTarkeba, which can save the
' item's component rows and refresh the grid. Removal deletes the saved movement row, writes user
' history, then clears the fields, refills the grid and calls EditTblFatora. The shortcut button
' either toggles a docked panel or opens FrmShortCut, and items chosen in the panel go through
' EnqueueUserSelectedItem.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnEntajSearchItem_Click(sender As Object, e As EventArgs) Handles BtnEntajSearchItem.Click

        ' In batch manufacturing mode the button switches to the products tab and raises an "Add"
        ' product action instead of using the single-item picker.
        If IsManufacturingBatchUiActive Then
            XtraTabControl1.SelectedTabPage = _manufacturingProductsPage
            ManufacturingProductActionRequested(Nothing, New VelratoManufacturingProductActionEventArgs("Add", Nothing))
            Return
        End If

        ' The material store is required first: ClearItemDetails(False) runs, the store picker
        ' opens, and the search stops if the store is still zero afterwards.
        If OBJ.ToDec(StoreID.Text) = 0 Then
            XtraMessageBox.Show("الرجـاء إختـيار مخزن المواد أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ClearItemDetails(False)
            StoreName_ButtonClick(Nothing, Nothing)
            If OBJ.ToDec(StoreID.Text) = 0 Then Exit Sub
        End If

        ' The production store is picked without a message when missing, and the search dialog is
        ' filtered by this store rather than the material store.
        If OBJ.ToDec(EntajStoreID.Text) = 0 Then
            EntajStoreName_ButtonClick(Nothing, Nothing)
            If OBJ.ToDec(EntajStoreID.Text) = 0 Then Exit Sub
        End If

        TempFrmSearchItem.StoreID.Text = EntajStoreID.Text
        TempFrmSearchItem.StoreName.Text = EntajStoreName.Text
        TempFrmSearchItem.DocumentType_Sheet = DocumentType_Sheet
        TempFrmSearchItem.AllowFatoraItemGroupSheet = Sheet_AllowFatoraItemGroupSheet <> 0
        TempFrmSearchItem.RememberStateKey = Nothing
        Dim capturedDocumentType = DocumentType_Sheet
        Dim capturedConnectionString = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        ' The guard gets the name editor, four related controls and a callback. The callback
        ' combines the captured connection string and document type with the live sheet value,
        ' FatoraID and grid row count. The function it returns is called after the dialog to
        ' decide whether the pick may be applied.
        Dim itemPickerNavigationAllowed = VelratoItemPickerEditorSupport.CaptureSelectionGuard(
            EntajItemName,
            Function()
                Return CanClearProductionItemPickerForNavigation(
                    capturedConnectionString,
                    OBJ.ToDec(DocumentType_Sheet, Nothing),
                    OBJ.ToDec(FatoraID.Text),
                    GridView1.RowCount,
                    capturedDocumentType)
            End Function,
            {EntajItemID, EntajUnitID, StoreID, EntajStoreID})

        ' Resetting ItemID to 0 means a cancelled dialog leaves 0, so no earlier pick is
        ' reapplied.
        TempFrmSearchItem.ItemID = 0
        PlaceItemSearchAtInvoice(TempFrmSearchItem)
        TempFrmSearchItem.ShowDialog(Me)

        If itemPickerNavigationAllowed() = True Then
            If TempFrmSearchItem.ItemID <> 0 Then

                Dim Code As Object = OBJ.ToDec(TempFrmSearchItem.ItemID)
                ' The join keeps only the unit marked UnitDefult=1, so an item with no default
                ' unit counts as not found.
                Dim dt As DataTable = OBJ.GetDataTable("SELECT * FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 ) WHERE a.ItemID=N'" & Code & "'")
                If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
                    XtraMessageBox.Show("هذا الصنف غير موجود, الرجاء التأكد من رقم الصنف", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                Dim Row As DataRow = dt.Rows(0)
                Dim itemName = Convert.ToString(Row("ItemName"))
                Dim unitName = Convert.ToString(Row("UnitName"))
                Dim itemType = Convert.ToString(Row("ItemType"))
                Dim unitID = Convert.ToString(Row("UnitID"))
                Dim unitKmia = Convert.ToString(Row("UnitKmia"))

                ' The pick is written only when the name, the unit name, a nonzero UnitID and a
                ' positive UnitKmia are all present, and the guard is asked a second time just
                ' before writing.
                If Not String.IsNullOrWhiteSpace(itemName) AndAlso Not String.IsNullOrWhiteSpace(unitName) AndAlso OBJ.ToDec(Row("UnitID")) <> 0 AndAlso OBJ.ToDec(Row("UnitKmia")) > 0 AndAlso
                        itemPickerNavigationAllowed() = True Then
                    ClearProductionItemPickerInputs()
                    EntajItemID.Text = Code.ToString
                    EntajItemName.Text = itemName
                    EntajItemType.Text = itemType
                    EntajUnitID.Text = unitID
                    EntajUnitName.Text = unitName
                    EntajUnitKmia.Text = unitKmia
                    ' The invoice quantity starts at 1, and EntajKmia is one unit times its factor
                    ' with three decimals; for example, UnitKmia 12 gives 12.000.
                    EntajFatoraKmia.Text = "1.000"
                    EntajKmia.Text = CDec(OBJ.ToDec(EntajUnitKmia.Text)).ToString("0.000")
                    CaptureConfirmedProductionQuantity()

                    ' Component insertion is offered for a quantity of 1, matching the starting
                    ' invoice quantity.
                    GetMontajTarkeba(OBJ.ToDec(EntajItemID.Text), 1)

                    EntajFatoraKmia.Select()
                    EntajFatoraKmia.SelectAll()
                End If

            End If
        End If
    End Sub

    Public Sub GetMontajTarkeba(TempMontajItemID As Long, Optional TempEntajKmia As Decimal = 1)

        ' Nothing is done in batch mode or for item 0. Otherwise every TblTarkeba row whose
        ' MontajID is this item is read, together with its item name, product name and item cost
        ' from TblItem.
        If IsManufacturingBatchUiActive Then Exit Sub
        If TempMontajItemID = 0 Then Exit Sub
        Dim SqlStr As String = "SELECT a.*, a.kmia AS KmiaNisba, a.ItemKmia AS ItemKmiaNisba, " &
                                "(SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName, " &
                                "(SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.MontajID) AS MontajName, " &
                                "(SELECT TOP(1) ItemCost FROM TblItem WHERE ItemID=a.ItemID) AS ItemCost " &
                                "FROM TblTarkeba a WHERE MontajID=" & TempMontajItemID

        Dim dt As DataTable = OBJ.GetDataTable(SqlStr)

        ' When FormType_Number is 14, an invoice whose grid already has rows is left unchanged, so
        ' components are only inserted into an empty grid.
        If FormType_Number = 14 Then
            If GridView1.RowCount > 0 Then Exit Sub
        End If
        If dt.Rows.Count > 0 Then
            If XtraMessageBox.Show("هـل تريد إدراج تركيبة المنتج ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
            SaveFatoraWithTarkeba(DocumentType_Sheet, dt, TempMontajItemID, TempEntajKmia)
            ' For form type 14 with a saved invoice, the recipe is reloaded through the posting
            ' service. It uses the production unit, unit factor, invoice quantity and material
            ' store. Integrated expense documents also copy expense template defaults, and then
            ' the grid is fully refreshed.
            If FormType_Number = 14 Then
                If OBJ.ToDec(FatoraID.Text) > 0 Then
                    SilaInvoiceDocumentPostingService.ReloadRecipe(OBJ.SQLconn.ConnectionString, OBJ.ToDec(FatoraID.Text), DocumentType_Sheet, TempMontajItemID, OBJ.ToDec(EntajUnitID.Text), OBJ.ToDec(EntajUnitKmia.Text), OBJ.ToDec(EntajFatoraKmia.Text), OBJ.ToDec(StoreID.Text), Nothing, Nothing)
                    If IsIntegratedExpenseDocument Then
                        CopyManufacturingExpenseTemplateDefaults(TempMontajItemID)
                    End If
                    FillGrid("", -1, False, FatoraGridRefreshMode.Full)
                End If
            End If
            ' The confirmed quantity is recorded again only when component rows existed and the
            ' user accepted them.
            CaptureConfirmedProductionQuantity()
        End If
    End Sub

    Public Sub ClearEntajItemDetails()
        OBJ.ClearControls(GroupEntaj, "CLEAR")
        EntajItemName.Select()

        ' A sheet-level production store takes priority, and its name editor is enabled only when
        ' there is no user row or the user's ChangeStore is nonzero.
        If Sheet_FatoraEntajStoreID <> 0 Then
            EntajStoreID.Text = Sheet_FatoraEntajStoreID
            EntajStoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & Sheet_FatoraEntajStoreID, "StoreName")
            EntajStoreName.Enabled = (UserDr Is Nothing OrElse OBJ.ToDec(UserDr("ChangeStore")) <> 0)
        Else
            ' Otherwise the user's own StoreID becomes the default when it is nonzero.
            If Not IsNothing(UserDr) AndAlso UserDr("StoreID") <> 0 Then
                EntajStoreID.Text = UserDr("StoreID")
                EntajStoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & UserDr("StoreID"), "StoreName")
            End If

            If Not IsNothing(UserDr) AndAlso UserDr("ChangeStore") = 0 Then
                ' Here UserDr is set and ChangeStore is 0, so the expression yields False and the
                ' store cannot be changed.
                EntajStoreName.Enabled = (UserDr Is Nothing OrElse OBJ.ToDec(UserDr("ChangeStore")) <> 0)
            Else
                EntajStoreName.Enabled = True
                ' When the store can be changed, a mismatched pair is reconciled: a name without
                ' an ID is cleared, and an ID without a name has its name looked up.
                If OBJ.ToDec(EntajStoreID.Text) = 0 And EntajStoreName.Text <> "" Then
                    EntajStoreID.Text = ""
                    EntajStoreName.Text = ""
                ElseIf OBJ.ToDec(EntajStoreID.Text) <> 0 And EntajStoreName.Text = "" Then
                    EntajStoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & OBJ.ToDec(EntajStoreID.Text), "StoreName")
                End If
            End If
        End If

        ' With a linked work order, AltahmelQema is refreshed from ReadAvailableWorkOrderLoading
        ' using three decimals.
        If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
            AltahmelQema.Text = ReadAvailableWorkOrderLoading.ToString("n3")
        End If

    End Sub

    Private Sub BtnEntajClearItemDetails_2_Click(sender As Object, e As EventArgs) Handles BtnEntajClearItemDetails_2.Click

        Dim IDNumber As Object = OBJ.ToDec(EntajIDNumber.Text)
        Dim ItemID As Object = OBJ.ToDec(EntajItemID.Text)
        Dim ItemName As String = EntajItemName.Text.Trim

        ' An unsaved invoice or an empty item only needs the fields cleared, since there is no
        ' stored row to delete.
        If ItemID = 0 Or OBJ.ToDec(FatoraID.Text) = 0 Then
            ClearEntajItemDetails()
            Exit Sub
        End If

        ' If the grid already has rows, only the fields are cleared and the stored product row
        ' stays, so deletion happens only for a saved invoice with an empty grid after the user
        ' confirms.
        If GridView1.RowCount > 0 Then
            ClearEntajItemDetails()
            Exit Sub
        End If

        If XtraMessageBox.Show("هـل تريد تأكيد حذف المنتج [ " & ItemName & " ] من فاتورة التصنيع ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
            Exit Sub
        End If

        ' The movement row is deleted by IDNumber. Any error text shows the failure dialog and
        ' stops before SetItemMelsavel, history logging or any refresh.
        ERR = RunInvoiceMovementCellSql("DELETE FROM TblFatoraHaraka WHERE IDNumber=" & IDNumber)
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                New InvalidOperationException(ERR),
                "FrmFatora.BtnEntajClearItemDetails_2_Click",
                Me,
                ERR,
                "")
            Exit Sub
        End If
        SetItemMelsavel(ItemID, 0, False)


        ' The history text records the item ID and name, the form title, the invoice number and
        ' the current time.
        Dim UserHistory = "إزالة المنتج: [ " & ItemID & " - " & ItemName & " ]  من [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة:  " & Now & "  "
        TelvaBexModule.SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "إزالة المنتج", UserHistory)

        ' The fields are cleared before the grid refill and EditTblFatora(1, False), so both run
        ' against an empty product section.
        ClearEntajItemDetails()
        FillGrid("", -1, False, FatoraGridRefreshMode.Full)
        EditTblFatora(1, False)

    End Sub

    Public Sub BtnShorCut_Click(sender As Object, e As EventArgs) Handles BtnShorCut.Click
        ' The docked panel is used only when the startup switch is on, the service is ready and
        ' HomeAssistantConfigured is false. Otherwise FrmShortCut opens non-modally in "Get" mode
        ' with a reference to this form, and nothing happens if it is already visible.
        If VelratoStartupPerformanceSwitches.ItemShortcutPanel AndAlso SilaItemShortcutService.IsReady() AndAlso Not SilaItemShortcutService.HomeAssistantConfigured() Then
            ToggleItemShortcutPanel()
            Exit Sub
        End If

        Dim openForm = Not FrmShortCut.Visible
        If openForm = True Then
            Dim ObjectClass As FrmFatora = Me
            FrmShortCut.OpenType = "Get"
            FrmShortCut.FatoraForm = ObjectClass
            FrmShortCut.FormBorderStyle = FormBorderStyle.FixedDialog
            FrmShortCut.Show(Me)
        End If
    End Sub

    Private Sub ToggleItemShortcutPanel()
        ' The toggle is skipped when the panel is missing or the form is being disposed.
        If ShortcutDockPanel Is Nothing OrElse IsDisposed OrElse Disposing Then Exit Sub

        Dim shouldShow = Not ShortcutDockPanel.Visible
        ShortcutDockPanel.Visible = shouldShow
        ShortcutSplitter.Visible = shouldShow
        If shouldShow Then
            EnsureShortcutSplitterBesideGrid()
            ItemShortcutPanel.SheetID = OBJ.ToDec(DocumentType_Sheet)
            ItemShortcutPanel.CanManage = UserDr Is Nothing OrElse OBJ.ToDec(UserDr("BarItem")) <> 0
            ItemShortcutPanel.ShowPrice = ItemShortcutPanelShowPrice()
            ' Items are reloaded only when the sheet differs from the last one loaded, and the
            ' sheet ID is stored before the asynchronous load starts.
            If _itemShortcutsLoadedSheetID <> ItemShortcutPanel.SheetID Then
                _itemShortcutsLoadedSheetID = ItemShortcutPanel.SheetID
                ItemShortcutPanel.ReloadAsync()
            End If
        End If
    End Sub

    Private Sub EnsureShortcutSplitterBesideGrid()
        Dim panelIndex = Controls.GetChildIndex(ShortcutDockPanel, False)
        Dim splitterIndex = Controls.GetChildIndex(ShortcutSplitter, False)
        ' Docked controls lay out from the highest child index down. Giving the splitter the
        ' panel's index pushes the panel one place higher, so the splitter docks after it, against
        ' its inner edge beside the grid.
        If panelIndex >= 0 AndAlso splitterIndex >= 0 AndAlso splitterIndex >= panelIndex Then
            Controls.SetChildIndex(ShortcutSplitter, panelIndex)
        End If
    End Sub

    Private Function ItemShortcutPanelShowPrice() As Boolean
        ' Prices show only for form types 1, 3, 5 and 14 to 18, and then only while the first
        ' FatoraSarType entry is selected.
        If FormType_Number <> 1 AndAlso FormType_Number <> 3 AndAlso FormType_Number <> 5 AndAlso
            FormType_Number <> 14 AndAlso FormType_Number <> 15 AndAlso FormType_Number <> 16 AndAlso
            FormType_Number <> 17 AndAlso FormType_Number <> 18 Then
            Return False
        Else
            Return FatoraSarType.SelectedIndex = 0
        End If
    End Function

    Private Sub ItemShortcutPanel_ItemChosen(itemId As Long) Handles ItemShortcutPanel.ItemChosen
        ' A chosen shortcut item goes through the same queue as other user selections instead of
        ' being applied directly.
        EnqueueUserSelectedItem(itemId)
    End Sub

End Class
