' Provides item-form handlers for price checks, copying an item, currency and smart-device
' pickers, merging one item into another, marble and slab tools, and the online-store tab. Several
' handlers reload the grid or barcodes through RunItemRefreshWithoutWaiting after they change
' data. Merging uses SelectMergeItem to fill the source and target editors, and
' btn_save_dameg_Click reads those editors. The store control is created once, on the first Shown,
' and is then kept in step with ItemID and the item image.
Imports DevExpress.XtraEditors

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm


    Private Sub BtnSarPayLessCost_Click(sender As Object, e As EventArgs) Handles BtnSarPayLessCost.Click
        ' A failure to show or close the wait form is swallowed, so the grid refresh still runs.
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        Catch : End Try
        ' Column and find filters are cleared so that only the price condition decides which rows
        ' appear.
        GridView1.ClearColumnsFilter()
        GridView1.ClearFindFilter()
        ' A row matches when any of the three price columns is nonzero and not above ItemCost. For
        ' example, ItemSar 5 with cost 8 matches, but ItemSar 0 with cost 8 does not unless
        ' ItemSarJ or ItemSarJJ qualifies.
        Dim Condition As String = " AND ( (ItemSar<=ItemCost AND ItemSar<>0) OR (ItemSarJ<=ItemCost AND ItemSarJ<>0) OR (ItemSarJJ<=ItemCost AND ItemSarJJ<>0) ) "
        RunItemRefreshWithoutWaiting(FillGrid(Condition))
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
        Catch : End Try
    End Sub
    Private Sub BtnCopyFatora_Click(sender As Object, e As EventArgs) Handles BtnCopyFatora.Click
        PrepareSimilarItemForCreate()
    End Sub
    Private Sub PrepareSimilarItemForCreate()
        ' Only the ID and code are cleared, so the other fields stay filled as a template for the
        ' new item.
        ItemID.Text = ""
        ItemCode.Text = ""
        RefreshEffectiveCodeSeries()
        ItemCode.Select()
    End Sub
    Private Sub ComboBoxEdit1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SmartDeviceName.SelectedIndexChanged
        If SmartDeviceName.SelectedItem IsNot Nothing Then
            Dim selectedDevice As String = SmartDeviceName.SelectedItem.ToString()
            ' The dictionary indexer throws if the selected name is not a key in DevicesDict.
            Dim deviceID As String = DevicesDict(selectedDevice)
            SmartDeviceID.Text = deviceID
        End If
    End Sub

    Private Sub btn_search_item_damg_Click(sender As Object, e As EventArgs) Handles BtnSearchItem_Ori.Click, BtnSearchItem_Dameg.Click
        If sender Is BtnSearchItem_Dameg Then
            SelectMergeItem(ItemID_Dameg, ItemName_Damag)
        ElseIf sender Is BtnSearchItem_Ori Then
            SelectMergeItem(ItemID_Ori, ItemName_Ori)
        End If
    End Sub
    Private Sub SelectMergeItem(idEditor As DevExpress.XtraEditors.TextEdit, nameEditor As DevExpress.XtraEditors.TextEdit)
        Dim searchConnectionString = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        ' The returned predicate is checked after the dialog closes and again just before writing.
        ' The selection is applied only if it still holds then, including the connection captured
        ' here still being open.
        Dim canAcceptSelection = VelratoItemPickerEditorSupport.CaptureSelectionGuard(nameEditor, Function() VelratoSqlConnectionStateGuard.IsOpen(searchConnectionString), idEditor)

        TempFrmSearchItem.ItemID = 0
        TempFrmSearchItem.RememberStateKey = "FrmItem"
        TempFrmSearchItem.ShowDialog()
        If Not canAcceptSelection() Then Return
        ' A picked ID of 0 means the dialog was closed without a choice.
        Dim selectedItemID As Long = OBJ.ToDec(TempFrmSearchItem.ItemID)
        If selectedItemID = 0 Then Return

        ' The name is read back from TblItem rather than from the dialog, so an ID with no row is
        ' reported instead of applied.
        Dim itemLookup = OBJ.GetDataTable("SELECT ItemName FROM TblItem WHERE ItemID=" & selectedItemID)
        If itemLookup Is Nothing OrElse itemLookup.Rows.Count = 0 Then
            XtraMessageBox.Show("عذراً... الرجاء التأكد من بيانات الصنف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim selectedItemName = Convert.ToString(itemLookup.Rows(0)("ItemName"))
        If Not String.IsNullOrWhiteSpace(selectedItemName) AndAlso canAcceptSelection() Then
            idEditor.Text = selectedItemID.ToString()
            nameEditor.Text = selectedItemName
        End If
    End Sub
    Private Sub btn_save_dameg_Click(sender As Object, e As EventArgs) Handles BtnSave_Dameg.Click
        ' The merge stops silently when AllowItemChildMutation refuses.
        If Not AllowItemChildMutation(True) Then
            Return
        End If

        Dim SourceID As Long = OBJ.ToDec(ItemID_Dameg.Text)
        Dim TargetID As Long = OBJ.ToDec(ItemID_Ori.Text)
        ' Blank or non-positive IDs and empty names end the handler without a message.
        If SourceID <= 0 OrElse TargetID <= 0 OrElse ItemName_Damag.Text.Trim = "" OrElse ItemName_Ori.Text.Trim = "" Then
            Return
        End If

        If SourceID = TargetID Then
            XtraMessageBox.Show("لا يمكن اختيار الصنف نفسه للدمج.", "الدمج", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        If XtraMessageBox.Show("هل تريد دمج [ " & SourceID & " - " & ItemName_Damag.Text.Trim & " ] في [ " & TargetID & " - " & ItemName_Ori.Text.Trim & " ] ؟" & vbCrLf & "سيتم الاحتفاظ بالباركودات وأرقام الوحدات وتاريخ الحركات، وإيقاف سجل الصنف المدمج مع حفظ مرجعه.",
                               "تأكيد الدمج", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        ' The button is disabled during the merge to block a second click, and Finally re-enables
        ' it even when the merge throws.
        BtnSave_Dameg.Enabled = False
        Try
            SilaItemMergeService.Merge(ItemMasterConnectionString, SourceID, TargetID, OBJ.ToDec(User), Nothing)
            XtraMessageBox.Show("تم دمج الصنفين وحفظ الباركودات والوحدات بنجاح.", "الدمج", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The merge tab is cleared, then the grid is reloaded with an empty condition.
            BtnNew_Dameg_Click(Nothing, Nothing)
            RunItemRefreshWithoutWaiting(FillGrid(""))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.btn_save_dameg_Click", Me, ex.Message, MessageBoxIcon.Error, "")
        Finally
            BtnSave_Dameg.Enabled = True
        End Try
    End Sub
    Private Sub BtnNew_Dameg_Click(sender As Object, e As EventArgs) Handles BtnNew_Dameg.Click
        OBJ.ClearControls(XtraTabPageDamg, "CLEAR")
    End Sub
    Private Sub CurrName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemCurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' A Delete key press is simulated so clearing follows the same path as the keyboard.
            CurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If ItemCurrName.ReadOnly Then Exit Sub
        ' Columns are aliased to i, no, name, Col5 and Col6, the names FrmSearch binds to the
        ' colName, colCol5 and colCol6 grid columns.
        Dim f As New FrmSearch With {.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"}
        f.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
        f.GridView1.Columns.ColumnByName("colCol5").Visible = True
        f.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
        f.GridView1.Columns.ColumnByName("colCol5").Width = 80
        f.GridView1.Columns.ColumnByName("colCol6").Visible = True
        f.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
        f.GridView1.Columns.ColumnByName("colCol6").Width = 80
        f.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        f.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        f.ShowDialog()
        ' ReturnedNo 0 means nothing was picked, and then the current currency is kept.
        If f.ReturnedNo <> 0 Then
            ItemCurrID.Text = f.ReturnedNo
            ItemCurrName.Text = f.ReturnedName
            ' A warning label is shown whenever the chosen currency differs from SysCurrID.
            If OBJ.ToDec(ItemCurrID.Text) <> SysCurrID Then
                LabelCurrName.Text = "الأسعار بـعمـلة [ " & ItemCurrName.Text.Trim & " ], للتأكيـد!!"
            Else
                LabelCurrName.Text = ""
            End If
        End If
    End Sub
    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemCurrName.KeyDown
        ' The Up and Down keys open the currency picker instead of moving the selection.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Backspace and Delete clear the currency only when the editor is not in Standard,
            ' free-typing, style.
            If ItemCurrName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ItemCurrID.Text = ""
                ItemCurrName.Text = ""
                LabelCurrName.Text = ""
            End If
        End If
    End Sub
    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles ItemCurrName.Click
        ' After a delete-button click, this click is consumed so the picker does not open right
        ' after the clear.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If ItemCurrName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            CurrName_ButtonClick(Nothing, Nothing)
        End If

    End Sub
    Private Sub CurrID_TextChanged(sender As Object, e As EventArgs) Handles ItemCurrID.TextChanged
        Dim BC As Color
        ' A non-system currency is marked with a dark gray background on the name editor.
        If OBJ.ToDec(ItemCurrID.Text) <> SysCurrID Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(ItemCurrName, Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(ItemCurrName, BC)
            LabelCurrName.Text = ""
        End If
        If OBJ.ToDec(ItemCurrID.Text) = SysCurrID Then BC = ItemCurrName.BackColor
    End Sub
    Private Sub RefreshSlabEditorButton(sender As Object, e As EventArgs) Handles Me.Shown
        ' The slab editor button appears only when the ShowAlbaad setting equals 1.
        BtnSlabEditor.Visible = (ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("ShowAlbaad")) = 1)
        RefreshMarbleCatalogButton()
        ApplyMarbleWastePercentField()
    End Sub
    Private Sub RefreshMarbleCatalogButton()
        Dim canShowCatalog As Boolean
        ' Any exception while checking marble support or permission hides the catalog button.
        Try
            canShowCatalog = OBJ IsNot Nothing AndAlso
                OBJ.SQLconn IsNot Nothing AndAlso
                SilaMarbleRuntime.IsEnabled(OBJ.SQLconn.ConnectionString) AndAlso
                SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False)
        Catch
            canShowCatalog = False
        End Try

        BtnMarbleCatalog.Visible = canShowCatalog
    End Sub
    Private Sub OpenMarbleCatalog(sender As Object, e As EventArgs) Handles BtnMarbleCatalog.Click
        Dim currentItemID = OBJ.ToDec(ItemID.Text)
        ' A positive item ID with ItemType index 1 opens the catalog on that item, and any other
        ' case opens it with 0.
        If currentItemID > 0 AndAlso ItemType.SelectedIndex = 1 Then
            SilaMarbleTools.ShowCatalog(Me, CLng(currentItemID))
        Else
            SilaMarbleTools.ShowCatalog(Me, 0L)
        End If
    End Sub
    Private Sub OpenSlabEditor(sender As Object, e As EventArgs) Handles BtnSlabEditor.Click
        ' These guards repeat the visibility rule and block re-entry while the editor is open.
        If ProgDr Is Nothing Then Return
        If OBJ.ToDec(ProgDr("ShowAlbaad")) <> 1 Then Return
        If OBJ.ToDec(ItemID.Text) = 0 Then Return
        If Not BtnSlabEditor.Enabled Then Return

        BtnSlabEditor.Enabled = False
        Try
            FrmSlabEditor.Open(Me, OBJ.ToDec(ItemID.Text), ItemName.Text)
        Finally
            BtnSlabEditor.Enabled = True
        End Try
        ' Barcodes are reloaded after the slab editor closes.
        RunItemRefreshWithoutWaiting(FillBarcode(""))

    End Sub


    Private Sub StoreItemPageVisibility(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Load and Shown both set tab visibility, but only Shown builds the store control.
        XtraTabPageStoreOnline.PageVisible = VelratoStoreAvailability.IsAvailable
    End Sub

    Private Sub StoreItemShown(sender As Object, e As EventArgs) Handles Me.Shown
        XtraTabPageStoreOnline.PageVisible = VelratoStoreAvailability.IsAvailable
        ' The storeItem Nothing check makes sure the control is created and hooked only once.
        If VelratoStoreAvailability.IsAvailable AndAlso storeItem Is Nothing Then
            SilaStoreDesktop.TryAction(
                Sub()
                    storeItem = New SilaStoreItemControl(SilaStoreDesktop.Repository())
                    XtraTabPageStoreOnline.Controls.Add(storeItem)
                    ' Image changes made in the store control reload the picture on this form.
                    AddHandler storeItem.ImagesChanged, AddressOf ReloadItemImage
                    RefreshStoreItem()
                End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Each change of ItemID reloads the store control for the new item.
    ''' </summary>
    Private Sub StoreItemChanged(sender As Object, e As EventArgs) Handles ItemID.TextChanged
        If storeItem IsNot Nothing Then RefreshStoreItem()
    End Sub

    Private Sub RefreshStoreItem()
        If VelratoStoreAvailability.IsAvailable AndAlso storeItem IsNot Nothing Then
            SilaStoreDesktop.TryAction(
                Sub() storeItem.LoadItem(OBJ.ToDec(ItemID.Text)))
        End If
    End Sub

    Private Function StoreSaveHook() As Action(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, Long)
        ' Nothing is returned when the store is unavailable or its control was never built.
        If Not VelratoStoreAvailability.IsAvailable Then Return Nothing
        Return If(storeItem Is Nothing, Nothing, storeItem.SaveHook())
    End Function

    Private Sub ReloadItemImage()
        ' The parameter is passed as a name/value pair in one object array.
        Dim imageTable As DataTable = SilaStoreDesktop.Repository().Read("SELECT CONVERT(varbinary(max),ItemImage) Bytes FROM dbo.TblItem WHERE ItemID=@id", New Object() {"@id", CLng(OBJ.ToDec(ItemID.Text))})
        Dim oldImage As Image = ItemImage.Image
        If imageTable.Rows.Count = 0 OrElse IsDBNull(imageTable.Rows(0)("Bytes")) Then
            ItemImage.Image = Nothing
        Else
            Using imageStream As New IO.MemoryStream(CType(imageTable.Rows(0)("Bytes"), Byte()))
                Using loadedImage As Image = Image.FromStream(imageStream)
                    ' The image is copied into a new Bitmap because GDI+ images need their source
                    ' stream to stay open, and this stream is disposed here.
                    ItemImage.Image = New Bitmap(loadedImage)
                End Using
            End Using
        End If
        ' The previous image is disposed only after the new one is assigned.
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub
End Class
