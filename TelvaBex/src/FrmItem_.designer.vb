Imports DevExpress.XtraEditors

Partial Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents LabelControl50 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemKham3Wazn As ComboBoxEdit
    Friend WithEvents ItemKham1Wazn As ComboBoxEdit
    Friend WithEvents MontajNote As TextEdit
    Friend WithEvents MontajColor3 As ComboBoxEdit
    Friend WithEvents MontajColor1 As ComboBoxEdit
    Friend WithEvents MontajColor2 As ComboBoxEdit
    Friend WithEvents MontajColor5 As ComboBoxEdit
    Friend WithEvents MontajColor4 As ComboBoxEdit
    Friend WithEvents BtnBarcodeCreator As DevExpress.XtraEditors.SimpleButton
    Private WithEvents ItemKham1 As ComboBoxEdit
    Friend WithEvents colItemTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham2Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham1Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham3Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemTadlee As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSenf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltol As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlertefa As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSharehaAltol As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSharehaAlard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemMasaha As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemForma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAdadInForma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemClolorCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKlasheh As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajColor1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajColor2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajColor3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajColor4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajColor5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemTaglef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemTransfer As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SpinTaqreep As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents MarbleWastePercent As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelMarbleWastePercent As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemOnPay As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents colDefultItemBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ChSelectAllItem As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents XtraTabPageGift As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridControl7 As DevExpress.XtraGrid.GridControl
End Class
