' Lets a user pick a fixed asset and post its direct sale or disposal with a date, proceeds
' amount, proceeds account and note. The grid lists every asset not marked deleted;
' double-clicking a row copies it into the inputs. Asset and account pickers share one pattern: a
' hidden ID editor holds the key and a combo editor shows the name, kept in step by the set and
' clear helpers. After a successful post the grid is reloaded so it shows the asset's updated
' figures.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports TelvaBex.TelvaBexModule.OBJ

Public Class FrmFixedAssetDisposal
    Const PermissionName As String = "BarFixedAssetDisposal"
    Private Sub FrmFixedAssetDisposal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When access is refused the load simply stops, leaving inputs uninitialised; only a
        ' schema failure closes the form.
        If Not FendaTraedAssetUiSupport.CheckFixedAssetFormAccess(Me, PermissionName, True) Then Exit Sub
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then
            Me.Close()
            Exit Sub
        End If
        ' Default input state: today's date, zero proceeds, and both lookups cleared so their ID
        ' editors hold 0.
        SaleDate.EditValue = Date.Today
        ProceedsAmount.Value = 0
        FendaTraedAssetUiSupport.ClearLookupEditor(FixedAssetID, FixedAssetName)
        ClearAccountEditor(ProceedsTreeID, ProceedsTreeName)
        LoadAssets()
        ' The classification identity uses zero for both ids and an empty second value, since no
        ' document exists before posting.
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor, Function() New VelratoDocumentClassificationIdentity("assetmovement", 0L, 0L), Function() "", Nothing, New Control() {SaleNote, ClassificationEditor.DocumentClassification})
    End Sub

    Private Sub LoadAssets()
        ' The display name falls back to the ID when AssetCode is null or empty, so asset 42 with
        ' no code named Truck shows as 42-Truck. A null Del counts as not deleted, and the newest
        ' IDs come first.
        Dim sql As String = "SELECT fa.FixedAssetID, ISNULL(NULLIF(fa.AssetCode,N''),CONVERT(nvarchar,fa.FixedAssetID)) + N'-' + fa.AssetName AS FixedAssetName, fa.AssetName, fa.AssetStatus, fa.CapitalizedCost, fa.DisposedCost, fa.AccumulatedDepreciation, fa.CurrentBookValue, fa.AssetTreeID, (SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.AssetTreeID) AS AssetTreeName, fa.AccumDepTreeID, (SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.AccumDepTreeID) AS AccumDepTreeName, fa.GainTreeID, (SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.GainTreeID) AS GainTreeName, fa.LossTreeID, (SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fa.LossTreeID) AS LossTreeName FROM TblFixedAsset fa WHERE ISNULL(fa.Del,0)<>1 ORDER BY fa.FixedAssetID DESC"
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, GetDataTable(sql))
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        LoadAssets()
    End Sub

    Private Sub BtnPost_Click(sender As Object, e As EventArgs) Handles BtnPost.Click
        Dim id As Long = FendaTraedAssetUiSupport.LongValue(FixedAssetID)
        ' An ID of 0 means no asset is chosen, so nothing happens and no message is shown.
        If id = 0 Then Exit Sub
        If XtraMessageBox.Show("هل تريد ترحيل بيع/استبعاد الأصل؟", "بيع أصل", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        Dim saleDateValue As Date = FendaTraedAssetUiSupport.DateValue(SaleDate, Date.Today)
        Dim proceeds As Decimal = FendaTraedAssetUiSupport.DecValue(ProceedsAmount)
        Dim proceedsTree As Long = FendaTraedAssetUiSupport.LongValue(ProceedsTreeID)
        ' The classification level is sent only when labels are enabled; otherwise -1 is passed.
        Dim res As FendaTraedAssetPostResult = FendaTraedAssetPostingService.PostDirectSale(id, saleDateValue, proceeds, proceedsTree, SaleNote.Text, If(SilaDocumentClassification.LabelEnabled(), CInt(ClassificationEditor.Level), -1))
        If Not res.Success Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", res.ErrorMessage, "FrmFixedAssetDisposal.BtnPost_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        XtraMessageBox.Show("تم ترحيل البيع بقيد رقم: " & CStr(res.QaidID), "بيع أصل", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Classification is reset after success, but the chosen asset, proceeds and account stay
        ' in the inputs.
        ClassificationEditor.Level = SilaDocumentClassificationLevel.Normal
        LoadAssets()
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        FendaTraedAssetUiSupport.PrintGrid(GridControl1, Text)
    End Sub

    Private Sub LoadFocusedRowIntoInputs()
        ' A negative handle means no data row is focused, such as an empty grid.
        If GridView1.FocusedRowHandle < 0 Then Exit Sub
        Dim assetId As Long = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetID"))
        Dim assetName As String = FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetName")
        FendaTraedAssetUiSupport.SetLookupEditor(FixedAssetID, FixedAssetName, assetId, assetName)
        ' This replaces any note the user typed with a fixed prefix plus the asset name.
        SaleNote.Text = "بيع أصل ثابت: " & FendaTraedAssetUiSupport.FocusedValue(GridView1, "AssetName")
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        If Not FendaTraedAssetUiSupport.IsGridRowDoubleClick(sender, e) Then Exit Sub
        LoadFocusedRowIntoInputs()
    End Sub

    Private Sub FixedAssetName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FixedAssetName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' The delete button is routed through KeyDown with the Delete key so it follows the
            ' same clearing rules as the keyboard.
            FixedAssetName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        PickAsset()
    End Sub

    Private Sub FixedAssetName_KeyDown(sender As Object, e As KeyEventArgs) Handles FixedAssetName.KeyDown
        FendaTraedAssetUiSupport.HandleLookupEditorKeyDown(FixedAssetID, FixedAssetName, e, AddressOf PickAsset)
    End Sub

    Private Sub FixedAssetName_Click(sender As Object, e As EventArgs) Handles FixedAssetName.Click
        FendaTraedAssetUiSupport.HandleLookupEditorClick(FixedAssetName, AddressOf PickAsset)
    End Sub

    Private Sub PickAsset()
        FendaTraedAssetUiSupport.SelectLookupNameInto(FixedAssetID, FixedAssetName, FendaTraedAssetUiSupport.AssetLookupSql(), FendaTraedAssetUiSupport.FixedAssetLookupKind.Asset, "بحث الأصول")
    End Sub

    Private Sub ProceedsTreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ProceedsTreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ProceedsTreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        PickProceedsAccount()
    End Sub

    Private Sub ProceedsTreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles ProceedsTreeName.KeyDown
        HandleAccountEditorKeyDown(ProceedsTreeID, ProceedsTreeName, e)
    End Sub

    Private Sub ProceedsTreeName_Click(sender As Object, e As EventArgs) Handles ProceedsTreeName.Click
        PickProceedsAccount()
    End Sub

    Private Sub PickProceedsAccount()
        ' The search dialog is modal; a TreeID of 0 after it closes means nothing was picked, so
        ' the current account is kept.
        Dim frm As New FrmSearchTree
        frm.Text = "بحث الحسابات"
        frm.ChildOnly = False
        frm.ShowDialog()
        If frm.TreeID <> 0 Then
            SetAccountEditor(ProceedsTreeID, ProceedsTreeName, frm.TreeID, frm.TreeName)
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' A treeId of 0 blanks the name even when treeName is given, so the name never shows without a
    ''' key.
    ''' </summary>
    Private Sub SetAccountEditor(ByVal idEdit As BaseEdit, ByVal nameEdit As ComboBoxEdit, ByVal treeId As Long, ByVal treeName As String)
        If idEdit IsNot Nothing Then
            idEdit.EditValue = treeId
        End If
        If nameEdit IsNot Nothing Then
            If treeId = 0 Then
                nameEdit.Text = ""
            Else
                nameEdit.Text = treeName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resetting the ID to 0 is what makes BtnPost send 0 as the proceeds account.
    ''' </summary>
    Private Sub ClearAccountEditor(ByVal idEdit As BaseEdit, ByVal nameEdit As ComboBoxEdit)
        If idEdit IsNot Nothing Then
            idEdit.EditValue = 0
        End If
        If nameEdit IsNot Nothing Then
            nameEdit.Text = ""
        End If
    End Sub

    Private Sub HandleAccountEditorKeyDown(ByVal idEdit As BaseEdit, ByVal nameEdit As ComboBoxEdit, ByVal e As KeyEventArgs)
        If nameEdit Is Nothing OrElse e Is Nothing Then Exit Sub
        ' AndAlso binds tighter than OrElse, so the picker opens for Enter on an empty name, or
        ' for Up or Down at any time. Enter with text such as 1001-Cash does nothing here.
        If e.KeyCode = Keys.Enter AndAlso nameEdit.Text.Trim() = "" OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            PickProceedsAccount()
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ' In Standard style the name is free text, so Backspace and Delete are left to edit it
            ' normally. In any other style they clear both the ID and the name.
            If nameEdit.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ClearAccountEditor(idEdit, nameEdit)
                e.Handled = True
            End If
        End If
    End Sub
End Class
