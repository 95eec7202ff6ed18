' Event handlers for the item form's barcode panel, unit pickers and item filter editors. Saving a
' barcode checks the form's fields, generates a padded barcode from the item ID when asked to,
' looks up who owns the barcode, then updates, inserts or rejects it. After a save or delete, it
' recomputes the item's default barcode, writes a user history entry and refreshes the list
' through FillBarcode. Keyboard handlers chain focus through the dimension and pack fields and
' send Enter to the save handlers. The filter group and classification editors share the
' _refreshingItemFilterEditors flag, which keeps changes they make to each other from re-running
' their handlers.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' AddDefaultBarcode is False for a button click and True from the Enter key path, which lets
    ''' an empty barcode box produce a generated barcode. Without it, an empty box does nothing.
    ''' </summary>
    Private Sub BtnSaveBarcode_Click(sender As Object, e As EventArgs, Optional ByVal AddDefaultBarcode As Boolean = False) Handles BtnSaveBarcode.Click
        If AddDefaultBarcode = True OrElse ItemBarcode.Text.Trim <> "" Then
            ' AllowItemChildMutation is given False here and True in the delete handler. When it
            ' refuses, the save stops before any field is checked.
            If Not AllowItemChildMutation(False) Then
                Exit Sub
            End If
            If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب اختيار الصنف اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If OBJ.ToDec(BarcodeUnitID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب اختيار الوحدة اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' An empty barcode is generated only when no existing row is selected (BarcodeID is 0)
            ' and the call asked for a default. In every other empty case the handler exits
            ' without a message.
            If ItemBarcode.Text.Trim = "" Then
                If OBJ.ToDec(BarcodeID.Text, Nothing) = 0 AndAlso AddDefaultBarcode = True AndAlso OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then
                    ' Pads the item ID with zeros to at least five characters. For example, "7"
                    ' becomes "00007" and "42" becomes "00042". IDs of five or more digits get one
                    ' leading zero, so "12345" becomes "012345".
                    If ItemID.Text.Length = 1 Then
                        ItemBarcode.Text = "0000" & ItemID.Text
                    ElseIf ItemID.Text.Length = 2 Then
                        ItemBarcode.Text = "000" & ItemID.Text
                    ElseIf ItemID.Text.Length = 3 Then
                        ItemBarcode.Text = "00" & ItemID.Text
                    ElseIf ItemID.Text.Length = 4 Then
                        ItemBarcode.Text = "0" & ItemID.Text
                    ElseIf ItemID.Text.Length >= 5 Then
                        ItemBarcode.Text = "0" & ItemID.Text
                    End If
                Else
                    Exit Sub
                End If
            End If
            Dim Cysarex As String = ""
            ' Checks across all items which item owns the trimmed barcode. The parameter is
            ' NVarChar with size -1, which is nvarchar(max), so long barcodes are not truncated in
            ' the comparison.
            Dim ExistingBarcodeTable As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT TOP(1) ItemID FROM dbo.TblBarcode WHERE ItemBarcode=@barcode",
                                                                                            {New SqlClient.SqlParameter("@barcode", SqlDbType.NVarChar, -1) With {.Value = ItemBarcode.Text.Trim}}, 30)
            ' Zero stands for "no owner found", which the branch below depends on. It is never a
            ' real ItemID because ItemID 0 was already rejected above.
            Dim ExistingBarcodeItemID As Object = If(ExistingBarcodeTable.Rows.Count = 0, 0D, OBJ.ToDec(ExistingBarcodeTable.Rows(0)("ItemID"), Nothing))
            ' There are three outcomes. If another item owns the barcode, the save is rejected. If
            ' this item owns it and no row is selected, the user is sent to edit that row. If this
            ' item owns it and a row is selected, that row is updated. A barcode found nowhere
            ' updates the selected row, or is inserted as a new row when no row is selected.
            If ExistingBarcodeItemID <> 0 Then
                If ExistingBarcodeItemID <> OBJ.ToDec(ItemID.Text, Nothing) Then
                    XtraMessageBox.Show("رقم الباركود هذا موجود مسبقاً للصنف رقم: [ " & ExistingBarcodeItemID & " ], الرجاء التأكد", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    If GroupControlCysarex.Visible Then
                        Altol.Select() : Altol.SelectAll()
                    Else
                        ItemBarcode.Select()
                    End If
                    Exit Sub
                Else
                    ' When ShowAlbaad is 1, the length, width, height and pack values are added to
                    ' the history text so the audit entry records them.
                    If ProgDr("ShowAlbaad") = 1 Then Cysarex = " الطول: " & Altol.Text & " - العرض: " & Alard.Text & " - الإرتفاع: " & Alertefa.Text & " – الحزمة: " & Alhozma.Text & ""
                    If OBJ.ToDec(BarcodeID.Text, Nothing) = 0 Then
                        XtraMessageBox.Show("رقم الباركود هذا مسجل مسبقاً لهذا الصنف. انقر مرتين على سطره في القائمة لتعديله.", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ItemBarcode.Select()
                        Exit Sub
                    Else
                        If OBJ.ToDec(BarcodeID.Text, Nothing) <> 0 Then
                            ' Updates the selected TblBarcode row by its BarcodeID. The form
                            ' itself is passed in as the source of the values. On error the
                            ' handler shows the failure and exits before writing any history.
                            ERR = OBJ.UpdateRowByTableName("TblBarcode", "BarcodeID", BarcodeID.Text, Me, False, False, Nothing)
                            If ERR <> "" Then
                                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbNewLine & ERR.Trim, "FrmItem.BtnSaveBarcode_Click", Me, MessageBoxIcon.Error) : Exit Sub
                            End If
                        End If
                        Dim strSave As String = "تعديل الباركود: [ " & ItemBarcode.Text & " ]  في الصنف: [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  إلى " & ItemBarcode.Text.Trim & Cysarex & "  عند الساعة: " & Now & " "
                        Call SetUserHistory(0, 0, "تعديل باركود", strSave)
                    End If
                End If
            Else
                ' With no owner found, a selected row (non-zero BarcodeID) is updated in place.
                ' Otherwise a new TblBarcode row is inserted from the form.
                If OBJ.ToDec(BarcodeID.Text, Nothing) <> 0 Then
                    ERR = OBJ.UpdateRowByTableName("TblBarcode", "BarcodeID", BarcodeID.Text, Me, False, False, Nothing)
                Else
                    ERR = OBJ.AddNewRowByTableName("TblBarcode", Me, False, Nothing)
                End If
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbNewLine & ERR.Trim, "FrmItem.BtnSaveBarcode_Click", Me, MessageBoxIcon.Error) : Exit Sub
                End If
                ' The item's default barcode is reset to a barcode of this item with no pack
                ' value. If there is none, the subquery yields NULL. The first such barcode by
                ' BarcodeID is used.
                Dim SqlUpdateNewDefaultBarcode As String = "UPDATE TblItem SET DefultItemBarcode=(SELECT TOP(1) ItemBarcode FROM TblBarcode WHERE ItemID=TblItem.ItemID AND (Alhozma IS NULL OR Alhozma='') ORDER BY BarcodeID) WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing) & " "
                ' The default-barcode result is appended to ERR after the save error was checked.
                ' Whatever it returns is not shown to the user here.
                ERR &= vbNewLine & OBJ.SqlCommand(SqlUpdateNewDefaultBarcode, False)
                If ProgDr("ShowAlbaad") = 1 Then Cysarex = " الطول: " & Altol.Text & " - العرض: " & Alard.Text & " - الإرتفاع: " & Alertefa.Text & " – الحزمة: " & Alhozma.Text & ""
                Dim strSave As String = "إضافة الباركود: [ " & ItemBarcode.Text & Cysarex & " ]  إلى الصنف: [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
                Call SetUserHistory(0, 0, "إضافة باركود", strSave)
            End If
            ' FillBarcode("") is the same refresh the new-barcode button runs. Focus then returns
            ' to the first dimension field or the barcode box, ready for the next entry.
            RunItemRefreshWithoutWaiting(FillBarcode(""))
            If GroupControlCysarex.Visible Then
                Altol.Select()
            Else
                ItemBarcode.Select()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected barcode row after confirmation. It then recomputes the item's default
    ''' barcode, logs the deletion and refreshes the list.
    ''' </summary>
    Private Sub BtnDeleteBarcode_Click(sender As Object, e As EventArgs) Handles BtnDeleteBarcode.Click
        If Not AllowItemChildMutation(True) Then
            Exit Sub
        End If
        ' With no row selected there is nothing to delete, so the panel is just refreshed.
        If OBJ.ToDec(BarcodeID.Text, Nothing) = 0 Then RunItemRefreshWithoutWaiting(FillBarcode("")) : Exit Sub
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
            XtraMessageBox.Show("يجب اختيار الصنف اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
        ERR = OBJ.DeleteRowByTableName("TblBarcode", "BarcodeID", OBJ.ToDec(BarcodeID.Text, Nothing), Me, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbNewLine & ERR.Trim, "FrmItem.BtnDeleteBarcode_Click", Me, MessageBoxIcon.Error) : Exit Sub
        End If
        ' Runs after the delete, so a deleted barcode that was the default is replaced by the
        ' first remaining pack-less barcode, or NULL if none remain.
        Dim SqlUpdateNewDefaultBarcode As String = "UPDATE TblItem SET DefultItemBarcode=(SELECT TOP(1) ItemBarcode FROM TblBarcode WHERE ItemID=TblItem.ItemID AND (Alhozma IS NULL OR Alhozma='') ORDER BY BarcodeID) WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing) & " "
        ERR = OBJ.SqlCommand(SqlUpdateNewDefaultBarcode, False)
        ' A failure here is reported, but the handler does not exit: the history entry and the
        ' refresh still run.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbNewLine & ERR.Trim, "FrmItem.BtnDeleteBarcode_Click", Me, MessageBoxIcon.Error)
        End If
        ' ItemBarcode.Text still holds the deleted barcode, because the refresh only happens after
        ' this line.
        Dim strSave As String = "حذف الباركود: [ " & ItemBarcode.Text & " ]  من الصنف: [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
        Call SetUserHistory(0, 0, "حذف باركود", strSave)
        RunItemRefreshWithoutWaiting(FillBarcode(""))
        If GroupControlCysarex.Visible Then
            Altol.Select()
        Else
            ItemBarcode.Select()
        End If
    End Sub

    Private Sub BtnNew_Barcode_Click(sender As Object, e As EventArgs) Handles BtnNew_Barcode.Click
        RunItemRefreshWithoutWaiting(FillBarcode(""))
    End Sub

    ''' <summary>
    ''' Clears the pack value and then runs the same refresh as the new-barcode button.
    ''' </summary>
    Private Sub BtnClearAlhozmaNo_Click(sender As Object, e As EventArgs) Handles BtnClearAlhozmaNo.Click
        Alhozma.Text = ""
        BtnNew_Barcode_Click(Nothing, Nothing)
    End Sub
    Private Sub ItemBarcode_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemBarcode.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' When dimensions are off or their group is hidden, Enter saves at once with
            ' AddDefaultBarcode True, so an empty box gets a generated barcode. Otherwise focus
            ' moves on to the pack field so dimensions can be entered first.
            If ProgDr("ShowAlbaad") = 0 OrElse GroupControlCysarex.Visible = False Then BtnSaveBarcode_Click(Nothing, Nothing, True) : Exit Sub
            Alhozma.Select()
        End If
    End Sub

    ''' <summary>
    ''' One handler serves four fields. Aladad triggers it, but its value is not part of the test
    ''' below.
    ''' </summary>
    Private Sub Altol_TextChanged(sender As Object, e As EventArgs) Handles Alertefa.TextChanged, Alard.TextChanged, Altol.TextChanged, Aladad.TextChanged
        ' Applies only when ShowAlbaad is not 1 and the dimension group is visible. In that case
        ' the plain save button is disabled while any of length, width or height is non-zero, and
        ' enabled when all three are zero.
        If Not ProgDr("ShowAlbaad") = 1 AndAlso GroupControlCysarex.Visible = True Then
            If Not (OBJ.ToDec(Altol.Text, Nothing) = 0 And OBJ.ToDec(Alard.Text, Nothing) = 0 And OBJ.ToDec(Alertefa.Text, Nothing) = 0) Then
                BtnSaveBarcode.Enabled = False
            Else
                BtnSaveBarcode.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Backspace in an empty field moves focus backward: Aladad to Alertefa, Alertefa to Alard,
    ''' Alard to Altol, Altol to Alhozma, and Alhozma back to Altol. Each step selects all text in
    ''' the target field.
    ''' </summary>
    Private Sub Aladad_KeyDown(sender As Object, e As KeyEventArgs) Handles Aladad.KeyDown
        If e.KeyCode = Keys.Back AndAlso Alertefa.Text.Trim = "" Then
            Alertefa.Select() : Alertefa.SelectAll()
            Exit Sub
        End If
        ' With dimensions enabled, Enter here saves through BtnSaveAlbaadBarcode_Click, passing
        ' True as its third argument.
        If e.KeyCode = Keys.Enter AndAlso ProgDr("ShowAlbaad") = 1 Then
            BtnSaveAlbaadBarcode_Click(Nothing, Nothing, True)
            Exit Sub
        End If
    End Sub
    Private Sub Alertefa_KeyDown(sender As Object, e As KeyEventArgs) Handles Alertefa.KeyDown
        If e.KeyCode = Keys.Back AndAlso Alertefa.Text.Trim = "" Then
            Alard.Select() : Alard.SelectAll()
            Exit Sub
        End If
    End Sub
    Private Sub Alard_KeyDown(sender As Object, e As KeyEventArgs) Handles Alard.KeyDown
        If e.KeyCode = Keys.Back AndAlso Alard.Text.Trim = "" Then
            Altol.Select() : Altol.SelectAll()
            Exit Sub
        End If
    End Sub
    Private Sub Altol_KeyDown(sender As Object, e As KeyEventArgs) Handles Altol.KeyDown
        If e.KeyCode = Keys.Back AndAlso Altol.Text.Trim = "" Then
            Alhozma.Select() : Alhozma.SelectAll()
            Exit Sub
        End If
    End Sub
    Private Sub Alhozma_KeyDown(sender As Object, e As KeyEventArgs) Handles Alhozma.KeyDown
        If e.KeyCode = Keys.Back AndAlso Alhozma.Text.Trim = "" Then
            Altol.Select() : Altol.SelectAll()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' On leaving a dimension field, its text is evaluated with CalcQema and converted to a
    ''' decimal. A result of zero empties the field instead of showing 0.
    ''' </summary>
    Private Sub FatoraKmia_Leave(sender As Object, e As EventArgs) Handles Alertefa.Leave, Alard.Leave, Altol.Leave
        Dim Txt As TextEdit = TryCast(sender, TextEdit)
        If Not IsNothing(Txt) Then
            Dim MyResult As Object = OBJ.ToDec(CalcQema(Txt.Text.Trim), "0.00")
            If MyResult <> 0 Then Txt.Text = MyResult Else Txt.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Opens the search dialog over the distinct non-empty unit names in TblUnity. The name is
    ''' copied back only if one was returned, so cancelling leaves the field unchanged.
    ''' </summary>
    Private Sub UnitName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles UnitName.ButtonClick
        Dim FrmSearchClass As New FrmSearch
        FrmSearchClass.Query = "SELECT DISTINCT i=0, no=0, UnitName AS name FROM TblUnity WHERE UnitName IS NOT NULL AND UnitName<>'' "
        FrmSearchClass.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        FrmSearchClass.ShowDialog()
        If FrmSearchClass.ReturnedName <> "" Then
            UnitName.Text = FrmSearchClass.ReturnedName
            UnitName.Select()
        End If
        FrmSearchClass.Dispose()
    End Sub

    Private Sub UnitName_1_KeyDown(sender As Object, e As KeyEventArgs) Handles UnitName.KeyDown
        ' And binds tighter than Or in VB. The test reads as (StopAutoSelectUnity is 1, the key is
        ' Enter and the text is empty) or the key is Up or the key is Down. So Up or Down always
        ' opens the search.
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And UnitName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            UnitName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' When the editor is not in standard text style, Back or Delete clears the whole name
            ' instead of removing one character. A partial unit name cannot be left behind.
            If UnitName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                UnitName.Text = ""
            End If
        End If
    End Sub
    Private Sub UnitName_Click(sender As Object, e As EventArgs) Handles UnitName.Click
        If UnitName.Properties.TextEditStyle <> TextEditStyles.Standard Then UnitName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub DefultUnitName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles DefultUnitName.ButtonClick
        ' Does the same search as UnitName_ButtonClick but fills DefultUnitName instead.
        Dim FrmSearchClass As New FrmSearch With {.Query = "SELECT DISTINCT i=0, no=0, UnitName AS name FROM TblUnity WHERE UnitName IS NOT NULL AND UnitName<>'' "}
        FrmSearchClass.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        FrmSearchClass.ShowDialog()
        If FrmSearchClass.ReturnedName <> "" Then
            DefultUnitName.Text = FrmSearchClass.ReturnedName
            DefultUnitName.Select()
        End If
        FrmSearchClass.Dispose()
    End Sub
    Private Sub DefultUnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles DefultUnitName.KeyDown
        ' Has the same condition shape as UnitName_1_KeyDown, but here it only exits and opens no
        ' search.
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And DefultUnitName.Text = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then Exit Sub
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If DefultUnitName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                DefultUnitName.Text = ""
            End If
        End If
    End Sub
    Private Sub DefultUnitName_Click(sender As Object, e As EventArgs) Handles DefultUnitName.Click
        If DefultUnitName.Properties.TextEditStyle <> TextEditStyles.Standard Then DefultUnitName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub ItemFilterGroupName_EditValueChanged(sender As Object, e As EventArgs) Handles ItemFilterGroupName.EditValueChanged
        ' Returns early while the editors are being reset in code, so clearing the classification
        ' below does not re-enter these handlers.
        If _refreshingItemFilterEditors Then Return

        Dim PreviousGroupID As Long? = NullableMasterID(ItemFilterGroupID)
        Dim SelectedGroup As VelratoItemFilterGroupLookup = FindFilterGroupByName(ItemFilterGroupName.Text)
        Dim CurrentGroupID As Long? = Nothing
        If SelectedGroup IsNot Nothing Then CurrentGroupID = SelectedGroup.FilterGroupID
        ' The group ID text follows the name. A typed name that matches no group leaves the ID
        ' empty.
        ItemFilterGroupID.Text = If(CurrentGroupID.HasValue, CurrentGroupID.Value.ToString, "")

        ' The classification is cleared only when the group ID actually changed or the name was
        ' emptied. For example, switching from group 3 to group 5 clears it, while retyping the
        ' name of group 3 keeps it.
        If Not NullableIDsEqual(PreviousGroupID, CurrentGroupID) OrElse ItemFilterGroupName.Text.Trim = "" Then
            Try
                _refreshingItemFilterEditors = True
                ItemFilterClassificationID.Text = ""
                ItemFilterClassificationName.Text = ""
                RefreshFilterClassificationItems(CurrentGroupID)
            Finally
                _refreshingItemFilterEditors = False
            End Try
        End If
    End Sub

    Private Sub ItemFilterClassificationName_EditValueChanged(sender As Object, e As EventArgs) Handles ItemFilterClassificationName.EditValueChanged
        If _refreshingItemFilterEditors Then Return

        Dim SelectedClassification As VelratoItemFilterClassificationLookup = FindFilterClassificationByName(ItemFilterClassificationName.Text)
        Dim SelectedGroupID As Long? = NullableMasterID(ItemFilterGroupID)
        ' A classification name is accepted only if it belongs to the currently selected group. A
        ' matching name under another group leaves the ID empty.
        If SelectedClassification IsNot Nothing AndAlso Nullable.Equals(SelectedClassification.FilterGroupID, SelectedGroupID) Then
            ItemFilterClassificationID.Text = SelectedClassification.FilterClassificationID.ToString
        Else
            ItemFilterClassificationID.Text = ""
        End If
    End Sub

    Private Sub ItemFilterGroupName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ItemFilterGroupName.ButtonClick
        ' The delete button clears both group and classification, because a classification has no
        ' meaning without its group.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ItemFilterGroupName.Text = ""
            ItemFilterGroupID.Text = ""
            ItemFilterClassificationName.Text = ""
            ItemFilterClassificationID.Text = ""
        Else
            ItemFilterGroupName.ShowPopup()
        End If
    End Sub

    Private Sub ItemFilterClassificationName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ItemFilterClassificationName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ItemFilterClassificationName.Text = ""
            ItemFilterClassificationID.Text = ""
        ElseIf ItemFilterGroupName.Text.Trim = "" Then
            XtraMessageBox.Show("اختر المجموعة أولاً.", "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ItemFilterGroupName.Select()
        Else
            ItemFilterClassificationName.ShowPopup()
        End If
    End Sub

    Private Sub ItemFilterEditor_MouseUp(sender As Object, e As MouseEventArgs) Handles ItemFilterGroupName.MouseUp, ItemFilterClassificationName.MouseUp
        ' Only a right click opens the context menu. The editor that was clicked is stored in
        ' _itemFilterContextEditor as the target of the menu's actions.
        If e.Button <> MouseButtons.Right Then Return
        _itemFilterContextEditor = TryCast(sender, Control)
        Dim Context As Tuple(Of Boolean, Long, String, Boolean) = CurrentItemFilterContext()
        If Context Is Nothing Then Exit Sub
        ' No context or no permission to change the item's child data means no menu is shown.
        If Not IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(), UserDr, False) Then Exit Sub

        ' Item4 sets the toggle caption: when it is True the menu offers to stop the filter,
        ' otherwise to activate it.
        MenuToggleItemFilter.Caption = If(Context.Item4, "إيقاف", "تنشيط")
        ItemFilterContextMenu.ShowPopup(_itemFilterContextEditor.PointToScreen(e.Location))
    End Sub

End Class
