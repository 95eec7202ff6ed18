''' <summary>
''' Maintains fixed asset types. A grid lists the rows of TblFixedAssetType that are not
''' soft-deleted, and an input panel edits one type: its name, six linked accounts, a default useful
''' life, a salvage value and a note. Load checks access and the schema, clears the inputs and fills
''' the grid. Double-clicking a row copies it into the editors; Save sends them to
''' FendaTraedAssetService.SaveAssetType, then reloads the grid and clears the inputs. Each account
''' is a pair made of an id editor and a name combo, kept in step by SetAccountEditor and
''' ClearAccountEditor and matched by AccountIdEditor. Programmatic edits run inside
''' SaveStatus.BeginLoading, and SaveStatus reports new, loaded or saved afterwards.
''' </summary>
Public Class FrmFixedAssetType
    Private Const PermissionName As String = "BarFixedAssetTypes"

    Private Sub FrmFixedAssetType_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Access is checked before the schema. Only a failed schema check closes the form here; a
        ' failed access check just stops loading.
        If Not FendaTraedAssetUiSupport.CheckFixedAssetFormAccess(Me, PermissionName, True) Then Return
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then
            Me.Close()
            Return
        End If

        ' The id can only come from a grid row or be cleared, so a typed value cannot redirect a
        ' save or a delete.
        FixedAssetTypeID.Properties.ReadOnly = True
        ClearInputs()
        LoadData()
    End Sub

    Private Sub LoadData()
        ' Each account id is followed by a correlated subquery that builds "TreeNum-TreeName", so
        ' TreeNum 1201 and TreeName "Cash" give "1201-Cash". TOP(1) keeps the subquery scalar, and
        ' an id with no matching tree yields NULL. These aliases must match the column names that
        ' LoadFocusedRowIntoInputs reads.
        Dim treeColumns = String.Join(", ", {
            "fat.AssetTreeID",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.AssetTreeID) AS AssetTreeName",
            "fat.AccumDepTreeID",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.AccumDepTreeID) AS AccumDepTreeName",
            "fat.DepExpenseTreeID",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.DepExpenseTreeID) AS DepExpenseTreeName",
            "fat.GainTreeID",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.GainTreeID) AS GainTreeName",
            "fat.LossTreeID",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.LossTreeID) AS LossTreeName",
            "fat.InventoryTreeID",
            "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.InventoryTreeID) AS InventoryTreeName"
        })

        Dim selectColumns = String.Join(", ", {
            "fat.FixedAssetTypeID",
            "fat.TypeName",
            treeColumns,
            "fat.DefaultUsefulLifeMonths",
            "fat.DefaultSalvageValue",
            "fat.DefaultDepRateAnnual",
            "fat.TypeNote"
        })

        ' ISNULL(Del,0)<>1 hides soft-deleted rows but keeps rows whose Del is NULL. Rows are
        ' listed newest id first.
        Dim sql = "SELECT " & selectColumns & " FROM TblFixedAssetType fat WHERE ISNULL(fat.Del,0)<>1 ORDER BY fat.FixedAssetTypeID DESC"
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, OBJ.GetDataTable(sql))
    End Sub

    Private Sub ClearInputs()
        ' Every reset happens inside the loading scope, and ReportNew runs only after that scope
        ' is disposed.
        Using SaveStatus.BeginLoading()
            FixedAssetTypeID.Text = ""
            TypeName.Text = ""
            ClearAccountEditors()
            ' Useful life is set as text because its key presses are filtered by
            ' IntegerText_KeyPress. Salvage value is set through Value as a decimal.
            DefaultUsefulLifeMonths.Text = "0"
            DefaultSalvageValue.Value = 0D
            TypeNote.Text = ""
            TypeName.Focus()
        End Using
        SaveStatus.ReportNew()
    End Sub

    Private Sub ClearAccountEditors()
        ClearAccountEditor(AssetTreeID, AssetTreeName)
        ClearAccountEditor(AccumDepTreeID, AccumDepTreeName)
        ClearAccountEditor(DepExpenseTreeID, DepExpenseTreeName)
        ClearAccountEditor(GainTreeID, GainTreeName)
        ClearAccountEditor(LossTreeID, LossTreeName)
        ClearAccountEditor(InventoryTreeID, InventoryTreeName)
    End Sub

    Private Function ValidateInputs() As Boolean
        ' Only the type name is required. The accounts and the numeric defaults may stay zero.
        If TypeName.Text.Trim = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الرجاء إدخال اسم نوع الأصل", "أنواع الأصول", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TypeName.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ClearInputs()
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        LoadData()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If Not ValidateInputs() Then Return

        ' The operation token is taken before the save so that ReportSaved can be tied to this
        ' save.
        Dim saveOperation = SaveStatus.BeginOperation()
        ' The argument order must match SaveAssetType's parameters. The six account ids follow the
        ' same order as the grid columns.
        Dim msg = FendaTraedAssetService.SaveAssetType(
            FendaTraedAssetUiSupport.LongValue(FixedAssetTypeID),
            TypeName.Text,
            FendaTraedAssetUiSupport.LongValue(AssetTreeID),
            FendaTraedAssetUiSupport.LongValue(AccumDepTreeID),
            FendaTraedAssetUiSupport.LongValue(DepExpenseTreeID),
            FendaTraedAssetUiSupport.LongValue(GainTreeID),
            FendaTraedAssetUiSupport.LongValue(LossTreeID),
            FendaTraedAssetUiSupport.LongValue(InventoryTreeID),
            FendaTraedAssetUiSupport.IntValue(DefaultUsefulLifeMonths),
            FendaTraedAssetUiSupport.DecValue(DefaultSalvageValue),
            TypeNote.Text)
        ' A non-blank message counts as failure. In that case the inputs are kept and the grid is
        ' not reloaded, so the user can reread the record before retrying.
        If msg.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", msg, "FrmFixedAssetType.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
            Return
        End If

        SaveStatus.ReportSaved(saveOperation, "تم الحفظ")
        ' On success the grid is reloaded first, then the inputs are cleared for a new entry.
        LoadData()
        ClearInputs()
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Dim typeId = FendaTraedAssetUiSupport.LongValue(FixedAssetTypeID)
        ' A zero id means no row is loaded, so there is nothing to delete.
        If typeId = 0 Then Return
        If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد حذف نوع الأصل؟", "أنواع الأصول", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return

        ' The time is formatted as HH:mm:ss with the invariant culture so its text does not depend
        ' on the machine's locale. The date is formatted by SqlDate.
        Dim nowTime = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim setInfo = "Del=1, DeleteUser=" & FendaTraedAssetService.ToLong(User) & ", DeleteDate=" & FendaTraedAssetService.SqlDate(Date.Today) & ", DeleteTime='" & nowTime & "'"
        ' This is a soft delete: the row stays in the table, but LoadData filters it out by Del.
        ' Only numeric values and formatted date and time strings go into the statement.
        Dim sql = "UPDATE TblFixedAssetType SET " & setInfo & " WHERE FixedAssetTypeID=" & typeId
        Dim msg = OBJ.SqlCommand(sql, False)
        If msg.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", msg, "FrmFixedAssetType.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
        End If
        ' Reload and clear run even after a failure message, so the grid shows what the table
        ' actually holds.
        LoadData()
        ClearInputs()
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        FendaTraedAssetUiSupport.PrintGrid(GridControl1, Me.Text)
    End Sub

    Private Sub LoadFocusedRowIntoInputs()
        Using SaveStatus.BeginLoading()
            ' Returning inside Using still disposes the loading scope but skips ReportLoaded. With
            ' no focused row, neither the inputs nor the status change.
            If GridView1.FocusedRowHandle < 0 Then Return

            FixedAssetTypeID.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetTypeID")
            TypeName.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "TypeName")
            ' SetAccountEditor blanks the name whenever the converted id is 0, so a NULL name from
            ' the subquery never sits beside a real id.
            SetAccountEditor(AssetTreeID, AssetTreeName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "AssetTreeID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "AssetTreeName"))
            SetAccountEditor(AccumDepTreeID, AccumDepTreeName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "AccumDepTreeID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "AccumDepTreeName"))
            SetAccountEditor(DepExpenseTreeID, DepExpenseTreeName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "DepExpenseTreeID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "DepExpenseTreeName"))
            SetAccountEditor(GainTreeID, GainTreeName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "GainTreeID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "GainTreeName"))
            SetAccountEditor(LossTreeID, LossTreeName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "LossTreeID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "LossTreeName"))
            SetAccountEditor(InventoryTreeID, InventoryTreeName, FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "InventoryTreeID")), FendaTraedAssetUiSupport.FocusedValue(GridView1, "InventoryTreeName"))
            DefaultUsefulLifeMonths.Text = FendaTraedAssetService.ToInt(FendaTraedAssetUiSupport.FocusedValue(GridView1, "DefaultUsefulLifeMonths")).ToString
            DefaultSalvageValue.EditValue = FendaTraedAssetService.ToDecimalSafe(FendaTraedAssetUiSupport.FocusedValue(GridView1, "DefaultSalvageValue"))
            TypeNote.Text = FendaTraedAssetUiSupport.FocusedValue(GridView1, "TypeNote")
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Only double-clicks that IsGridRowDoubleClick accepts load the row, so other clicks on
        ' the grid leave the inputs untouched.
        If FendaTraedAssetUiSupport.IsGridRowDoubleClick(sender, e) Then LoadFocusedRowIntoInputs()
    End Sub

    Private Sub AccountName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles AssetTreeName.ButtonClick, AccumDepTreeName.ButtonClick, DepExpenseTreeName.ButtonClick, GainTreeName.ButtonClick, LossTreeName.ButtonClick, InventoryTreeName.ButtonClick
        ' The combo's delete button is marked and then replayed as a Delete key press, so it goes
        ' through the same clearing rule as the keyboard.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            AccountName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            ' Any other button opens the account search.
            PickAccount(CType(sender, DevExpress.XtraEditors.ComboBoxEdit))
        End If
    End Sub

    Private Sub AccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles AssetTreeName.KeyDown, AccumDepTreeName.KeyDown, DepExpenseTreeName.KeyDown, GainTreeName.KeyDown, LossTreeName.KeyDown, InventoryTreeName.KeyDown
        Dim nameEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
        HandleAccountEditorKeyDown(AccountIdEditor(nameEdit), nameEdit, e)
    End Sub

    Private Sub AccountName_Click(sender As Object, e As EventArgs) Handles AssetTreeName.Click, AccumDepTreeName.Click, DepExpenseTreeName.Click, GainTreeName.Click, LossTreeName.Click, InventoryTreeName.Click
        PickAccount(CType(sender, DevExpress.XtraEditors.ComboBoxEdit))
    End Sub

    ''' <summary>
    ''' A combo not mapped by AccountIdEditor is ignored.
    ''' </summary>
    Private Sub PickAccount(nameEdit As DevExpress.XtraEditors.ComboBoxEdit)
        Dim idEdit = AccountIdEditor(nameEdit)
        If idEdit Is Nothing Then Return

        Dim frm = New FrmSearchTree()
        frm.Text = "بحث الحسابات"
        ' The search dialog is modal, and ChildOnly is set to False before it is shown.
        frm.ChildOnly = False
        frm.ShowDialog()
        ' A TreeID of 0 means nothing was picked, so the current account stays. TreeID and
        ' TreeName are read before the dialog is disposed.
        If frm.TreeID <> 0 Then SetAccountEditor(idEdit, nameEdit, frm.TreeID, frm.TreeName)
        frm.Dispose()
    End Sub

    Private Function AccountIdEditor(nameEdit As DevExpress.XtraEditors.ComboBoxEdit) As DevExpress.XtraEditors.BaseEdit
        ' The mapping compares editors by reference. An unknown combo returns Nothing, which makes
        ' PickAccount return and makes the clear helpers skip the id editor.
        If nameEdit Is AssetTreeName Then Return AssetTreeID
        If nameEdit Is AccumDepTreeName Then Return AccumDepTreeID
        If nameEdit Is DepExpenseTreeName Then Return DepExpenseTreeID
        If nameEdit Is GainTreeName Then Return GainTreeID
        If nameEdit Is LossTreeName Then Return LossTreeID
        If nameEdit Is InventoryTreeName Then Return InventoryTreeID
        Return Nothing
    End Function

    Private Sub SetAccountEditor(idEdit As DevExpress.XtraEditors.BaseEdit, nameEdit As DevExpress.XtraEditors.ComboBoxEdit, treeId As Long, treeName As String)
        ' The id is stored even when it is zero. The name is blanked for zero, so a leftover name
        ' cannot appear without an id.
        If idEdit IsNot Nothing Then idEdit.EditValue = treeId
        If nameEdit IsNot Nothing Then
            If treeId = 0 Then
                nameEdit.Text = ""
            Else
                nameEdit.Text = treeName
            End If
        End If
    End Sub

    Private Sub ClearAccountEditor(idEdit As DevExpress.XtraEditors.BaseEdit, nameEdit As DevExpress.XtraEditors.ComboBoxEdit)
        If idEdit IsNot Nothing Then idEdit.EditValue = 0
        If nameEdit IsNot Nothing Then nameEdit.Text = ""
    End Sub

    Private Sub HandleAccountEditorKeyDown(idEdit As DevExpress.XtraEditors.BaseEdit, nameEdit As DevExpress.XtraEditors.ComboBoxEdit, e As KeyEventArgs)
        If nameEdit Is Nothing OrElse e Is Nothing Then Return

        ' Enter opens the search only while the text is empty. Up and Down always open it, and
        ' Handled stops the combo from acting on the key itself.
        If (e.KeyCode = Keys.Enter AndAlso nameEdit.Text.Trim = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            PickAccount(nameEdit)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ' Backspace and Delete clear both editors only when the combo is not in Standard text
            ' style. In Standard style the keys edit the text as usual and the id is kept.
            If nameEdit.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ClearAccountEditor(idEdit, nameEdit)
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub IntegerText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DefaultUsefulLifeMonths.KeyPress
        ' Key filtering for the months editor is passed to OBJ.AllowDicemal with 0 as its third
        ' argument. The saved value is still converted through IntValue.
        OBJ.AllowDicemal(sender, e, 0)
    End Sub
End Class
