Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn


    Friend WithEvents colUnitID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ItemCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSearchFatora As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DocumentWait As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InvoiceServiceCommands As System.Windows.Forms.Panel

    Friend WithEvents BtnStoreOrders As SilaStoreCommand
    Friend WithEvents BtnInvoiceLock As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents BtnInvoiceMore As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents BtnPrintMenu As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents BtnInvoiceTopMore As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents PopupInvoiceMore As DevExpress.XtraBars.PopupMenu
    Friend WithEvents PopupInvoiceTopMore As DevExpress.XtraBars.PopupMenu
    Friend WithEvents PopupPrintOptions As DevExpress.XtraBars.PopupMenu
    Friend WithEvents CommandBtnExcel As DevExpress.XtraBars.BarButtonItem

    Friend WithEvents CommandBtnArsheef As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnEsal As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnBarQaidTaswya As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnInfo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnConvertToFatoraPay As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnMardodPayShra As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnCopyFatora As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnPrintTaslem_Gartefen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnFinalTableFatora As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnOpenChashDrawer As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnPrintTaslem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnPrintAsGroup As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnPrint_Recipt As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnGarmetraAmal As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnInvoiceLock As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnSaveAsFinalFatora As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnCostumPrint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnSetSarPay As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnFatoraMasrof As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnSetFatoraItemCost As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnReportDesigner As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CommandBtnSetFatoraNote As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnFatoraDon As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDocumentWait As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnShorCut As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClearItemDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CurrAlkhasmNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrFatoraAlbaqy As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrFatoraAlmadfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnWaithigFatoraMesg As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colItemCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents QaidID As DevExpress.XtraEditors.TextEdit

End Class
