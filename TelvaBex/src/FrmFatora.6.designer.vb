Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents DeviceFixType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DeviceCustomerMobile As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DeviceCustomerName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DeviceNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnPrintDeviceData As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSaveDeviceData As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddTreeName As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnEsal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colItemAlwasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnNewFatore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FatoraTalabyaType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents colItemAledafat As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnOpenChashDrawer As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TxtUserKhazenaQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnBarQaidTaswya As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colItemSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TalabyaID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SidePanelBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanelLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanelRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnInfo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnKashfHesab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExportSila As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl27 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToTreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ToTreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl29 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromTreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FromTreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl28 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnCostumPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CurrID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CurrSarf As DevExpress.XtraEditors.TextEdit
End Class
