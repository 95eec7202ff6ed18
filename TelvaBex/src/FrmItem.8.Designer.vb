Partial Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    '===============Form Elements Instances==================
    Friend WithEvents BtnNew_Dameg As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave_Dameg As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearchItem_Ori As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearchItem_Dameg As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ItemID_Ori As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemName_Ori As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LabelControl52 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl53 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemID_Dameg As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemName_Damag As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LabelControl58 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl59 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BarItemJard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents GroupControlCysarex As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl20 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Alertefa As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupControl21 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Alard As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupControl22 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Altol As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl60 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Alhozma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl61 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colAlhozma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAltol As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlertefa As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnNew_Barcode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BarcodeSale As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelItemLastSarShra As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemLastSarShra As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker
    Friend WithEvents colItemLastSarShra As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Aladad As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSaveAlbaadBarcode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClearAlhozmaNo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colBarcodeSaleStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SidePaneItem As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanelRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents BtnPrintHozmaCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ItemStopHaraka As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents ChangeType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelItemSarJJ As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemSarJJ As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl62 As DevExpress.XtraEditors.LabelControl
End Class
