Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents DocumentNo As DevExpress.XtraEditors.TextEdit

    Friend WithEvents ExternalRef As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelExternalRef As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colItemPartNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSecondName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemMadeYear As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemStoreName2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupPrice As DevExpress.XtraEditors.GroupControl
    Friend WithEvents colItemAlraqmAltejary As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassColor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlmaqas As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajItemNisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemOnPay As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnAddNewItemBarocde As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnFinalTableFatora As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupButton As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl34 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentDateTaslem As DevExpress.XtraEditors.DateEdit
    Friend WithEvents BtnPrintQRCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearchSlahiaDate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupHotel As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CheckInDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl61 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl62 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CheckOutDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents HajezDay As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RoomStatus As ComboBoxEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl57 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents RealCheckOutDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl58 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnCheckOut As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RealHajezDay As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl59 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HajezID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnRoomName As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents HajezDocumentType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupHotelDetails As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnPrintFatoraCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReadFatoraCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewHajez As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BarShowItemArsheef As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents WaitFatoraTimer As System.Windows.Forms.Timer
    Friend WithEvents BtnSmartDeviceON As SimpleButton
End Class
