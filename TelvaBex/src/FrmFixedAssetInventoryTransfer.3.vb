' Fills the form's account and depreciation fields from the fixed asset type that is currently
' selected, and screens keystrokes typed into the useful-life field. LoadTypeDefaults runs one
' query for the type row with a display label per account, then pushes each account ID and label
' pair, the default useful life and the salvage value into their editors.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports ZaldaTor.Modules
Imports System.Data
Partial Public Class FrmFixedAssetInventoryTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub LoadTypeDefaults()
        Dim typeId As Long = FendaTraedAssetUiSupport.LongValue(FixedAssetTypeID)
        ' A zero type ID ends the method here and leaves every editor as it was.
        If typeId = 0 Then Exit Sub
        ' Each subquery builds a label from TreeNum, a hyphen and TreeName, so number 1201 with
        ' name Cars gives "1201-Cars". Rows whose Del is 1 are skipped, and a NULL Del counts as
        ' 0.
        Dim sql As String = _
           "SELECT fat.*, " & _
           "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.AssetTreeID) AS AssetTreeName, " & _
           "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.AccumDepTreeID) AS AccumDepTreeName, " & _
           "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.DepExpenseTreeID) AS DepExpenseTreeName, " & _
           "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.GainTreeID) AS GainTreeName, " & _
           "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.LossTreeID) AS LossTreeName, " & _
           "(SELECT TOP(1) CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName FROM TblTree t WHERE t.TreeID=fat.InventoryTreeID) AS InventoryTreeName " & _
           "FROM TblFixedAssetType fat WHERE fat.FixedAssetTypeID=" & typeId & " AND ISNULL(fat.Del,0)<>1"

        Dim dt As DataTable = OBJ.GetDataTable(sql)
        ' Returning no table or no row also leaves every editor unchanged.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub

        Dim r As DataRow = dt.Rows(0)

        ' Each call passes an ID editor, its name editor, the row's ID and the row's label.
        ' Convert.ToString turns a NULL label into an empty string.
        SetAccountEditorIfPresent(AssetTreeID, AssetTreeName, _
           FendaTraedAssetService.ToLong(r("AssetTreeID")), Convert.ToString(r("AssetTreeName")))
        SetAccountEditorIfPresent(AccumDepTreeID, AccumDepTreeName, _
           FendaTraedAssetService.ToLong(r("AccumDepTreeID")), Convert.ToString(r("AccumDepTreeName")))
        SetAccountEditorIfPresent(DepExpenseTreeID, DepExpenseTreeName, _
           FendaTraedAssetService.ToLong(r("DepExpenseTreeID")), Convert.ToString(r("DepExpenseTreeName")))
        SetAccountEditorIfPresent(GainTreeID, GainTreeName, _
           FendaTraedAssetService.ToLong(r("GainTreeID")), Convert.ToString(r("GainTreeName")))
        SetAccountEditorIfPresent(LossTreeID, LossTreeName, _
           FendaTraedAssetService.ToLong(r("LossTreeID")), Convert.ToString(r("LossTreeName")))
        SetAccountEditorIfPresent(InventoryTreeID, InventoryTreeName, _
           FendaTraedAssetService.ToLong(r("InventoryTreeID")), Convert.ToString(r("InventoryTreeName")))

        ' When a row is found, these lines replace any useful life and salvage value the user has
        ' already entered.
        UsefulLifeMonths.Text = FendaTraedAssetService.ToInt(r("DefaultUsefulLifeMonths")).ToString()
        SalvageValue.EditValue = FendaTraedAssetService.ToDecimalSafe(r("DefaultSalvageValue"))
    End Sub
    Private Sub IntegerText_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles UsefulLifeMonths.KeyPress
        ' Handles keystrokes for UsefulLifeMonths only, passing 0 as the third argument.
        OBJ.AllowDicemal(sender, e, 0)
    End Sub
End Class
