Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        Me._entryBaseTips = New System.Collections.Generic.Dictionary(Of DevExpress.XtraEditors.BaseEdit, String)()
        Me._entryBarcodeMemo = New System.Collections.Generic.Dictionary(Of Long, String)()
        Me._entryLastCells = New System.Collections.Generic.Dictionary(Of DevExpress.XtraGrid.Columns.GridColumn, System.Drawing.Rectangle)()
        Me._childRowFontsToDispose = New System.Collections.Generic.List(Of System.Drawing.Font)()
        Me._entryFit = New System.Collections.Generic.Dictionary(Of DevExpress.XtraGrid.Columns.GridColumn, EntryFitState)()
        Me._totalsNetFonts = New System.Collections.Generic.Dictionary(Of Single, System.Drawing.Font)()
        Me._approveNoWaitDisplays = New System.Collections.Generic.Dictionary(Of Guid, FatoraJournalContext)()
        Me._typeAheadBarcodes = New System.Collections.Generic.Queue(Of String)()
        Me._typeAheadBuffer = New System.Text.StringBuilder()
        Me.JournalSavesByDocument = New System.Collections.Generic.Dictionary(Of String, Task(Of String))()
        Me.JournalRequestByDocument = New System.Collections.Generic.Dictionary(Of String, Long)()
        Me.JournalCommittedSnapshots = New System.Collections.Generic.Dictionary(Of String, String)()
        Me.PendingSaveQaidLock = New Object()
        Me._fastGridRowReadPending = New System.Collections.Generic.Dictionary(Of Decimal, Integer)()
        Me._orderWfPriceVariance = New System.Collections.Generic.HashSet(Of Long)()
        Me._orderWfQtyVariance = New System.Collections.Generic.HashSet(Of Long)()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DocumentNo = New DevExpress.XtraEditors.TextEdit()
        Me.ExternalRef = New DevExpress.XtraEditors.TextEdit()
        Me.LabelExternalRef = New DevExpress.XtraEditors.LabelControl()
        Me.colItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupPrice = New DevExpress.XtraEditors.GroupControl()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajItemNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemOnPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnAddNewItemBarocde = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnFinalTableFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupButton = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl34 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentDateTaslem = New DevExpress.XtraEditors.DateEdit()
        Me.BtnPrintQRCode = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearchSlahiaDate = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupHotel = New DevExpress.XtraEditors.GroupControl()
        Me.CheckInDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl61 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl62 = New DevExpress.XtraEditors.LabelControl()
        Me.CheckOutDate = New DevExpress.XtraEditors.DateEdit()
        Me.HajezDay = New DevExpress.XtraEditors.TextEdit()
        Me.RoomStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.RoomID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl57 = New DevExpress.XtraEditors.LabelControl()
        Me.RoomName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RealCheckOutDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl58 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnCheckOut = New DevExpress.XtraEditors.SimpleButton()
        Me.RealHajezDay = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl59 = New DevExpress.XtraEditors.LabelControl()
        Me.HajezID = New DevExpress.XtraEditors.TextEdit()
        Me.BtnRoomName = New DevExpress.XtraEditors.SimpleButton()
        Me.HajezDocumentType = New DevExpress.XtraEditors.TextEdit()
        Me.GroupHotelDetails = New DevExpress.XtraEditors.GroupControl()
        Me.BtnPrintFatoraCode = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnReadFatoraCode = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewHajez = New DevExpress.XtraEditors.SimpleButton()
        Me.BarShowItemArsheef = New DevExpress.XtraBars.BarButtonItem()
        Me.WaitFatoraTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BtnSmartDeviceON = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSmartDeviceOFF = New DevExpress.XtraEditors.SimpleButton()
        Me.SmartOpenGeam = New DevExpress.XtraEditors.ToggleSwitch()
        Me.colSmartDeviceID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EndGeamTime = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl60 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupSmartDevice = New DevExpress.XtraEditors.GroupControl()
        Me.BarDockControl4 = New DevExpress.XtraBars.BarDockControl()
        Me.BarManager2 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarDockControl1 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl2 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl3 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl5 = New DevExpress.XtraBars.BarDockControl()
        Me.colAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlertefa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAladad = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlhozma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCysarexBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CysarexBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.Alhozma = New DevExpress.XtraEditors.TextEdit()
        Me.colCysarexBarcodeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CysarexBarcodeID = New DevExpress.XtraEditors.TextEdit()
        Me.BtnPrintAsGroup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint_Recipt = New DevExpress.XtraEditors.SimpleButton()
        Me.BaUpdateItemName = New DevExpress.XtraBars.BarButtonItem()
        Me.TreeID_Khazena = New DevExpress.XtraEditors.LabelControl()
        Me.colItemBayan = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LabelItemLastSarShra = New DevExpress.XtraEditors.LabelControl()
        Me.ItemLastSarShra = New DevExpress.XtraEditors.TextEdit()
        Me.BtnReportDesigner = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMardodPayShra = New DevExpress.XtraEditors.SimpleButton()
        Me.BarCreateHozma = New DevExpress.XtraBars.BarButtonItem()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPageFatoraDetails = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageFatoraDetails2 = New DevExpress.XtraTab.XtraTabPage()
        Me.OrderPathCombo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelOrderPath = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOrderPathHistory = New DevExpress.XtraEditors.SimpleButton()
        Me.TypeFatora = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl65 = New DevExpress.XtraEditors.LabelControl()
        Me.AltasnefFatora = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl63 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupFatora = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl64 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl11 = New DevExpress.XtraEditors.GroupControl()
        Me.SidePaneHeader = New DevExpress.XtraEditors.SidePanel()
        Me.FatoraDetailsNote = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl32 = New DevExpress.XtraEditors.LabelControl()
        Me.ShippingComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShippingComID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl38 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraPayShraType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraDocumentType = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraPayShraID = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraPayShraName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.XtraTabPageFatoraDetails3 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageFatoraDetails4 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageLegacyLink = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControlLegacyLink = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl12 = New DevExpress.XtraEditors.GroupControl()
        Me.EstelamType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GarmetraAmalHarakaType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraGarmetraPayShraName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraGarmetraPayShraID = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraGarmetraDocumentType = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraGarmetraPayShraType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupEntaj = New DevExpress.XtraEditors.GroupControl()
        Me.AltahmelQema = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl48 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraTotalMasrof = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl43 = New DevExpress.XtraEditors.LabelControl()
        Me.EntajIDNumber = New DevExpress.XtraEditors.TextEdit()
        Me.BtnEntajSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.EntajItemID = New DevExpress.XtraEditors.TextEdit()
        Me.EntajCurrSar = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl49 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnEntajClearItemDetails_2 = New DevExpress.XtraEditors.SimpleButton()
        Me.EntajSum = New DevExpress.XtraEditors.TextEdit()
        Me.EntajStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.EntajStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.EntajKmia = New DevExpress.XtraEditors.TextEdit()
        Me.EntajUnitID = New DevExpress.XtraEditors.TextEdit()
        Me.EntajFatoraKmia = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl46 = New DevExpress.XtraEditors.LabelControl()
        Me.EntajUnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.EntajItemType = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl44 = New DevExpress.XtraEditors.LabelControl()
        Me.EntajItemName = New DevExpress.XtraEditors.ButtonEdit()
        Me.EntajUnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnFatoraMasrof2 = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupTree2 = New DevExpress.XtraEditors.GroupControl()
        Me.LblTreeName_2 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_2 = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.colItemImage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnSetSarSarf = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnShowEsalList = New DevExpress.XtraEditors.SimpleButton()
        Me.ItemName = New DevExpress.XtraEditors.ButtonEdit()
        Me.colItemCurrID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarGridEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.GroupControl14 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl13 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.XtraTabPageFatoraSearch = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControl7 = New DevExpress.XtraGrid.GridControl()
        Me.GridView7 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTalabyaID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.COLFatoraAlkhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_Mandob = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingComName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.SidePanelShortcut = New DevExpress.XtraEditors.SidePanel()
        Me.HasMarbleDetails = New DevExpress.XtraEditors.TextEdit()
        Me.BarMarbleDimensions = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarblePrint = New DevExpress.XtraBars.BarSubItem()
        Me.BarMarblePrintCustomer = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarblePrintSketch = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarblePrintInternal = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarbleWagesInternal = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarbleHeaderCustomer = New DevExpress.XtraBars.BarHeaderItem()
        Me.BarMarbleHeaderWorkers = New DevExpress.XtraBars.BarHeaderItem()
        Me.BarMarbleHeaderManagement = New DevExpress.XtraBars.BarHeaderItem()
        Me.PopupMarblePrint = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.ClassificationEditor = New VelratoDocumentClassificationEditor()
        Me.ShortcutDockPanel = New DevExpress.XtraEditors.PanelControl()
        Me.ItemShortcutPanel = New UcItemShortcutPanel()
        Me.ShortcutSplitter = New DevExpress.XtraEditors.SplitterControl()
        Me.OrderWorkflowLayout = New TableLayoutPanel()
        Me.EntryBar = New FlowLayoutPanel()
        Me.EntryRowHost = New DevExpress.XtraEditors.PanelControl()
        Me.CellUnit = New DevExpress.XtraEditors.PanelControl()
        Me.CellQty = New DevExpress.XtraEditors.PanelControl()
        Me.CellAdd = New DevExpress.XtraEditors.PanelControl()
        Me.LblDimHeight = New DevExpress.XtraEditors.LabelControl()
        Me.LblDimWidth = New DevExpress.XtraEditors.LabelControl()
        Me.LblDimLength = New DevExpress.XtraEditors.LabelControl()
        Me.BarEntryNewBarcodeItem = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenuEntryRow = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.PanelSidePanelRail = New DevExpress.XtraEditors.PanelControl()
        Me.EntryTipLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnEntryTipClose = New DevExpress.XtraEditors.SimpleButton()
        Me.OrderWfBillBadge = New DevExpress.XtraEditors.LabelControl()
        Me.OrderWfStateBadge = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOrderWfCreateFulfil = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfWorkOrder = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfProduceList = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfCreateOrder = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfQuotes = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfBillList = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfOrdersList = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfReopen = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn2 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn3 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn4 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn5 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn6 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn7 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn8 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn9 = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.BtnDeleteItem = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMinusFatoraKmia = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddFatoraKmia = New DevExpress.XtraEditors.SimpleButton()
        Me.colKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGridIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelTop = New DevExpress.XtraEditors.PanelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.DocumentDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraSarType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblTreeName = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.UnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.InvoiceBalanceScopeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GroupTotal = New DevExpress.XtraEditors.GroupControl()
        Me.CurrFatoraAlsafy = New DevExpress.XtraEditors.TextEdit()
        Me.lbl_alkhasm = New DevExpress.XtraEditors.LabelControl()
        Me.CurrFatoraTotal = New DevExpress.XtraEditors.TextEdit()
        Me.CurrFatoraAlkhasm = New DevExpress.XtraEditors.TextEdit()
        Me.lbl_total = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraPCs = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelAddSarNisba = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentType = New DevExpress.XtraEditors.LabelControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSaveItem = New DevExpress.XtraEditors.SimpleButton()
        Me.Kmia = New DevExpress.XtraEditors.TextEdit()
        Me.colUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOrderWfBilled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEntrySave = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ItemCost = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSearchFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.DocumentWait = New DevExpress.XtraEditors.LabelControl()
        Me.InvoiceServiceCommands = New System.Windows.Forms.Panel()
        Me.BtnStoreOrders = New SilaStoreCommand(SilaStoreAction.Orders)
        Me.BtnInvoiceLock = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnInvoiceMore = New DevExpress.XtraEditors.DropDownButton()
        Me.BtnPrintMenu = New DevExpress.XtraEditors.DropDownButton()
        Me.BtnInvoiceTopMore = New DevExpress.XtraEditors.DropDownButton()
        Me.PopupInvoiceMore = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.PopupInvoiceTopMore = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.PopupPrintOptions = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.CommandBtnExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnArsheef = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnEsal = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnBarQaidTaswya = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnInfo = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnConvertToFatoraPay = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnMardodPayShra = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnCopyFatora = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnPrintTaslem_Gartefen = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnFinalTableFatora = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnOpenChashDrawer = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnPrintTaslem = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnPrintAsGroup = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnPrint_Recipt = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnGarmetraAmal = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnInvoiceLock = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnSaveAsFinalFatora = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnCostumPrint = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnSetSarPay = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnFatoraMasrof = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnSetFatoraItemCost = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnReportDesigner = New DevExpress.XtraBars.BarButtonItem()
        Me.CommandBtnSetFatoraNote = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFatoraDon = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDocumentWait = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnShorCut = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClearItemDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.CurrAlkhasmNisba = New DevExpress.XtraEditors.TextEdit()
        Me.CurrFatoraAlbaqy = New DevExpress.XtraEditors.LabelControl()
        Me.CurrFatoraAlmadfo = New DevExpress.XtraEditors.LabelControl()
        Me.BtnWaithigFatoraMesg = New DevExpress.XtraEditors.SimpleButton()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.QaidID = New DevExpress.XtraEditors.TextEdit()
        Me.DocumentID = New DevExpress.XtraEditors.LabelControl()
        Me.GroupSar = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl33 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSar = New DevExpress.XtraEditors.TextEdit()
        Me.ItemSarJ = New DevExpress.XtraEditors.TextEdit()
        Me.ItemSarJJ = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupSlahiaDate = New DevExpress.XtraEditors.GroupControl()
        Me.SlahiaDate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.colStoreID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupStore = New DevExpress.XtraEditors.GroupControl()
        Me.ToStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.ToStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FromStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.FromStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnPrev = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.ShowItemCost = New DevExpress.XtraEditors.TextEdit()
        Me.LabelBottom = New DevExpress.XtraEditors.LabelControl()
        Me.ShowCost = New DevExpress.XtraEditors.SimpleButton()
        Me.TimerShowItemCost = New System.Windows.Forms.Timer(Me.components)
        Me.ShowRebah = New DevExpress.XtraEditors.SimpleButton()
        Me.ShowFatoraRebah = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.TimerShowFatoraRebah = New System.Windows.Forms.Timer(Me.components)
        Me.SaveTime = New DevExpress.XtraEditors.TextEdit()
        Me.ChSkipAddKmia = New DevExpress.XtraEditors.CheckEdit()
        Me.BtnPrintTaslem = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupFatoraDetails = New DevExpress.XtraEditors.GroupControl()
        Me.XtraTabControlDetails = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPageUnity = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupUnity = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageStore = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupItemStore = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl5 = New DevExpress.XtraGrid.GridControl()
        Me.GridView5 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemStoreID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupShortCutButon = New DevExpress.XtraEditors.GroupControl()
        Me.BtnClearItemDetails_2 = New DevExpress.XtraEditors.SimpleButton()
        Me.GridItemAlKhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageSlahiaDate = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupSlahia = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl4 = New DevExpress.XtraGrid.GridControl()
        Me.GridView4 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageMardodat = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControl3 = New DevExpress.XtraGrid.GridControl()
        Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn8 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID_Mardod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn10 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn11 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitID_Mardod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn13 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitKmia_Mardod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraKmia_Mardod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn16 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSar_Mardod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn18 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn19 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn20 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn21 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnSelectMardodFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageEwaaAdwiya = New DevExpress.XtraTab.XtraTabPage()
        Me.PanelControlEwaa = New DevExpress.XtraEditors.PanelControl()
        Me.LabelControlEwaaEnterNo = New DevExpress.XtraEditors.LabelControl()
        Me.EwaaEnterNo = New DevExpress.XtraEditors.ButtonEdit()
        Me.InvoiceAdmissionNo = New DevExpress.XtraEditors.ButtonEdit()
        Me.BtnEwaaShow = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEwaaInsert = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControlEwaaStatus = New DevExpress.XtraEditors.LabelControl()
        Me.GridControlEwaa = New DevExpress.XtraGrid.GridControl()
        Me.GridViewEwaa = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colEwaaItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEwaaQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEwaaDose = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEwaaPresNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEwaaPresDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.QaidNote = New DevExpress.XtraEditors.LabelControl()
        Me.AddSarNisba = New DevExpress.XtraEditors.TextEdit()
        Me.BtnPrintTaslem_Gartefen = New DevExpress.XtraEditors.SimpleButton()
        Me.DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.colDefultItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MobileNo = New System.Windows.Forms.Label()
        Me.XtraTabPageDeviceData = New DevExpress.XtraTab.XtraTabPage()
        Me.DeviceFixerName = New DevExpress.XtraEditors.TextEdit()
        Me.DeviceFixType = New DevExpress.XtraEditors.TextEdit()
        Me.DeviceCustomerMobile = New DevExpress.XtraEditors.TextEdit()
        Me.DeviceCustomerName = New DevExpress.XtraEditors.TextEdit()
        Me.DeviceNote = New DevExpress.XtraEditors.MemoEdit()
        Me.BtnPrintDeviceData = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveDeviceData = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddTreeName = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEsal = New DevExpress.XtraEditors.SimpleButton()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnNewFatore = New DevExpress.XtraEditors.SimpleButton()
        Me.FatoraTalabyaType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.colItemAledafat = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnOpenChashDrawer = New DevExpress.XtraEditors.SimpleButton()
        Me.TxtUserKhazenaQema = New DevExpress.XtraEditors.TextEdit()
        Me.BtnBarQaidTaswya = New DevExpress.XtraEditors.SimpleButton()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TalabyaID = New DevExpress.XtraEditors.LabelControl()
        Me.SidePanelBottom = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanelLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanelRight = New DevExpress.XtraEditors.SidePanel()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnInfo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnKashfHesab = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExportSila = New DevExpress.XtraEditors.SimpleButton()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.ToTreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.ToTreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl29 = New DevExpress.XtraEditors.LabelControl()
        Me.FromTreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.FromTreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl28 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnCostumPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.CurrID = New DevExpress.XtraEditors.TextEdit()
        Me.CurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CurrSarf = New DevExpress.XtraEditors.TextEdit()
        Me.UserName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupDefultCurrQema = New DevExpress.XtraEditors.GroupControl()
        Me.FatoraAlsafy = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraAlkhasm = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraTotal = New DevExpress.XtraEditors.TextEdit()
        Me.LabelSysCurrName = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraAlbaqy = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraAlmadfo = New DevExpress.XtraEditors.LabelControl()
        Me.BtnFatoraMasrof = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupItemCost = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.EstehqaqDay = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl30 = New DevExpress.XtraEditors.LabelControl()
        Me.EstehqaqDate = New DevExpress.XtraEditors.DateEdit()
        Me.ReminderDate = New DevExpress.XtraEditors.DateEdit()
        Me.ReminderTime = New DevExpress.XtraEditors.TimeEdit()
        Me.ReminderNote = New DevExpress.XtraEditors.MemoExEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelReminderDate = New DevExpress.XtraEditors.LabelControl()
        Me.LabelReminderNote = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraItemCount = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSaveAsFinalFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DonDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnConvertedLink = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnUndoConversion = New DevExpress.XtraEditors.SimpleButton()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarMakhzonHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarItemHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarInvoiceOrderDown = New DevExpress.XtraBars.BarButtonItem()
        Me.BarInvoiceOrderSave = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.BarDeleteInvoiceLine = New DevExpress.XtraBars.BarButtonItem()
        Me.InvoiceGridToolTipController = New DevExpress.Utils.ToolTipController(Me.components)
        Me.BarItem = New DevExpress.XtraBars.BarButtonItem()
        Me.colCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnConvertToFatoraPay = New DevExpress.XtraEditors.SimpleButton()
        Me.FatoraNote = New DevExpress.XtraEditors.MemoExEdit()
        Me.LabelProject = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectItemID = New DevExpress.XtraEditors.TextEdit()
        Me.BarAddToFatoraTempShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShowItemFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShowItemPrice = New DevExpress.XtraBars.BarButtonItem()
        Me.FatoraBusy = New DevExpress.XtraEditors.LabelControl()
        Me.BarShowItemUnity = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnClearGridRows = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageSerialNumber = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl6 = New DevExpress.XtraEditors.GroupControl()
        Me.SerialNumber = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl39 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl6 = New DevExpress.XtraGrid.GridControl()
        Me.GridView6 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSerialID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnSaveSerialNumber = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteSerialNumber = New DevExpress.XtraEditors.SimpleButton()
        Me.SerialID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemIDNumber = New DevExpress.XtraEditors.TextEdit()
        Me.colItemHasSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGridIndex_2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SerialItemID = New DevExpress.XtraEditors.TextEdit()
        Me.SerialKmiaPay = New DevExpress.XtraEditors.TextEdit()
        Me.SerialKmiaShra = New DevExpress.XtraEditors.TextEdit()
        Me.ItemType = New DevExpress.XtraEditors.TextEdit()
        Me.DocumentDateSadad = New DevExpress.XtraEditors.DateEdit()
        Me.FatoraTotalCost = New DevExpress.XtraEditors.LabelControl()
        Me.ToStoreAmen = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl41 = New DevExpress.XtraEditors.LabelControl()
        Me.FromStoreAmen = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl40 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl42 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreFatoraNote = New DevExpress.XtraEditors.MemoEdit()
        Me.XtraTabPageShipping = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl47 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl50 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl51 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl52 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl53 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSaveShippingData = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintShippingData = New DevExpress.XtraEditors.SimpleButton()
        Me.ShippingKmia = New DevExpress.XtraEditors.TextEdit()
        Me.ShippingItemDetails = New DevExpress.XtraEditors.TextEdit()
        Me.ShippingCustomerMobile = New DevExpress.XtraEditors.TextEdit()
        Me.ShippingCustomerName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl54 = New DevExpress.XtraEditors.LabelControl()
        Me.ShippingRajaa = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl55 = New DevExpress.XtraEditors.LabelControl()
        Me.ShippingAdress = New DevExpress.XtraEditors.TextEdit()
        Me.ShippingNote = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSetSarPay = New DevExpress.XtraEditors.SimpleButton()
        Me.colItemSarPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarPayJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarPayJJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupBarcode = New DevExpress.XtraEditors.GroupControl()
        Me.GroupPrices = New DevExpress.XtraEditors.GroupControl()
        Me.GroupCysarex = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl10 = New DevExpress.XtraEditors.GroupControl()
        Me.Aladad = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl9 = New DevExpress.XtraEditors.GroupControl()
        Me.Alertefa = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl8 = New DevExpress.XtraEditors.GroupControl()
        Me.Alard = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl7 = New DevExpress.XtraEditors.GroupControl()
        Me.Altol = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl35 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupMaxUnity = New DevExpress.XtraEditors.GroupControl()
        Me.LblMaxUnity = New DevExpress.XtraEditors.LabelControl()
        Me.MaxUnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.colMaxUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnSetFatoraNote = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSetFatoraItemCost = New DevExpress.XtraEditors.SimpleButton()
        Me.CustomerMaxMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.BtnGarmetraAmal = New DevExpress.XtraEditors.SimpleButton()
        Me.ChHideTreeMelsavel = New DevExpress.XtraEditors.CheckEdit()
        Me.BarShowMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.FatoraGridNote = New DevExpress.XtraEditors.TextEdit()
        Me.ReportFatoraType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnKhazena = New DevExpress.XtraEditors.SimpleButton()
        Me.CurrFatoraAlmadfoCard = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraAlmadfoCard = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_Card = New DevExpress.XtraEditors.LabelControl()
        Me.ChShowSadadForm = New DevExpress.XtraEditors.CheckEdit()
        Me.BarBarcodeCreator = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFatoraNisba = New DevExpress.XtraEditors.SimpleButton()
        Me.colKmiaNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKmiaNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarEnterTarkeba = New DevExpress.XtraBars.BarButtonItem()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New VelratoInvoiceGridView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControlSide = New DevExpress.XtraEditors.GroupControl()
        Me.ItemBarcode = New VelratoItemEntryEdit()
        Me.LabelItemBarcode = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.UnitID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl36 = New DevExpress.XtraEditors.LabelControl()
        Me.UnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelSar = New DevExpress.XtraEditors.LabelControl()
        Me.CurrSar = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraKmia = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.Sum = New DevExpress.XtraEditors.TextEdit()
        Me.BtnEnter = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.BtnComma = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn0 = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDel = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn1 = New DevExpress.XtraEditors.SimpleButton()
        Me.OrderWorkflowStrip = New DevExpress.XtraEditors.PanelControl()
        Me.CellItem = New DevExpress.XtraEditors.PanelControl()
        Me.LblDimCount = New DevExpress.XtraEditors.LabelControl()
        Me.BarEntryRepeatItem = New DevExpress.XtraBars.BarCheckItem()
        Me.PanelItemBoxHost = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSidePanelRail = New DevExpress.XtraEditors.SimpleButton()
        Me.EntryTipPanel = New DevExpress.XtraEditors.PanelControl()
        Me.OrderWfFulfilBadge = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOrderWfConfirm = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfProduce = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfPrice = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfCreateBill = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfFulfilList = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfSource = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderWfClose = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.colOrderWfFulfilled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarInvoiceOrderUp = New DevExpress.XtraBars.BarButtonItem()
        Me.colItemCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EntryItemSearchButton = New DevExpress.XtraEditors.Controls.EditorButton()
        Me.EntryItemClearButton = New DevExpress.XtraEditors.Controls.EditorButton()
        Me.EntrySlahiaInputButton = New DevExpress.XtraEditors.Controls.EditorButton()
        Me.SideFoldButton = New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton()
        Me.SuspendLayout()
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageFatoraDetails, Me.XtraTabPageFatoraDetails2, Me.XtraTabPageFatoraDetails3, Me.XtraTabPageFatoraDetails4, Me.XtraTabPageLegacyLink, Me.XtraTabPageFatoraSearch})
        '
        'XtraTabPageFatoraDetails
        '
        Me.XtraTabControlDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControlDetails.Location = New System.Drawing.Point(10, 30)
        Me.XtraTabControlDetails.Name = "XtraTabControlDetails"
        Me.XtraTabControlDetails.Size = New System.Drawing.Size(510, 24)
        Me.XtraTabControlDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControlDetails.Location = New System.Drawing.Point(10, 60)
        Me.XtraTabControlDetails.Name = "XtraTabControlDetails"
        Me.XtraTabControlDetails.Size = New System.Drawing.Size(510, 24)
        Me.GroupFatoraDetails.Size = New System.Drawing.Size(680, 96)
        Me.GroupFatoraDetails.Controls.Add(Me.XtraTabControlDetails)
        Me.GroupFatoraDetails.Controls.Add(Me.XtraTabControlDetails)
        Me.GroupFatoraDetails.Location = New System.Drawing.Point(10, 6)
        Me.GroupFatoraDetails.Name = "GroupFatoraDetails"
        Me.XtraTabPageFatoraDetails.Controls.Add(Me.GroupFatoraDetails)
        Me.XtraTabPageFatoraDetails.Name = "XtraTabPageFatoraDetails"
        '
        'XtraTabPageFatoraDetails2
        '
        Me.OrderPathCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OrderPathCombo.Location = New System.Drawing.Point(10, 6)
        Me.OrderPathCombo.Name = "OrderPathCombo"
        Me.OrderPathCombo.Tag = "SkipDirtyEvent"
        Me.OrderPathCombo.Size = New System.Drawing.Size(530, 24)
        Me.OrderPathCombo.Properties.Items.AddRange(New Object() {"تم استلام الطلب", "قيد المراجعة", "تم التأكيد", "تم التوصيل"})
        Me.LabelOrderPath.Location = New System.Drawing.Point(550, 39)
        Me.LabelOrderPath.Name = "LabelOrderPath"
        Me.TypeFatora.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TypeFatora.Location = New System.Drawing.Point(10, 36)
        Me.TypeFatora.Name = "TypeFatora"
        Me.TypeFatora.Size = New System.Drawing.Size(530, 24)
        Me.LabelControl65.Location = New System.Drawing.Point(550, 69)
        Me.LabelControl65.Name = "LabelControl65"
        Me.AltasnefFatora.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AltasnefFatora.Location = New System.Drawing.Point(10, 66)
        Me.AltasnefFatora.Name = "AltasnefFatora"
        Me.AltasnefFatora.Size = New System.Drawing.Size(530, 24)
        Me.LabelControl63.Location = New System.Drawing.Point(550, 99)
        Me.LabelControl63.Name = "LabelControl63"
        Me.GroupFatora.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupFatora.Location = New System.Drawing.Point(10, 96)
        Me.GroupFatora.Name = "GroupFatora"
        Me.GroupFatora.Size = New System.Drawing.Size(530, 24)
        Me.LabelControl64.Location = New System.Drawing.Point(10, 129)
        Me.LabelControl64.Name = "LabelControl64"
        Me.BtnOrderPathHistory.Location = New System.Drawing.Point(10, 150)
        Me.BtnOrderPathHistory.Name = "BtnOrderPathHistory"
        Me.BtnOrderPathHistory.Size = New System.Drawing.Size(104, 28)
        Me.CheckInDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckInDate.Location = New System.Drawing.Point(10, 30)
        Me.CheckInDate.Name = "CheckInDate"
        Me.CheckInDate.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl61.Location = New System.Drawing.Point(530, 63)
        Me.LabelControl61.Name = "LabelControl61"
        Me.CheckOutDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckOutDate.Location = New System.Drawing.Point(10, 60)
        Me.CheckOutDate.Name = "CheckOutDate"
        Me.CheckOutDate.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl62.Location = New System.Drawing.Point(530, 93)
        Me.LabelControl62.Name = "LabelControl62"
        Me.HajezDay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HajezDay.Location = New System.Drawing.Point(10, 90)
        Me.HajezDay.Name = "HajezDay"
        Me.HajezDay.Size = New System.Drawing.Size(510, 24)
        Me.RoomStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RoomStatus.Location = New System.Drawing.Point(10, 120)
        Me.RoomStatus.Name = "RoomStatus"
        Me.RoomStatus.Properties.Items.AddRange(New Object() {"حجز مبدئي", "محـجـوزة", "قيد التنظيف", "تحت الصيانة", "خارج الخدمة"})
        Me.RoomStatus.Size = New System.Drawing.Size(510, 24)
        Me.RoomStatus.Tag = "index"
        Me.RoomID.Location = New System.Drawing.Point(10, 150)
        Me.RoomID.Name = "RoomID"
        Me.RoomID.Size = New System.Drawing.Size(60, 22)
        Me.RoomID.Visible = False
        Me.LabelControl2.Location = New System.Drawing.Point(530, 153)
        Me.LabelControl2.Name = "LabelControl2"
        Me.RoomName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RoomName.Location = New System.Drawing.Point(10, 150)
        Me.RoomName.Name = "RoomName"
        Me.RoomName.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl57.Location = New System.Drawing.Point(530, 183)
        Me.LabelControl57.Name = "LabelControl57"
        Me.RealCheckOutDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RealCheckOutDate.Location = New System.Drawing.Point(10, 180)
        Me.RealCheckOutDate.Name = "RealCheckOutDate"
        Me.RealCheckOutDate.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl58.Location = New System.Drawing.Point(530, 213)
        Me.LabelControl58.Name = "LabelControl58"
        Me.RealHajezDay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RealHajezDay.Location = New System.Drawing.Point(10, 210)
        Me.RealHajezDay.Name = "RealHajezDay"
        Me.RealHajezDay.Size = New System.Drawing.Size(510, 24)
        Me.HajezID.Location = New System.Drawing.Point(10, 240)
        Me.HajezID.Name = "HajezID"
        Me.HajezID.Size = New System.Drawing.Size(60, 22)
        Me.HajezID.Visible = False
        Me.HajezDocumentType.Location = New System.Drawing.Point(10, 240)
        Me.HajezDocumentType.Name = "HajezDocumentType"
        Me.HajezDocumentType.Size = New System.Drawing.Size(60, 22)
        Me.HajezDocumentType.Visible = False
        Me.LabelControl59.Location = New System.Drawing.Point(10, 243)
        Me.LabelControl59.Name = "LabelControl59"
        Me.BtnCheckOut.Location = New System.Drawing.Point(10, 264)
        Me.BtnCheckOut.Name = "BtnCheckOut"
        Me.BtnCheckOut.Size = New System.Drawing.Size(104, 28)
        Me.BtnRoomName.Location = New System.Drawing.Point(120, 264)
        Me.BtnRoomName.Name = "BtnRoomName"
        Me.BtnRoomName.Size = New System.Drawing.Size(104, 28)
        Me.GroupHotel.Size = New System.Drawing.Size(680, 306)
        Me.GroupHotel.Controls.Add(Me.CheckInDate)
        Me.GroupHotel.Controls.Add(Me.LabelControl61)
        Me.GroupHotel.Controls.Add(Me.CheckOutDate)
        Me.GroupHotel.Controls.Add(Me.LabelControl62)
        Me.GroupHotel.Controls.Add(Me.HajezDay)
        Me.GroupHotel.Controls.Add(Me.RoomStatus)
        Me.GroupHotel.Controls.Add(Me.RoomID)
        Me.GroupHotel.Controls.Add(Me.LabelControl2)
        Me.GroupHotel.Controls.Add(Me.RoomName)
        Me.GroupHotel.Controls.Add(Me.LabelControl57)
        Me.GroupHotel.Controls.Add(Me.RealCheckOutDate)
        Me.GroupHotel.Controls.Add(Me.LabelControl58)
        Me.GroupHotel.Controls.Add(Me.RealHajezDay)
        Me.GroupHotel.Controls.Add(Me.HajezID)
        Me.GroupHotel.Controls.Add(Me.HajezDocumentType)
        Me.GroupHotel.Controls.Add(Me.LabelControl59)
        Me.GroupHotel.Controls.Add(Me.BtnCheckOut)
        Me.GroupHotel.Controls.Add(Me.BtnRoomName)
        Me.GroupHotel.Location = New System.Drawing.Point(10, 186)
        Me.GroupHotel.Name = "GroupHotel"
        Me.BtnPrintFatoraCode.Location = New System.Drawing.Point(10, 30)
        Me.BtnPrintFatoraCode.Name = "BtnPrintFatoraCode"
        Me.BtnPrintFatoraCode.Size = New System.Drawing.Size(104, 28)
        Me.BtnReadFatoraCode.Location = New System.Drawing.Point(120, 30)
        Me.BtnReadFatoraCode.Name = "BtnReadFatoraCode"
        Me.BtnReadFatoraCode.Size = New System.Drawing.Size(104, 28)
        Me.BtnNewHajez.Location = New System.Drawing.Point(230, 30)
        Me.BtnNewHajez.Name = "BtnNewHajez"
        Me.BtnNewHajez.Size = New System.Drawing.Size(104, 28)
        Me.BtnSmartDeviceON.Location = New System.Drawing.Point(340, 30)
        Me.BtnSmartDeviceON.Name = "BtnSmartDeviceON"
        Me.BtnSmartDeviceON.Size = New System.Drawing.Size(104, 28)
        Me.GroupHotelDetails.Size = New System.Drawing.Size(680, 72)
        Me.GroupHotelDetails.Controls.Add(Me.BtnPrintFatoraCode)
        Me.GroupHotelDetails.Controls.Add(Me.BtnReadFatoraCode)
        Me.GroupHotelDetails.Controls.Add(Me.BtnNewHajez)
        Me.GroupHotelDetails.Controls.Add(Me.BtnSmartDeviceON)
        Me.GroupHotelDetails.Location = New System.Drawing.Point(10, 498)
        Me.GroupHotelDetails.Name = "GroupHotelDetails"
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.OrderPathCombo)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.LabelOrderPath)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.TypeFatora)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.LabelControl65)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.AltasnefFatora)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.LabelControl63)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.GroupFatora)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.LabelControl64)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.BtnOrderPathHistory)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.GroupHotel)
        Me.XtraTabPageFatoraDetails2.Controls.Add(Me.GroupHotelDetails)
        Me.XtraTabPageFatoraDetails2.Name = "XtraTabPageFatoraDetails2"
        '
        'XtraTabPageFatoraDetails3
        '
        Me.AltahmelQema.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AltahmelQema.Location = New System.Drawing.Point(10, 30)
        Me.AltahmelQema.Name = "AltahmelQema"
        Me.AltahmelQema.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl48.Location = New System.Drawing.Point(530, 63)
        Me.LabelControl48.Name = "LabelControl48"
        Me.FatoraTotalMasrof.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraTotalMasrof.Location = New System.Drawing.Point(10, 60)
        Me.FatoraTotalMasrof.Name = "FatoraTotalMasrof"
        Me.FatoraTotalMasrof.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl43.Location = New System.Drawing.Point(530, 93)
        Me.LabelControl43.Name = "LabelControl43"
        Me.EntajIDNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajIDNumber.Location = New System.Drawing.Point(10, 90)
        Me.EntajIDNumber.Name = "EntajIDNumber"
        Me.EntajIDNumber.Size = New System.Drawing.Size(510, 24)
        Me.EntajItemID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajItemID.Location = New System.Drawing.Point(10, 120)
        Me.EntajItemID.Name = "EntajItemID"
        Me.EntajItemID.Size = New System.Drawing.Size(510, 24)
        Me.EntajCurrSar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajCurrSar.Location = New System.Drawing.Point(10, 150)
        Me.EntajCurrSar.Name = "EntajCurrSar"
        Me.EntajCurrSar.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl49.Location = New System.Drawing.Point(530, 183)
        Me.LabelControl49.Name = "LabelControl49"
        Me.EntajSum.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajSum.Location = New System.Drawing.Point(10, 180)
        Me.EntajSum.Name = "EntajSum"
        Me.EntajSum.Size = New System.Drawing.Size(510, 24)
        Me.EntajStoreID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajStoreID.Location = New System.Drawing.Point(10, 210)
        Me.EntajStoreID.Name = "EntajStoreID"
        Me.EntajStoreID.Size = New System.Drawing.Size(510, 24)
        Me.EntajStoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajStoreName.Location = New System.Drawing.Point(10, 240)
        Me.EntajStoreName.Name = "EntajStoreName"
        Me.EntajStoreName.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl45.Location = New System.Drawing.Point(530, 273)
        Me.LabelControl45.Name = "LabelControl45"
        Me.EntajKmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajKmia.Location = New System.Drawing.Point(10, 270)
        Me.EntajKmia.Name = "EntajKmia"
        Me.EntajKmia.Size = New System.Drawing.Size(510, 24)
        Me.EntajUnitID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajUnitID.Location = New System.Drawing.Point(10, 300)
        Me.EntajUnitID.Name = "EntajUnitID"
        Me.EntajUnitID.Size = New System.Drawing.Size(510, 24)
        Me.EntajFatoraKmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajFatoraKmia.Location = New System.Drawing.Point(10, 330)
        Me.EntajFatoraKmia.Name = "EntajFatoraKmia"
        Me.EntajFatoraKmia.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl46.Location = New System.Drawing.Point(530, 363)
        Me.LabelControl46.Name = "LabelControl46"
        Me.EntajUnitKmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajUnitKmia.Location = New System.Drawing.Point(10, 360)
        Me.EntajUnitKmia.Name = "EntajUnitKmia"
        Me.EntajUnitKmia.Size = New System.Drawing.Size(510, 24)
        Me.EntajItemType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajItemType.Location = New System.Drawing.Point(10, 390)
        Me.EntajItemType.Name = "EntajItemType"
        Me.EntajItemType.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl44.Location = New System.Drawing.Point(530, 423)
        Me.LabelControl44.Name = "LabelControl44"
        Me.EntajItemName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajItemName.Location = New System.Drawing.Point(10, 420)
        Me.EntajItemName.Name = "EntajItemName"
        Me.EntajItemName.Size = New System.Drawing.Size(510, 24)
        Me.EntajUnitName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntajUnitName.Location = New System.Drawing.Point(10, 450)
        Me.EntajUnitName.Name = "EntajUnitName"
        Me.EntajUnitName.Size = New System.Drawing.Size(510, 24)
        Me.BtnEntajSearchItem.Location = New System.Drawing.Point(10, 480)
        Me.BtnEntajSearchItem.Name = "BtnEntajSearchItem"
        Me.BtnEntajSearchItem.Size = New System.Drawing.Size(104, 28)
        Me.BtnEntajClearItemDetails_2.Location = New System.Drawing.Point(120, 480)
        Me.BtnEntajClearItemDetails_2.Name = "BtnEntajClearItemDetails_2"
        Me.BtnEntajClearItemDetails_2.Size = New System.Drawing.Size(104, 28)
        Me.GroupEntaj.Size = New System.Drawing.Size(680, 522)
        Me.GroupEntaj.Controls.Add(Me.AltahmelQema)
        Me.GroupEntaj.Controls.Add(Me.LabelControl48)
        Me.GroupEntaj.Controls.Add(Me.FatoraTotalMasrof)
        Me.GroupEntaj.Controls.Add(Me.LabelControl43)
        Me.GroupEntaj.Controls.Add(Me.EntajIDNumber)
        Me.GroupEntaj.Controls.Add(Me.EntajItemID)
        Me.GroupEntaj.Controls.Add(Me.EntajCurrSar)
        Me.GroupEntaj.Controls.Add(Me.LabelControl49)
        Me.GroupEntaj.Controls.Add(Me.EntajSum)
        Me.GroupEntaj.Controls.Add(Me.EntajStoreID)
        Me.GroupEntaj.Controls.Add(Me.EntajStoreName)
        Me.GroupEntaj.Controls.Add(Me.LabelControl45)
        Me.GroupEntaj.Controls.Add(Me.EntajKmia)
        Me.GroupEntaj.Controls.Add(Me.EntajUnitID)
        Me.GroupEntaj.Controls.Add(Me.EntajFatoraKmia)
        Me.GroupEntaj.Controls.Add(Me.LabelControl46)
        Me.GroupEntaj.Controls.Add(Me.EntajUnitKmia)
        Me.GroupEntaj.Controls.Add(Me.EntajItemType)
        Me.GroupEntaj.Controls.Add(Me.LabelControl44)
        Me.GroupEntaj.Controls.Add(Me.EntajItemName)
        Me.GroupEntaj.Controls.Add(Me.EntajUnitName)
        Me.GroupEntaj.Controls.Add(Me.BtnEntajSearchItem)
        Me.GroupEntaj.Controls.Add(Me.BtnEntajClearItemDetails_2)
        Me.GroupEntaj.Location = New System.Drawing.Point(10, 6)
        Me.GroupEntaj.Name = "GroupEntaj"
        Me.EstelamType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EstelamType.Location = New System.Drawing.Point(10, 30)
        Me.EstelamType.Name = "EstelamType"
        Me.EstelamType.Size = New System.Drawing.Size(510, 24)
        Me.GarmetraAmalHarakaType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GarmetraAmalHarakaType.Location = New System.Drawing.Point(10, 60)
        Me.GarmetraAmalHarakaType.Name = "GarmetraAmalHarakaType"
        Me.GarmetraAmalHarakaType.Size = New System.Drawing.Size(510, 24)
        Me.GarmetraAmalState.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GarmetraAmalState.Location = New System.Drawing.Point(10, 90)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Size = New System.Drawing.Size(510, 24)
        Me.GarmetraAmalID.Location = New System.Drawing.Point(10, 120)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Size = New System.Drawing.Size(60, 22)
        Me.GarmetraAmalID.Visible = False
        Me.LabelControl37.Location = New System.Drawing.Point(530, 123)
        Me.LabelControl37.Text = "اسم أمر العمل"
        Me.LabelControl37.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl37.Name = "LabelControl37"
        Me.GarmetraAmalName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GarmetraAmalName.Location = New System.Drawing.Point(10, 120)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Size = New System.Drawing.Size(510, 24)
        Me.FatoraGarmetraPayShraName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraGarmetraPayShraName.Location = New System.Drawing.Point(10, 150)
        Me.FatoraGarmetraPayShraName.Name = "FatoraGarmetraPayShraName"
        Me.FatoraGarmetraPayShraName.Size = New System.Drawing.Size(510, 24)
        Me.FatoraGarmetraPayShraID.Location = New System.Drawing.Point(10, 180)
        Me.FatoraGarmetraPayShraID.Name = "FatoraGarmetraPayShraID"
        Me.FatoraGarmetraPayShraID.Size = New System.Drawing.Size(60, 22)
        Me.FatoraGarmetraPayShraID.Visible = False
        Me.FatoraGarmetraDocumentType.Location = New System.Drawing.Point(10, 180)
        Me.FatoraGarmetraDocumentType.Name = "FatoraGarmetraDocumentType"
        Me.FatoraGarmetraDocumentType.Size = New System.Drawing.Size(60, 22)
        Me.FatoraGarmetraDocumentType.Visible = False
        Me.FatoraGarmetraPayShraType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraGarmetraPayShraType.Location = New System.Drawing.Point(10, 180)
        Me.FatoraGarmetraPayShraType.Name = "FatoraGarmetraPayShraType"
        Me.FatoraGarmetraPayShraType.Size = New System.Drawing.Size(510, 24)
        Me.GroupControl12.Size = New System.Drawing.Size(680, 216)
        Me.GroupControl12.Controls.Add(Me.EstelamType)
        Me.GroupControl12.Controls.Add(Me.GarmetraAmalHarakaType)
        Me.GroupControl12.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl12.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl12.Controls.Add(Me.LabelControl37)
        Me.GroupControl12.Controls.Add(Me.GarmetraAmalName)
        Me.GroupControl12.Controls.Add(Me.FatoraGarmetraPayShraName)
        Me.GroupControl12.Controls.Add(Me.FatoraGarmetraPayShraID)
        Me.GroupControl12.Controls.Add(Me.FatoraGarmetraDocumentType)
        Me.GroupControl12.Controls.Add(Me.FatoraGarmetraPayShraType)
        Me.GroupControl12.Location = New System.Drawing.Point(10, 534)
        Me.GroupControl12.Name = "GroupControl12"
        Me.XtraTabPageFatoraDetails3.Controls.Add(Me.GroupEntaj)
        Me.XtraTabPageFatoraDetails3.Controls.Add(Me.GroupControl12)
        Me.XtraTabPageFatoraDetails3.Name = "XtraTabPageFatoraDetails3"
        '
        'XtraTabPageFatoraDetails4
        '
        Me.LabelControl5.Location = New System.Drawing.Point(10, 33)
        Me.LabelControl5.Name = "LabelControl5"
        Me.GroupControl13.Size = New System.Drawing.Size(680, 60)
        Me.GroupControl13.Controls.Add(Me.LabelControl5)
        Me.GroupControl13.Location = New System.Drawing.Point(10, 6)
        Me.GroupControl13.Name = "GroupControl13"
        Me.GroupControl14.Location = New System.Drawing.Point(10, 72)
        Me.GroupControl14.Name = "GroupControl14"
        Me.GroupControl14.Size = New System.Drawing.Size(680, 36)
        Me.TreeID_2.Location = New System.Drawing.Point(10, 30)
        Me.TreeID_2.Name = "TreeID_2"
        Me.TreeID_2.Size = New System.Drawing.Size(60, 22)
        Me.TreeID_2.Visible = False
        Me.LblTreeName_2.Location = New System.Drawing.Point(530, 33)
        Me.LblTreeName_2.Name = "LblTreeName_2"
        Me.TreeName_2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeName_2.Location = New System.Drawing.Point(10, 30)
        Me.TreeName_2.Name = "TreeName_2"
        Me.TreeName_2.Size = New System.Drawing.Size(510, 24)
        Me.ItemName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName.Location = New System.Drawing.Point(10, 60)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Size = New System.Drawing.Size(510, 24)
        Me.BtnSetSarSarf.Location = New System.Drawing.Point(10, 90)
        Me.BtnSetSarSarf.Name = "BtnSetSarSarf"
        Me.BtnSetSarSarf.Size = New System.Drawing.Size(104, 28)
        Me.BtnShowEsalList.Location = New System.Drawing.Point(120, 90)
        Me.BtnShowEsalList.Name = "BtnShowEsalList"
        Me.BtnShowEsalList.Size = New System.Drawing.Size(104, 28)
        Me.GroupTree2.Size = New System.Drawing.Size(680, 132)
        Me.GroupTree2.Controls.Add(Me.TreeID_2)
        Me.GroupTree2.Controls.Add(Me.LblTreeName_2)
        Me.GroupTree2.Controls.Add(Me.TreeName_2)
        Me.GroupTree2.Controls.Add(Me.ItemName)
        Me.GroupTree2.Controls.Add(Me.BtnSetSarSarf)
        Me.GroupTree2.Controls.Add(Me.BtnShowEsalList)
        Me.GroupTree2.Location = New System.Drawing.Point(10, 114)
        Me.GroupTree2.Name = "GroupTree2"
        Me.XtraTabPageFatoraDetails4.Controls.Add(Me.GroupControl13)
        Me.XtraTabPageFatoraDetails4.Controls.Add(Me.GroupControl14)
        Me.XtraTabPageFatoraDetails4.Controls.Add(Me.GroupTree2)
        Me.XtraTabPageFatoraDetails4.Name = "XtraTabPageFatoraDetails4"
        '
        'XtraTabPageLegacyLink
        '
        Me.GroupControlLegacyLink.Location = New System.Drawing.Point(10, 6)
        Me.GroupControlLegacyLink.Name = "GroupControlLegacyLink"
        Me.GroupControlLegacyLink.Size = New System.Drawing.Size(680, 36)
        Me.XtraTabPageLegacyLink.Controls.Add(Me.GroupControlLegacyLink)
        Me.XtraTabPageLegacyLink.Name = "XtraTabPageLegacyLink"
        '
        'XtraTabPageFatoraSearch
        '
        Me.GridControl7.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl7.Location = New System.Drawing.Point(10, 6)
        Me.GridControl7.Name = "GridControl7"
        Me.GridControl7.Size = New System.Drawing.Size(680, 220)
        Me.XtraTabPageFatoraSearch.Controls.Add(Me.GridControl7)
        Me.XtraTabPageFatoraSearch.Name = "XtraTabPageFatoraSearch"
        '
        'XtraTabControlDetails
        '
        Me.XtraTabControlDetails.Name = "XtraTabControlDetails"
        Me.XtraTabControlDetails.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageUnity, Me.XtraTabPageStore, Me.XtraTabPageSlahiaDate, Me.XtraTabPageMardodat, Me.XtraTabPageEwaaAdwiya, Me.XtraTabPageDeviceData, Me.XtraTabPageSerialNumber, Me.XtraTabPageShipping})
        '
        'XtraTabPageUnity
        '
        Me.GridControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl2.Location = New System.Drawing.Point(10, 30)
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(660, 220)
        Me.GroupUnity.Size = New System.Drawing.Size(680, 262)
        Me.GroupUnity.Controls.Add(Me.GridControl2)
        Me.GroupUnity.Location = New System.Drawing.Point(10, 6)
        Me.GroupUnity.Name = "GroupUnity"
        Me.XtraTabPageUnity.Controls.Add(Me.GroupUnity)
        Me.XtraTabPageUnity.Name = "XtraTabPageUnity"
        '
        'XtraTabPageStore
        '
        Me.GridControl5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl5.Location = New System.Drawing.Point(10, 30)
        Me.GridControl5.Name = "GridControl5"
        Me.GridControl5.Size = New System.Drawing.Size(660, 220)
        Me.GroupItemStore.Size = New System.Drawing.Size(680, 262)
        Me.GroupItemStore.Controls.Add(Me.GridControl5)
        Me.GroupItemStore.Location = New System.Drawing.Point(10, 6)
        Me.GroupItemStore.Name = "GroupItemStore"
        Me.XtraTabPageStore.Controls.Add(Me.GroupItemStore)
        Me.XtraTabPageStore.Name = "XtraTabPageStore"
        '
        'XtraTabPageSlahiaDate
        '
        Me.GridControl4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl4.Location = New System.Drawing.Point(10, 30)
        Me.GridControl4.Name = "GridControl4"
        Me.GridControl4.Size = New System.Drawing.Size(660, 220)
        Me.GroupSlahia.Size = New System.Drawing.Size(680, 262)
        Me.GroupSlahia.Controls.Add(Me.GridControl4)
        Me.GroupSlahia.Location = New System.Drawing.Point(10, 6)
        Me.GroupSlahia.Name = "GroupSlahia"
        Me.XtraTabPageSlahiaDate.Controls.Add(Me.GroupSlahia)
        Me.XtraTabPageSlahiaDate.Name = "XtraTabPageSlahiaDate"
        '
        'XtraTabPageMardodat
        '
        Me.BtnSelectMardodFatora.Location = New System.Drawing.Point(10, 6)
        Me.BtnSelectMardodFatora.Name = "BtnSelectMardodFatora"
        Me.BtnSelectMardodFatora.Size = New System.Drawing.Size(104, 28)
        Me.GridControl3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl3.Location = New System.Drawing.Point(10, 42)
        Me.GridControl3.Name = "GridControl3"
        Me.GridControl3.Size = New System.Drawing.Size(680, 220)
        Me.XtraTabPageMardodat.Controls.Add(Me.BtnSelectMardodFatora)
        Me.XtraTabPageMardodat.Controls.Add(Me.GridControl3)
        Me.XtraTabPageMardodat.Name = "XtraTabPageMardodat"
        '
        'XtraTabPageEwaaAdwiya
        '
        Me.LabelControlEwaaEnterNo.Location = New System.Drawing.Point(530, 33)
        Me.LabelControlEwaaEnterNo.Name = "LabelControlEwaaEnterNo"
        Me.EwaaEnterNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EwaaEnterNo.Location = New System.Drawing.Point(10, 30)
        Me.EwaaEnterNo.Name = "EwaaEnterNo"
        Me.EwaaEnterNo.Size = New System.Drawing.Size(510, 24)
        Me.InvoiceAdmissionNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InvoiceAdmissionNo.Location = New System.Drawing.Point(10, 60)
        Me.InvoiceAdmissionNo.Name = "InvoiceAdmissionNo"
        Me.InvoiceAdmissionNo.Size = New System.Drawing.Size(510, 24)
        Me.LabelControlEwaaStatus.Location = New System.Drawing.Point(530, 93)
        Me.LabelControlEwaaStatus.Name = "LabelControlEwaaStatus"
        Me.AddSarNisba.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddSarNisba.Location = New System.Drawing.Point(10, 90)
        Me.AddSarNisba.Name = "AddSarNisba"
        Me.AddSarNisba.Size = New System.Drawing.Size(510, 24)
        Me.QaidNote.Location = New System.Drawing.Point(10, 123)
        Me.QaidNote.Name = "QaidNote"
        Me.BtnEwaaShow.Location = New System.Drawing.Point(10, 144)
        Me.BtnEwaaShow.Name = "BtnEwaaShow"
        Me.BtnEwaaShow.Size = New System.Drawing.Size(104, 28)
        Me.BtnEwaaInsert.Location = New System.Drawing.Point(120, 144)
        Me.BtnEwaaInsert.Name = "BtnEwaaInsert"
        Me.BtnEwaaInsert.Size = New System.Drawing.Size(104, 28)
        Me.BtnPrintTaslem_Gartefen.Location = New System.Drawing.Point(230, 144)
        Me.BtnPrintTaslem_Gartefen.Name = "BtnPrintTaslem_Gartefen"
        Me.BtnPrintTaslem_Gartefen.Size = New System.Drawing.Size(104, 28)
        Me.DeletedDocumentLable.Location = New System.Drawing.Point(340, 144)
        Me.DeletedDocumentLable.Name = "DeletedDocumentLable"
        Me.DeletedDocumentLable.Size = New System.Drawing.Size(104, 28)
        Me.GridControlEwaa.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControlEwaa.Location = New System.Drawing.Point(10, 180)
        Me.GridControlEwaa.Name = "GridControlEwaa"
        Me.GridControlEwaa.Size = New System.Drawing.Size(660, 220)
        Me.PanelControlEwaa.Size = New System.Drawing.Size(680, 412)
        Me.PanelControlEwaa.Controls.Add(Me.LabelControlEwaaEnterNo)
        Me.PanelControlEwaa.Controls.Add(Me.EwaaEnterNo)
        Me.PanelControlEwaa.Controls.Add(Me.InvoiceAdmissionNo)
        Me.PanelControlEwaa.Controls.Add(Me.LabelControlEwaaStatus)
        Me.PanelControlEwaa.Controls.Add(Me.AddSarNisba)
        Me.PanelControlEwaa.Controls.Add(Me.QaidNote)
        Me.PanelControlEwaa.Controls.Add(Me.BtnEwaaShow)
        Me.PanelControlEwaa.Controls.Add(Me.BtnEwaaInsert)
        Me.PanelControlEwaa.Controls.Add(Me.BtnPrintTaslem_Gartefen)
        Me.PanelControlEwaa.Controls.Add(Me.DeletedDocumentLable)
        Me.PanelControlEwaa.Controls.Add(Me.GridControlEwaa)
        Me.PanelControlEwaa.Location = New System.Drawing.Point(10, 6)
        Me.PanelControlEwaa.Name = "PanelControlEwaa"
        Me.XtraTabPageEwaaAdwiya.Controls.Add(Me.PanelControlEwaa)
        Me.XtraTabPageEwaaAdwiya.Name = "XtraTabPageEwaaAdwiya"
        '
        'XtraTabPageDeviceData
        '
        Me.DeviceFixerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeviceFixerName.Location = New System.Drawing.Point(10, 6)
        Me.DeviceFixerName.Name = "DeviceFixerName"
        Me.DeviceFixerName.Size = New System.Drawing.Size(530, 24)
        Me.XtraTabPageDeviceData.Controls.Add(Me.DeviceFixerName)
        Me.XtraTabPageDeviceData.Name = "XtraTabPageDeviceData"
        '
        'XtraTabPageSerialNumber
        '
        Me.SerialNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SerialNumber.Location = New System.Drawing.Point(10, 30)
        Me.SerialNumber.Name = "SerialNumber"
        Me.SerialNumber.Size = New System.Drawing.Size(510, 24)
        Me.SerialID.Location = New System.Drawing.Point(10, 60)
        Me.SerialID.Name = "SerialID"
        Me.SerialID.Size = New System.Drawing.Size(60, 22)
        Me.SerialID.Visible = False
        Me.ItemIDNumber.Location = New System.Drawing.Point(10, 60)
        Me.ItemIDNumber.Name = "ItemIDNumber"
        Me.ItemIDNumber.Size = New System.Drawing.Size(60, 22)
        Me.ItemIDNumber.Visible = False
        Me.SerialItemID.Location = New System.Drawing.Point(10, 60)
        Me.SerialItemID.Name = "SerialItemID"
        Me.SerialItemID.Size = New System.Drawing.Size(60, 22)
        Me.SerialItemID.Visible = False
        Me.LabelControl39.Location = New System.Drawing.Point(530, 63)
        Me.LabelControl39.Name = "LabelControl39"
        Me.SerialKmiaPay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SerialKmiaPay.Location = New System.Drawing.Point(10, 60)
        Me.SerialKmiaPay.Name = "SerialKmiaPay"
        Me.SerialKmiaPay.Size = New System.Drawing.Size(510, 24)
        Me.SerialKmiaShra.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SerialKmiaShra.Location = New System.Drawing.Point(10, 90)
        Me.SerialKmiaShra.Name = "SerialKmiaShra"
        Me.SerialKmiaShra.Size = New System.Drawing.Size(510, 24)
        Me.ItemType.Location = New System.Drawing.Point(10, 120)
        Me.ItemType.Name = "ItemType"
        Me.ItemType.Size = New System.Drawing.Size(60, 22)
        Me.ItemType.Visible = False
        Me.DocumentDateSadad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DocumentDateSadad.Location = New System.Drawing.Point(10, 120)
        Me.DocumentDateSadad.Name = "DocumentDateSadad"
        Me.DocumentDateSadad.Size = New System.Drawing.Size(510, 24)
        Me.FatoraTotalCost.Location = New System.Drawing.Point(530, 153)
        Me.FatoraTotalCost.Name = "FatoraTotalCost"
        Me.ToStoreAmen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToStoreAmen.Location = New System.Drawing.Point(10, 150)
        Me.ToStoreAmen.Name = "ToStoreAmen"
        Me.ToStoreAmen.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl41.Location = New System.Drawing.Point(530, 183)
        Me.LabelControl41.Name = "LabelControl41"
        Me.FromStoreAmen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FromStoreAmen.Location = New System.Drawing.Point(10, 180)
        Me.FromStoreAmen.Name = "FromStoreAmen"
        Me.FromStoreAmen.Size = New System.Drawing.Size(510, 24)
        Me.LabelControl40.Location = New System.Drawing.Point(530, 213)
        Me.LabelControl40.Name = "LabelControl40"
        Me.StoreFatoraNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StoreFatoraNote.Location = New System.Drawing.Point(10, 210)
        Me.StoreFatoraNote.Name = "StoreFatoraNote"
        Me.StoreFatoraNote.Size = New System.Drawing.Size(510, 60)
        Me.LabelControl42.Location = New System.Drawing.Point(10, 279)
        Me.LabelControl42.Name = "LabelControl42"
        Me.BtnSaveSerialNumber.Location = New System.Drawing.Point(10, 300)
        Me.BtnSaveSerialNumber.Name = "BtnSaveSerialNumber"
        Me.BtnSaveSerialNumber.Size = New System.Drawing.Size(104, 28)
        Me.BtnDeleteSerialNumber.Location = New System.Drawing.Point(120, 300)
        Me.BtnDeleteSerialNumber.Name = "BtnDeleteSerialNumber"
        Me.BtnDeleteSerialNumber.Size = New System.Drawing.Size(104, 28)
        Me.GridControl6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl6.Location = New System.Drawing.Point(10, 336)
        Me.GridControl6.Name = "GridControl6"
        Me.GridControl6.Size = New System.Drawing.Size(660, 220)
        Me.GroupControl6.Size = New System.Drawing.Size(680, 568)
        Me.GroupControl6.Controls.Add(Me.SerialNumber)
        Me.GroupControl6.Controls.Add(Me.SerialID)
        Me.GroupControl6.Controls.Add(Me.ItemIDNumber)
        Me.GroupControl6.Controls.Add(Me.SerialItemID)
        Me.GroupControl6.Controls.Add(Me.LabelControl39)
        Me.GroupControl6.Controls.Add(Me.SerialKmiaPay)
        Me.GroupControl6.Controls.Add(Me.SerialKmiaShra)
        Me.GroupControl6.Controls.Add(Me.ItemType)
        Me.GroupControl6.Controls.Add(Me.DocumentDateSadad)
        Me.GroupControl6.Controls.Add(Me.FatoraTotalCost)
        Me.GroupControl6.Controls.Add(Me.ToStoreAmen)
        Me.GroupControl6.Controls.Add(Me.LabelControl41)
        Me.GroupControl6.Controls.Add(Me.FromStoreAmen)
        Me.GroupControl6.Controls.Add(Me.LabelControl40)
        Me.GroupControl6.Controls.Add(Me.StoreFatoraNote)
        Me.GroupControl6.Controls.Add(Me.LabelControl42)
        Me.GroupControl6.Controls.Add(Me.BtnSaveSerialNumber)
        Me.GroupControl6.Controls.Add(Me.BtnDeleteSerialNumber)
        Me.GroupControl6.Controls.Add(Me.GridControl6)
        Me.GroupControl6.Location = New System.Drawing.Point(10, 6)
        Me.GroupControl6.Name = "GroupControl6"
        Me.XtraTabPageSerialNumber.Controls.Add(Me.GroupControl6)
        Me.XtraTabPageSerialNumber.Name = "XtraTabPageSerialNumber"
        '
        'XtraTabPageShipping
        '
        Me.LabelControl47.Location = New System.Drawing.Point(550, 9)
        Me.LabelControl47.Text = "العدد"
        Me.LabelControl47.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl47.Name = "LabelControl47"
        Me.ShippingKmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingKmia.Location = New System.Drawing.Point(10, 6)
        Me.ShippingKmia.Name = "ShippingKmia"
        Me.ShippingKmia.Size = New System.Drawing.Size(530, 24)
        Me.LabelControl50.Location = New System.Drawing.Point(550, 39)
        Me.LabelControl50.Text = "تفاصيل الشخنة"
        Me.LabelControl50.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl50.Name = "LabelControl50"
        Me.ShippingItemDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingItemDetails.Location = New System.Drawing.Point(10, 36)
        Me.ShippingItemDetails.Name = "ShippingItemDetails"
        Me.ShippingItemDetails.Size = New System.Drawing.Size(530, 24)
        Me.LabelControl51.Location = New System.Drawing.Point(10, 69)
        Me.LabelControl51.Name = "LabelControl51"
        Me.LabelControl52.Location = New System.Drawing.Point(10, 93)
        Me.LabelControl52.Name = "LabelControl52"
        Me.LabelControl53.Location = New System.Drawing.Point(10, 117)
        Me.LabelControl53.Name = "LabelControl53"
        Me.BtnSaveShippingData.Location = New System.Drawing.Point(10, 138)
        Me.BtnSaveShippingData.Name = "BtnSaveShippingData"
        Me.BtnSaveShippingData.Size = New System.Drawing.Size(104, 28)
        Me.BtnPrintShippingData.Location = New System.Drawing.Point(120, 138)
        Me.BtnPrintShippingData.Name = "BtnPrintShippingData"
        Me.BtnPrintShippingData.Size = New System.Drawing.Size(104, 28)
        Me.XtraTabPageShipping.Controls.Add(Me.LabelControl47)
        Me.XtraTabPageShipping.Controls.Add(Me.ShippingKmia)
        Me.XtraTabPageShipping.Controls.Add(Me.LabelControl50)
        Me.XtraTabPageShipping.Controls.Add(Me.ShippingItemDetails)
        Me.XtraTabPageShipping.Controls.Add(Me.LabelControl51)
        Me.XtraTabPageShipping.Controls.Add(Me.LabelControl52)
        Me.XtraTabPageShipping.Controls.Add(Me.LabelControl53)
        Me.XtraTabPageShipping.Controls.Add(Me.BtnSaveShippingData)
        Me.XtraTabPageShipping.Controls.Add(Me.BtnPrintShippingData)
        Me.XtraTabPageShipping.Name = "XtraTabPageShipping"
        '
        'SidePanelTop
        '
        Me.DocumentNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DocumentNo.Location = New System.Drawing.Point(10, 30)
        Me.DocumentNo.Name = "DocumentNo"
        Me.DocumentNo.Size = New System.Drawing.Size(330, 24)
        Me.ExternalRef.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExternalRef.Location = New System.Drawing.Point(690, 30)
        Me.ExternalRef.Name = "ExternalRef"
        Me.ExternalRef.Size = New System.Drawing.Size(360, 24)
        Me.SmartOpenGeam.Location = New System.Drawing.Point(230, 60)
        Me.SmartOpenGeam.Name = "SmartOpenGeam"
        Me.SmartOpenGeam.Size = New System.Drawing.Size(200, 24)
        Me.LabelExternalRef.Location = New System.Drawing.Point(1090, 123)
        Me.LabelExternalRef.Name = "LabelExternalRef"
        Me.EndGeamTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EndGeamTime.Location = New System.Drawing.Point(10, 120)
        Me.EndGeamTime.Name = "EndGeamTime"
        Me.EndGeamTime.Size = New System.Drawing.Size(1070, 24)
        Me.LabelControl60.Location = New System.Drawing.Point(1090, 153)
        Me.LabelControl60.Text = "شركة الشخن"
        Me.LabelControl60.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl60.Name = "LabelControl60"
        Me.ShippingComName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingComName.Location = New System.Drawing.Point(10, 150)
        Me.ShippingComName.Name = "ShippingComName"
        Me.ShippingComName.Size = New System.Drawing.Size(1070, 24)
        Me.ShippingComID.Location = New System.Drawing.Point(10, 180)
        Me.ShippingComID.Name = "ShippingComID"
        Me.ShippingComID.Size = New System.Drawing.Size(60, 22)
        Me.ShippingComID.Visible = False
        Me.LabelControl32.Location = New System.Drawing.Point(1090, 183)
        Me.LabelControl32.Name = "LabelControl32"
        Me.LabelControl32.Text = "أمر بيع/ شراء"
        Me.FatoraPayShraType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraPayShraType.Location = New System.Drawing.Point(10, 180)
        Me.FatoraPayShraType.Name = "FatoraPayShraType"
        Me.FatoraPayShraType.Size = New System.Drawing.Size(1070, 24)
        Me.FatoraDocumentType.Location = New System.Drawing.Point(10, 210)
        Me.FatoraDocumentType.Name = "FatoraDocumentType"
        Me.FatoraDocumentType.Size = New System.Drawing.Size(60, 22)
        Me.FatoraDocumentType.Visible = False
        Me.FatoraPayShraID.Location = New System.Drawing.Point(10, 210)
        Me.FatoraPayShraID.Name = "FatoraPayShraID"
        Me.FatoraPayShraID.Size = New System.Drawing.Size(60, 22)
        Me.FatoraPayShraID.Visible = False
        Me.LabelControl38.Location = New System.Drawing.Point(1090, 213)
        Me.LabelControl38.Name = "LabelControl38"
        Me.FatoraPayShraName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraPayShraName.Location = New System.Drawing.Point(10, 210)
        Me.FatoraPayShraName.Name = "FatoraPayShraName"
        Me.FatoraPayShraName.Size = New System.Drawing.Size(1070, 24)
        Me.ClassificationEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClassificationEditor.Location = New System.Drawing.Point(10, 240)
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Size = New System.Drawing.Size(1070, 24)
        Me.DocumentDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DocumentDate.Location = New System.Drawing.Point(350, 30)
        Me.DocumentDate.Name = "DocumentDate"
        Me.DocumentDate.Size = New System.Drawing.Size(330, 24)
        Me.LabelControl7.Location = New System.Drawing.Point(1090, 303)
        Me.LabelControl7.Text = "الرصيد"
        Me.LabelControl7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl7.Name = "LabelControl7"
        Me.TreeMelsavel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeMelsavel.Location = New System.Drawing.Point(10, 300)
        Me.TreeMelsavel.Name = "TreeMelsavel"
        Me.TreeMelsavel.Size = New System.Drawing.Size(1070, 24)
        Me.FatoraSarType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraSarType.Location = New System.Drawing.Point(10, 330)
        Me.FatoraSarType.Name = "FatoraSarType"
        Me.FatoraSarType.Properties.Items.AddRange(New Object() {"السعر الأول", "السعر الثاني", "السعر الثالث", "سعر التكلفة", "أخر سعر بيع"})
        Me.FatoraSarType.Tag = "index"
        Me.FatoraSarType.Size = New System.Drawing.Size(1070, 24)
        Me.FatoraID.Location = New System.Drawing.Point(10, 360)
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Size = New System.Drawing.Size(60, 22)
        Me.FatoraID.Visible = False
        Me.LblTreeName.Location = New System.Drawing.Point(950, 63)
        Me.LblTreeName.Name = "LblTreeName"
        Me.TreeName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeName.Location = New System.Drawing.Point(440, 60)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Size = New System.Drawing.Size(500, 24)
        Me.TreeID.Location = New System.Drawing.Point(10, 390)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Size = New System.Drawing.Size(60, 22)
        Me.TreeID.Visible = False
        Me.LabelControl1.Location = New System.Drawing.Point(1090, 393)
        Me.LabelControl1.Name = "LabelControl1"
        Me.UnitKmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnitKmia.Location = New System.Drawing.Point(10, 390)
        Me.UnitKmia.Name = "UnitKmia"
        Me.UnitKmia.Size = New System.Drawing.Size(1070, 24)
        Me.LblTitel.Location = New System.Drawing.Point(1090, 423)
        Me.LblTitel.Name = "LblTitel"
        Me.ItemCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCost.Location = New System.Drawing.Point(10, 420)
        Me.ItemCost.Name = "ItemCost"
        Me.ItemCost.Size = New System.Drawing.Size(1070, 24)
        Me.InvoiceBalanceScopeLabel.Location = New System.Drawing.Point(1090, 453)
        Me.InvoiceBalanceScopeLabel.Name = "InvoiceBalanceScopeLabel"
        Me.DeviceFixType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeviceFixType.Location = New System.Drawing.Point(10, 450)
        Me.DeviceFixType.Name = "DeviceFixType"
        Me.DeviceFixType.Size = New System.Drawing.Size(1070, 24)
        Me.DocumentWait.Location = New System.Drawing.Point(1090, 483)
        Me.DocumentWait.Name = "DocumentWait"
        Me.DeviceCustomerMobile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeviceCustomerMobile.Location = New System.Drawing.Point(10, 480)
        Me.DeviceCustomerMobile.Name = "DeviceCustomerMobile"
        Me.DeviceCustomerMobile.Size = New System.Drawing.Size(1070, 24)
        Me.DocumentID.Location = New System.Drawing.Point(1090, 513)
        Me.DocumentID.Name = "DocumentID"
        Me.DeviceCustomerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeviceCustomerName.Location = New System.Drawing.Point(10, 510)
        Me.DeviceCustomerName.Name = "DeviceCustomerName"
        Me.DeviceCustomerName.Size = New System.Drawing.Size(1070, 24)
        Me.DeviceNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeviceNote.Location = New System.Drawing.Point(10, 540)
        Me.DeviceNote.Name = "DeviceNote"
        Me.DeviceNote.Size = New System.Drawing.Size(1070, 60)
        Me.FatoraTalabyaType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraTalabyaType.Location = New System.Drawing.Point(10, 606)
        Me.FatoraTalabyaType.Name = "FatoraTalabyaType"
        Me.FatoraTalabyaType.Size = New System.Drawing.Size(1070, 24)
        Me.TxtUserKhazenaQema.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtUserKhazenaQema.Location = New System.Drawing.Point(10, 636)
        Me.TxtUserKhazenaQema.Name = "TxtUserKhazenaQema"
        Me.TxtUserKhazenaQema.Size = New System.Drawing.Size(1070, 24)
        Me.TalabyaID.Location = New System.Drawing.Point(1090, 669)
        Me.TalabyaID.Name = "TalabyaID"
        Me.Altol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Altol.Location = New System.Drawing.Point(10, 666)
        Me.Altol.Name = "Altol"
        Me.Altol.Size = New System.Drawing.Size(1070, 24)
        Me.Alard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Alard.Location = New System.Drawing.Point(10, 696)
        Me.Alard.Name = "Alard"
        Me.Alard.Size = New System.Drawing.Size(1070, 24)
        Me.Alertefa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Alertefa.Location = New System.Drawing.Point(10, 726)
        Me.Alertefa.Name = "Alertefa"
        Me.Alertefa.Size = New System.Drawing.Size(1070, 24)
        Me.Aladad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Aladad.Location = New System.Drawing.Point(10, 756)
        Me.Aladad.Name = "Aladad"
        Me.Aladad.Size = New System.Drawing.Size(1070, 24)
        Me.UserName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UserName.Location = New System.Drawing.Point(10, 786)
        Me.UserName.Name = "UserName"
        Me.UserName.Size = New System.Drawing.Size(1070, 24)
        Me.LabelControl12.Location = New System.Drawing.Point(1090, 819)
        Me.LabelControl12.Text = "ملاحظات"
        Me.LabelControl12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl12.Name = "LabelControl12"
        Me.FatoraNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraNote.Location = New System.Drawing.Point(10, 816)
        Me.FatoraNote.Name = "FatoraNote"
        Me.FatoraNote.Size = New System.Drawing.Size(1070, 24)
        Me.LabelProject.Location = New System.Drawing.Point(1090, 849)
        Me.LabelProject.Text = "المشروع"
        Me.LabelProject.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelProject.Name = "LabelProject"
        Me.ProjectName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProjectName.Location = New System.Drawing.Point(10, 846)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Size = New System.Drawing.Size(1070, 24)
        Me.ProjectID.Location = New System.Drawing.Point(10, 876)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Size = New System.Drawing.Size(60, 22)
        Me.ProjectID.Visible = False
        Me.ProjectItemID.Location = New System.Drawing.Point(10, 876)
        Me.ProjectItemID.Name = "ProjectItemID"
        Me.ProjectItemID.Size = New System.Drawing.Size(60, 22)
        Me.ProjectItemID.Visible = False
        Me.FatoraBusy.Location = New System.Drawing.Point(1090, 879)
        Me.FatoraBusy.Name = "FatoraBusy"
        Me.ShippingCustomerMobile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingCustomerMobile.Location = New System.Drawing.Point(10, 876)
        Me.ShippingCustomerMobile.Name = "ShippingCustomerMobile"
        Me.ShippingCustomerMobile.Size = New System.Drawing.Size(1070, 24)
        Me.ShippingCustomerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingCustomerName.Location = New System.Drawing.Point(10, 906)
        Me.ShippingCustomerName.Name = "ShippingCustomerName"
        Me.ShippingCustomerName.Size = New System.Drawing.Size(1070, 24)
        Me.LabelControl54.Location = New System.Drawing.Point(1090, 939)
        Me.LabelControl54.Name = "LabelControl54"
        Me.LabelControl54.Text = "الراجع"
        Me.ShippingRajaa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingRajaa.Location = New System.Drawing.Point(10, 936)
        Me.ShippingRajaa.Name = "ShippingRajaa"
        Me.ShippingRajaa.Size = New System.Drawing.Size(1070, 24)
        Me.LabelControl55.Location = New System.Drawing.Point(1090, 969)
        Me.LabelControl55.Text = "العنوان"
        Me.LabelControl55.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl55.Name = "LabelControl55"
        Me.ShippingAdress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingAdress.Location = New System.Drawing.Point(10, 966)
        Me.ShippingAdress.Name = "ShippingAdress"
        Me.ShippingAdress.Size = New System.Drawing.Size(1070, 24)
        Me.ShippingNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShippingNote.Location = New System.Drawing.Point(10, 996)
        Me.ShippingNote.Name = "ShippingNote"
        Me.ShippingNote.Size = New System.Drawing.Size(1070, 24)
        Me.SaveStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveStatus.Location = New System.Drawing.Point(10, 1026)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Size = New System.Drawing.Size(1070, 24)
        Me.BtnSmartDeviceOFF.Location = New System.Drawing.Point(10, 1056)
        Me.BtnSmartDeviceOFF.Name = "BtnSmartDeviceOFF"
        Me.BtnSmartDeviceOFF.Size = New System.Drawing.Size(104, 28)
        Me.BtnFatoraMasrof2.Location = New System.Drawing.Point(120, 1056)
        Me.BtnFatoraMasrof2.Name = "BtnFatoraMasrof2"
        Me.BtnFatoraMasrof2.Text = "مصروفات الفاتورة"
        Me.BtnFatoraMasrof2.Size = New System.Drawing.Size(104, 28)
        Me.BtnSearchFatora.Location = New System.Drawing.Point(120, 58)
        Me.BtnSearchFatora.Name = "BtnSearchFatora"
        Me.BtnSearchFatora.Text = "بحث"
        Me.BtnSearchFatora.Size = New System.Drawing.Size(104, 28)
        Me.BtnPrintDeviceData.Location = New System.Drawing.Point(340, 1056)
        Me.BtnPrintDeviceData.Name = "BtnPrintDeviceData"
        Me.BtnPrintDeviceData.Size = New System.Drawing.Size(104, 28)
        Me.BtnSaveDeviceData.Location = New System.Drawing.Point(450, 1056)
        Me.BtnSaveDeviceData.Name = "BtnSaveDeviceData"
        Me.BtnSaveDeviceData.Size = New System.Drawing.Size(104, 28)
        Me.BtnAddTreeName.Location = New System.Drawing.Point(560, 1056)
        Me.BtnAddTreeName.Name = "BtnAddTreeName"
        Me.BtnAddTreeName.Size = New System.Drawing.Size(104, 28)
        Me.BtnEsal.Location = New System.Drawing.Point(340, 98)
        Me.BtnEsal.Name = "BtnEsal"
        Me.BtnEsal.Text = "إيصال المستند"
        Me.BtnEsal.Size = New System.Drawing.Size(104, 28)
        Me.BtnNewFatore.Location = New System.Drawing.Point(10, 58)
        Me.BtnNewFatore.Text = "إنشاء"
        Me.BtnNewFatore.Name = "BtnNewFatore"
        Me.BtnNewFatore.Size = New System.Drawing.Size(104, 28)
        Me.BtnOpenChashDrawer.Location = New System.Drawing.Point(120, 132)
        Me.BtnOpenChashDrawer.Visible = False
        Me.BtnOpenChashDrawer.Name = "BtnOpenChashDrawer"
        Me.BtnOpenChashDrawer.Text = "فتح درج النقدية"
        Me.BtnOpenChashDrawer.Size = New System.Drawing.Size(104, 28)
        Me.BtnBarQaidTaswya.Location = New System.Drawing.Point(450, 98)
        Me.BtnBarQaidTaswya.Name = "BtnBarQaidTaswya"
        Me.BtnBarQaidTaswya.Text = "قيد التسوية"
        Me.BtnBarQaidTaswya.Size = New System.Drawing.Size(104, 28)
        Me.BtnConvertToFatoraPay.Location = New System.Drawing.Point(1110, 98)
        Me.BtnConvertToFatoraPay.Visible = False
        Me.BtnConvertToFatoraPay.Name = "BtnConvertToFatoraPay"
        Me.BtnConvertToFatoraPay.Text = "تحويل إلى فاتورة مبيعات"
        Me.BtnConvertToFatoraPay.Size = New System.Drawing.Size(104, 28)
        Me.BtnClearGridRows.Location = New System.Drawing.Point(10, 1090)
        Me.BtnClearGridRows.Name = "BtnClearGridRows"
        Me.BtnClearGridRows.Size = New System.Drawing.Size(104, 28)
        Me.BtnSetSarPay.Location = New System.Drawing.Point(560, 98)
        Me.BtnSetSarPay.Name = "BtnSetSarPay"
        Me.BtnSetSarPay.Text = "تعديل الأسعار"
        Me.BtnSetSarPay.Size = New System.Drawing.Size(104, 28)
        Me.GroupControl1.Size = New System.Drawing.Size(1240, 1132)
        Me.GroupControl1.Controls.Add(Me.DocumentNo)
        Me.GroupControl1.Controls.Add(Me.ExternalRef)
        Me.GroupControl1.Controls.Add(Me.SmartOpenGeam)
        Me.GroupControl1.Controls.Add(Me.LabelExternalRef)
        Me.GroupControl1.Controls.Add(Me.EndGeamTime)
        Me.GroupControl1.Controls.Add(Me.LabelControl60)
        Me.GroupControl1.Controls.Add(Me.ShippingComName)
        Me.GroupControl1.Controls.Add(Me.ShippingComID)
        Me.GroupControl1.Controls.Add(Me.LabelControl32)
        Me.GroupControl1.Controls.Add(Me.FatoraPayShraType)
        Me.GroupControl1.Controls.Add(Me.FatoraDocumentType)
        Me.GroupControl1.Controls.Add(Me.FatoraPayShraID)
        Me.GroupControl1.Controls.Add(Me.LabelControl38)
        Me.GroupControl1.Controls.Add(Me.FatoraPayShraName)
        Me.GroupControl1.Controls.Add(Me.ClassificationEditor)
        Me.GroupControl1.Controls.Add(Me.DocumentDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.TreeMelsavel)
        Me.GroupControl1.Controls.Add(Me.FatoraSarType)
        Me.GroupControl1.Controls.Add(Me.FatoraID)
        Me.GroupControl1.Controls.Add(Me.LblTreeName)
        Me.GroupControl1.Controls.Add(Me.TreeName)
        Me.GroupControl1.Controls.Add(Me.TreeID)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.UnitKmia)
        Me.GroupControl1.Controls.Add(Me.LblTitel)
        Me.GroupControl1.Controls.Add(Me.ItemCost)
        Me.GroupControl1.Controls.Add(Me.InvoiceBalanceScopeLabel)
        Me.GroupControl1.Controls.Add(Me.DeviceFixType)
        Me.GroupControl1.Controls.Add(Me.DocumentWait)
        Me.GroupControl1.Controls.Add(Me.DeviceCustomerMobile)
        Me.GroupControl1.Controls.Add(Me.DocumentID)
        Me.GroupControl1.Controls.Add(Me.DeviceCustomerName)
        Me.GroupControl1.Controls.Add(Me.DeviceNote)
        Me.GroupControl1.Controls.Add(Me.FatoraTalabyaType)
        Me.GroupControl1.Controls.Add(Me.TxtUserKhazenaQema)
        Me.GroupControl1.Controls.Add(Me.TalabyaID)
        Me.GroupControl1.Controls.Add(Me.Altol)
        Me.GroupControl1.Controls.Add(Me.Alard)
        Me.GroupControl1.Controls.Add(Me.Alertefa)
        Me.GroupControl1.Controls.Add(Me.Aladad)
        Me.GroupControl1.Controls.Add(Me.UserName)
        Me.GroupControl1.Controls.Add(Me.LabelControl12)
        Me.GroupControl1.Controls.Add(Me.FatoraNote)
        Me.GroupControl1.Controls.Add(Me.LabelProject)
        Me.GroupControl1.Controls.Add(Me.ProjectName)
        Me.GroupControl1.Controls.Add(Me.ProjectID)
        Me.GroupControl1.Controls.Add(Me.ProjectItemID)
        Me.GroupControl1.Controls.Add(Me.FatoraBusy)
        Me.GroupControl1.Controls.Add(Me.ShippingCustomerMobile)
        Me.GroupControl1.Controls.Add(Me.ShippingCustomerName)
        Me.GroupControl1.Controls.Add(Me.LabelControl54)
        Me.GroupControl1.Controls.Add(Me.ShippingRajaa)
        Me.GroupControl1.Controls.Add(Me.LabelControl55)
        Me.GroupControl1.Controls.Add(Me.ShippingAdress)
        Me.GroupControl1.Controls.Add(Me.ShippingNote)
        Me.GroupControl1.Controls.Add(Me.SaveStatus)
        Me.GroupControl1.Controls.Add(Me.BtnSmartDeviceOFF)
        Me.GroupControl1.Controls.Add(Me.BtnFatoraMasrof2)
        Me.GroupControl1.Controls.Add(Me.BtnSearchFatora)
        Me.GroupControl1.Controls.Add(Me.BtnPrintDeviceData)
        Me.GroupControl1.Controls.Add(Me.BtnSaveDeviceData)
        Me.GroupControl1.Controls.Add(Me.BtnAddTreeName)
        Me.GroupControl1.Controls.Add(Me.BtnNewFatore)
        Me.GroupControl1.Controls.Add(Me.BtnClearGridRows)
        Me.GroupControl1.Location = New System.Drawing.Point(10, 30)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl2.Location = New System.Drawing.Point(10, 1168)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(1240, 36)
        Me.GroupControl11.Location = New System.Drawing.Point(10, 1210)
        Me.GroupControl11.Name = "GroupControl11"
        Me.GroupControl11.Size = New System.Drawing.Size(1240, 36)
        Me.PanelTop.Size = New System.Drawing.Size(1260, 1258)
        Me.PanelTop.Controls.Add(Me.GroupControl1)
        Me.PanelTop.Controls.Add(Me.GroupControl2)
        Me.PanelTop.Controls.Add(Me.GroupControl11)
        Me.PanelTop.Location = New System.Drawing.Point(10, 6)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.AutoScroll = True
        Me.FatoraDetailsNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraDetailsNote.Location = New System.Drawing.Point(10, 30)
        Me.FatoraDetailsNote.Name = "FatoraDetailsNote"
        Me.FatoraDetailsNote.Size = New System.Drawing.Size(1090, 24)
        Me.LabelControl9.Location = New System.Drawing.Point(10, 63)
        Me.LabelControl9.Name = "LabelControl9"
        Me.SidePaneHeader.Size = New System.Drawing.Size(1260, 90)
        Me.SidePaneHeader.Controls.Add(Me.FatoraDetailsNote)
        Me.SidePaneHeader.Controls.Add(Me.LabelControl9)
        Me.SidePaneHeader.Location = New System.Drawing.Point(10, 1270)
        Me.SidePaneHeader.Name = "SidePaneHeader"
        Me.OrderWfBillBadge.Location = New System.Drawing.Point(10, 33)
        Me.OrderWfBillBadge.Name = "OrderWfBillBadge"
        Me.OrderWfStateBadge.Location = New System.Drawing.Point(10, 57)
        Me.OrderWfStateBadge.Name = "OrderWfStateBadge"
        Me.OrderWfFulfilBadge.Location = New System.Drawing.Point(10, 81)
        Me.OrderWfFulfilBadge.Name = "OrderWfFulfilBadge"
        Me.BtnOrderWfCreateFulfil.Location = New System.Drawing.Point(10, 102)
        Me.BtnOrderWfCreateFulfil.Name = "BtnOrderWfCreateFulfil"
        Me.BtnOrderWfCreateFulfil.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfWorkOrder.Location = New System.Drawing.Point(120, 102)
        Me.BtnOrderWfWorkOrder.Name = "BtnOrderWfWorkOrder"
        Me.BtnOrderWfWorkOrder.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfProduceList.Location = New System.Drawing.Point(230, 102)
        Me.BtnOrderWfProduceList.Name = "BtnOrderWfProduceList"
        Me.BtnOrderWfProduceList.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfCreateOrder.Location = New System.Drawing.Point(340, 102)
        Me.BtnOrderWfCreateOrder.Name = "BtnOrderWfCreateOrder"
        Me.BtnOrderWfCreateOrder.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfQuotes.Location = New System.Drawing.Point(450, 102)
        Me.BtnOrderWfQuotes.Name = "BtnOrderWfQuotes"
        Me.BtnOrderWfQuotes.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfBillList.Location = New System.Drawing.Point(560, 102)
        Me.BtnOrderWfBillList.Name = "BtnOrderWfBillList"
        Me.BtnOrderWfBillList.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfOrdersList.Location = New System.Drawing.Point(670, 102)
        Me.BtnOrderWfOrdersList.Name = "BtnOrderWfOrdersList"
        Me.BtnOrderWfOrdersList.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfReopen.Location = New System.Drawing.Point(780, 102)
        Me.BtnOrderWfReopen.Name = "BtnOrderWfReopen"
        Me.BtnOrderWfReopen.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfConfirm.Location = New System.Drawing.Point(890, 102)
        Me.BtnOrderWfConfirm.Name = "BtnOrderWfConfirm"
        Me.BtnOrderWfConfirm.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfProduce.Location = New System.Drawing.Point(1000, 102)
        Me.BtnOrderWfProduce.Name = "BtnOrderWfProduce"
        Me.BtnOrderWfProduce.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfPrice.Location = New System.Drawing.Point(1110, 102)
        Me.BtnOrderWfPrice.Name = "BtnOrderWfPrice"
        Me.BtnOrderWfPrice.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfCreateBill.Location = New System.Drawing.Point(10, 136)
        Me.BtnOrderWfCreateBill.Name = "BtnOrderWfCreateBill"
        Me.BtnOrderWfCreateBill.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfFulfilList.Location = New System.Drawing.Point(120, 136)
        Me.BtnOrderWfFulfilList.Name = "BtnOrderWfFulfilList"
        Me.BtnOrderWfFulfilList.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfSource.Location = New System.Drawing.Point(230, 136)
        Me.BtnOrderWfSource.Name = "BtnOrderWfSource"
        Me.BtnOrderWfSource.Size = New System.Drawing.Size(104, 28)
        Me.BtnOrderWfClose.Location = New System.Drawing.Point(340, 136)
        Me.BtnOrderWfClose.Name = "BtnOrderWfClose"
        Me.BtnOrderWfClose.Size = New System.Drawing.Size(104, 28)
        Me.OrderWorkflowLayout.Controls.Add(Me.OrderWfBillBadge)
        Me.OrderWorkflowLayout.Controls.Add(Me.OrderWfStateBadge)
        Me.OrderWorkflowLayout.Controls.Add(Me.OrderWfFulfilBadge)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfCreateFulfil)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfWorkOrder)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfProduceList)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfCreateOrder)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfQuotes)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfBillList)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfOrdersList)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfReopen)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfConfirm)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfProduce)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfPrice)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfCreateBill)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfFulfilList)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfSource)
        Me.OrderWorkflowLayout.Controls.Add(Me.BtnOrderWfClose)
        Me.OrderWorkflowLayout.Location = New System.Drawing.Point(10, 30)
        Me.OrderWorkflowLayout.Name = "OrderWorkflowLayout"
        Me.OrderWorkflowLayout.RowCount = 1
        Me.OrderWorkflowLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.OrderWorkflowLayout.Size = New System.Drawing.Size(1240, 178)
        Me.OrderWorkflowStrip.Controls.Add(Me.OrderWorkflowLayout)
        Me.OrderWorkflowStrip.Location = New System.Drawing.Point(10, 1366)
        Me.OrderWorkflowStrip.Name = "OrderWorkflowStrip"
        Me.OrderWorkflowStrip.Size = New System.Drawing.Size(1260, 220)
        Me.EntryTipLabel.Location = New System.Drawing.Point(10, 33)
        Me.EntryTipLabel.Name = "EntryTipLabel"
        Me.BtnEntryTipClose.Location = New System.Drawing.Point(10, 54)
        Me.BtnEntryTipClose.Name = "BtnEntryTipClose"
        Me.BtnEntryTipClose.Size = New System.Drawing.Size(104, 28)
        Me.EntryTipPanel.Size = New System.Drawing.Size(1260, 96)
        Me.EntryTipPanel.Controls.Add(Me.EntryTipLabel)
        Me.EntryTipPanel.Controls.Add(Me.BtnEntryTipClose)
        Me.EntryTipPanel.Location = New System.Drawing.Point(10, 1592)
        Me.EntryTipPanel.Name = "EntryTipPanel"
        Me.SidePanelTop.Size = New System.Drawing.Size(1280, 260)
        Me.SidePanelTop.Controls.Add(Me.InvoiceServiceCommands)
        Me.SidePanelTop.Controls.Add(Me.PanelTop)
        Me.SidePanelTop.Controls.Add(Me.SidePaneHeader)
        Me.SidePanelTop.Controls.Add(Me.OrderWorkflowStrip)
        Me.SidePanelTop.Controls.Add(Me.EntryTipPanel)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.AutoScroll = True
        Me.SidePanelTop.Name = "SidePanelTop"
        '
        'SidePanelRight
        '
        Me.LabelControl18.Location = New System.Drawing.Point(230, 9)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Text = "طريقة الدفع"
        Me.FatoraType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraType.Location = New System.Drawing.Point(10, 6)
        Me.FatoraType.Name = "FatoraType"
        Me.FatoraType.Size = New System.Drawing.Size(210, 24)
        Me.FatoraType.Properties.Items.AddRange(New Object() {"خالص", "غير خالص", "فاتورة حجز", "في الطريق"})
        Me.FatoraType.Tag = "index"
        Me.TreeCostID.Location = New System.Drawing.Point(10, 36)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Size = New System.Drawing.Size(60, 22)
        Me.TreeCostID.Visible = False
        Me.TreeCostName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeCostName.Location = New System.Drawing.Point(10, 36)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Size = New System.Drawing.Size(210, 24)
        Me.LabelControl27.Location = New System.Drawing.Point(230, 69)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Text = "مركز تكلفة الإدخال"
        Me.ToTreeCostID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToTreeCostID.Location = New System.Drawing.Point(10, 66)
        Me.ToTreeCostID.Name = "ToTreeCostID"
        Me.ToTreeCostID.Size = New System.Drawing.Size(210, 24)
        Me.ToTreeCostName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToTreeCostName.Location = New System.Drawing.Point(10, 96)
        Me.ToTreeCostName.Name = "ToTreeCostName"
        Me.ToTreeCostName.Size = New System.Drawing.Size(210, 24)
        Me.LabelControl29.Location = New System.Drawing.Point(230, 129)
        Me.LabelControl29.Name = "LabelControl29"
        Me.LabelControl29.Text = "مركز تكلفة الإخراج"
        Me.FromTreeCostID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FromTreeCostID.Location = New System.Drawing.Point(10, 126)
        Me.FromTreeCostID.Name = "FromTreeCostID"
        Me.FromTreeCostID.Size = New System.Drawing.Size(210, 24)
        Me.FromTreeCostName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FromTreeCostName.Location = New System.Drawing.Point(10, 156)
        Me.FromTreeCostName.Name = "FromTreeCostName"
        Me.FromTreeCostName.Size = New System.Drawing.Size(210, 24)
        Me.CurrID.Location = New System.Drawing.Point(10, 186)
        Me.CurrID.Name = "CurrID"
        Me.CurrID.Size = New System.Drawing.Size(60, 22)
        Me.CurrID.Visible = False
        Me.LabelControl28.Location = New System.Drawing.Point(230, 189)
        Me.LabelControl28.Text = "العملة"
        Me.LabelControl28.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl28.Name = "LabelControl28"
        Me.CurrName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrName.Location = New System.Drawing.Point(10, 186)
        Me.CurrName.Name = "CurrName"
        Me.CurrName.Size = New System.Drawing.Size(210, 24)
        Me.CurrSarf.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrSarf.Location = New System.Drawing.Point(10, 216)
        Me.CurrSarf.Name = "CurrSarf"
        Me.CurrSarf.Size = New System.Drawing.Size(210, 24)
        Me.BtnInfo.Location = New System.Drawing.Point(10, 246)
        Me.BtnInfo.Name = "BtnInfo"
        Me.BtnInfo.Text = "معلومات"
        Me.BtnInfo.Size = New System.Drawing.Size(104, 28)
        Me.BtnArsheef.Location = New System.Drawing.Point(120, 246)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.Text = "الأرشيف"
        Me.BtnArsheef.Size = New System.Drawing.Size(104, 28)
        Me.BtnKashfHesab.Location = New System.Drawing.Point(230, 246)
        Me.BtnKashfHesab.Name = "BtnKashfHesab"
        Me.BtnKashfHesab.Text = "كشف حساب"
        Me.BtnKashfHesab.Size = New System.Drawing.Size(104, 28)
        Me.BtnExcel.Location = New System.Drawing.Point(10, 280)
        Me.BtnExcel.Name = "BtnExcel"
        Me.BtnExcel.Text = "الاستيراد الذكي"
        Me.BtnExcel.Size = New System.Drawing.Size(104, 28)
        Me.BtnExportSila.Location = New System.Drawing.Point(120, 280)
        Me.BtnExportSila.Name = "BtnExportSila"
        Me.BtnExportSila.Text = "تصدير إلى سيلا"
        Me.BtnExportSila.Size = New System.Drawing.Size(104, 28)
        Me.BtnCostumPrint.Location = New System.Drawing.Point(230, 280)
        Me.BtnCostumPrint.Name = "BtnCostumPrint"
        Me.BtnCostumPrint.Text = "طباعة مصروفات الفاتورة"
        Me.BtnCostumPrint.Size = New System.Drawing.Size(104, 28)
        Me.UnitID.Location = New System.Drawing.Point(10, 30)
        Me.UnitID.Name = "UnitID"
        Me.UnitID.Size = New System.Drawing.Size(60, 22)
        Me.UnitID.Visible = False
        Me.LabelItemBarcode.Location = New System.Drawing.Point(210, 33)
        Me.LabelItemBarcode.Name = "LabelItemBarcode"
        Me.CurrSar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrSar.Location = New System.Drawing.Point(10, 30)
        Me.CurrSar.Name = "CurrSar"
        Me.CurrSar.Size = New System.Drawing.Size(190, 24)
        Me.LabelControl3.Location = New System.Drawing.Point(210, 63)
        Me.LabelControl3.Text = "المجموع"
        Me.LabelControl3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl3.Name = "LabelControl3"
        Me.Sum.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Sum.Location = New System.Drawing.Point(10, 60)
        Me.Sum.Name = "Sum"
        Me.Sum.Size = New System.Drawing.Size(190, 24)
        Me.LabelControl36.Location = New System.Drawing.Point(10, 93)
        Me.LabelControl36.Name = "LabelControl36"
        Me.LabelSar.Location = New System.Drawing.Point(10, 117)
        Me.LabelSar.Name = "LabelSar"
        Me.LabelControl8.Location = New System.Drawing.Point(10, 141)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl10.Location = New System.Drawing.Point(10, 165)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl11.Location = New System.Drawing.Point(10, 189)
        Me.LabelControl11.Name = "LabelControl11"
        Me.Btn2.Location = New System.Drawing.Point(10, 30)
        Me.Btn2.Name = "Btn2"
        Me.Btn2.Size = New System.Drawing.Size(104, 28)
        Me.Btn3.Location = New System.Drawing.Point(120, 30)
        Me.Btn3.Name = "Btn3"
        Me.Btn3.Size = New System.Drawing.Size(104, 28)
        Me.Btn4.Location = New System.Drawing.Point(230, 30)
        Me.Btn4.Name = "Btn4"
        Me.Btn4.Size = New System.Drawing.Size(104, 28)
        Me.Btn5.Location = New System.Drawing.Point(10, 64)
        Me.Btn5.Name = "Btn5"
        Me.Btn5.Size = New System.Drawing.Size(104, 28)
        Me.Btn6.Location = New System.Drawing.Point(120, 64)
        Me.Btn6.Name = "Btn6"
        Me.Btn6.Size = New System.Drawing.Size(104, 28)
        Me.Btn7.Location = New System.Drawing.Point(230, 64)
        Me.Btn7.Name = "Btn7"
        Me.Btn7.Size = New System.Drawing.Size(104, 28)
        Me.Btn8.Location = New System.Drawing.Point(10, 98)
        Me.Btn8.Name = "Btn8"
        Me.Btn8.Size = New System.Drawing.Size(104, 28)
        Me.Btn9.Location = New System.Drawing.Point(120, 98)
        Me.Btn9.Name = "Btn9"
        Me.Btn9.Size = New System.Drawing.Size(104, 28)
        Me.BtnComma.Location = New System.Drawing.Point(230, 98)
        Me.BtnComma.Name = "BtnComma"
        Me.BtnComma.Size = New System.Drawing.Size(104, 28)
        Me.Btn0.Location = New System.Drawing.Point(10, 132)
        Me.Btn0.Name = "Btn0"
        Me.Btn0.Size = New System.Drawing.Size(104, 28)
        Me.BtnDel.Location = New System.Drawing.Point(120, 132)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.Size = New System.Drawing.Size(104, 28)
        Me.Btn1.Location = New System.Drawing.Point(230, 132)
        Me.Btn1.Name = "Btn1"
        Me.Btn1.Size = New System.Drawing.Size(104, 28)
        Me.GroupControl3.Size = New System.Drawing.Size(340, 174)
        Me.GroupControl3.Controls.Add(Me.Btn2)
        Me.GroupControl3.Controls.Add(Me.Btn3)
        Me.GroupControl3.Controls.Add(Me.Btn4)
        Me.GroupControl3.Controls.Add(Me.Btn5)
        Me.GroupControl3.Controls.Add(Me.Btn6)
        Me.GroupControl3.Controls.Add(Me.Btn7)
        Me.GroupControl3.Controls.Add(Me.Btn8)
        Me.GroupControl3.Controls.Add(Me.Btn9)
        Me.GroupControl3.Controls.Add(Me.BtnComma)
        Me.GroupControl3.Controls.Add(Me.Btn0)
        Me.GroupControl3.Controls.Add(Me.BtnDel)
        Me.GroupControl3.Controls.Add(Me.Btn1)
        Me.GroupControl3.Location = New System.Drawing.Point(10, 210)
        Me.GroupControl3.Name = "GroupControl3"
        Me.BtnDeleteItem.Location = New System.Drawing.Point(10, 30)
        Me.BtnDeleteItem.Name = "BtnDeleteItem"
        Me.BtnDeleteItem.Size = New System.Drawing.Size(104, 28)
        Me.BtnSearchItem.Location = New System.Drawing.Point(120, 30)
        Me.BtnSearchItem.Name = "BtnSearchItem"
        Me.BtnSearchItem.Size = New System.Drawing.Size(104, 28)
        Me.BtnMinusFatoraKmia.Location = New System.Drawing.Point(230, 30)
        Me.BtnMinusFatoraKmia.Name = "BtnMinusFatoraKmia"
        Me.BtnMinusFatoraKmia.Size = New System.Drawing.Size(104, 28)
        Me.BtnAddFatoraKmia.Location = New System.Drawing.Point(10, 64)
        Me.BtnAddFatoraKmia.Name = "BtnAddFatoraKmia"
        Me.BtnAddFatoraKmia.Size = New System.Drawing.Size(104, 28)
        Me.GroupControl4.Size = New System.Drawing.Size(340, 106)
        Me.GroupControl4.Controls.Add(Me.BtnDeleteItem)
        Me.GroupControl4.Controls.Add(Me.BtnSearchItem)
        Me.GroupControl4.Controls.Add(Me.BtnMinusFatoraKmia)
        Me.GroupControl4.Controls.Add(Me.BtnAddFatoraKmia)
        Me.GroupControl4.Location = New System.Drawing.Point(10, 390)
        Me.GroupControl4.Name = "GroupControl4"
        Me.LabelControl33.Location = New System.Drawing.Point(190, 33)
        Me.LabelControl33.Text = "السعر الأول"
        Me.LabelControl33.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl33.Name = "LabelControl33"
        Me.ItemSar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSar.Location = New System.Drawing.Point(10, 30)
        Me.ItemSar.Name = "ItemSar"
        Me.ItemSar.Size = New System.Drawing.Size(170, 24)
        Me.ItemSarJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSarJ.Location = New System.Drawing.Point(10, 60)
        Me.ItemSarJ.Name = "ItemSarJ"
        Me.ItemSarJ.Size = New System.Drawing.Size(170, 24)
        Me.ItemSarJJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSarJJ.Location = New System.Drawing.Point(10, 90)
        Me.ItemSarJJ.Name = "ItemSarJJ"
        Me.ItemSarJJ.Size = New System.Drawing.Size(170, 24)
        Me.LabelControl15.Location = New System.Drawing.Point(10, 123)
        Me.LabelControl15.Name = "LabelControl15"
        Me.GroupSar.Size = New System.Drawing.Size(340, 150)
        Me.GroupSar.Controls.Add(Me.LabelControl33)
        Me.GroupSar.Controls.Add(Me.ItemSar)
        Me.GroupSar.Controls.Add(Me.ItemSarJ)
        Me.GroupSar.Controls.Add(Me.ItemSarJJ)
        Me.GroupSar.Controls.Add(Me.LabelControl15)
        Me.GroupSar.Location = New System.Drawing.Point(10, 502)
        Me.GroupSar.Name = "GroupSar"
        Me.SlahiaDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SlahiaDate.Location = New System.Drawing.Point(10, 30)
        Me.SlahiaDate.Name = "SlahiaDate"
        Me.SlahiaDate.Size = New System.Drawing.Size(170, 24)
        Me.LabelControl14.Location = New System.Drawing.Point(190, 63)
        Me.LabelControl14.Text = "المخزن"
        Me.LabelControl14.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl14.Name = "LabelControl14"
        Me.StoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StoreName.Location = New System.Drawing.Point(10, 60)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Size = New System.Drawing.Size(170, 24)
        Me.StoreID.Location = New System.Drawing.Point(10, 90)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Size = New System.Drawing.Size(60, 22)
        Me.StoreID.Visible = False
        Me.GroupSlahiaDate.Size = New System.Drawing.Size(340, 96)
        Me.GroupSlahiaDate.Controls.Add(Me.SlahiaDate)
        Me.GroupSlahiaDate.Controls.Add(Me.LabelControl14)
        Me.GroupSlahiaDate.Controls.Add(Me.StoreName)
        Me.GroupSlahiaDate.Controls.Add(Me.StoreID)
        Me.GroupSlahiaDate.Location = New System.Drawing.Point(10, 658)
        Me.GroupSlahiaDate.Name = "GroupSlahiaDate"
        Me.ToStoreID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToStoreID.Location = New System.Drawing.Point(10, 30)
        Me.ToStoreID.Name = "ToStoreID"
        Me.ToStoreID.Size = New System.Drawing.Size(170, 24)
        Me.LabelControl17.Location = New System.Drawing.Point(190, 63)
        Me.LabelControl17.Name = "LabelControl17"
        Me.ToStoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToStoreName.Location = New System.Drawing.Point(10, 60)
        Me.ToStoreName.Name = "ToStoreName"
        Me.ToStoreName.Size = New System.Drawing.Size(170, 24)
        Me.FromStoreID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FromStoreID.Location = New System.Drawing.Point(10, 90)
        Me.FromStoreID.Name = "FromStoreID"
        Me.FromStoreID.Size = New System.Drawing.Size(170, 24)
        Me.LabelControl16.Location = New System.Drawing.Point(190, 123)
        Me.LabelControl16.Name = "LabelControl16"
        Me.FromStoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FromStoreName.Location = New System.Drawing.Point(10, 120)
        Me.FromStoreName.Name = "FromStoreName"
        Me.FromStoreName.Size = New System.Drawing.Size(170, 24)
        Me.ShowItemCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowItemCost.Location = New System.Drawing.Point(10, 150)
        Me.ShowItemCost.Name = "ShowItemCost"
        Me.ShowItemCost.Size = New System.Drawing.Size(170, 24)
        Me.LabelBottom.Location = New System.Drawing.Point(190, 183)
        Me.LabelBottom.Name = "LabelBottom"
        Me.ShowFatoraRebah.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowFatoraRebah.Location = New System.Drawing.Point(10, 180)
        Me.ShowFatoraRebah.Name = "ShowFatoraRebah"
        Me.ShowFatoraRebah.Size = New System.Drawing.Size(170, 24)
        Me.ChSkipAddKmia.Location = New System.Drawing.Point(10, 210)
        Me.ChSkipAddKmia.Name = "ChSkipAddKmia"
        Me.ChSkipAddKmia.Size = New System.Drawing.Size(320, 24)
        Me.LabelControl19.Location = New System.Drawing.Point(10, 243)
        Me.LabelControl19.Name = "LabelControl19"
        Me.BtnPrev.Location = New System.Drawing.Point(10, 264)
        Me.BtnPrev.Name = "BtnPrev"
        Me.BtnPrev.Size = New System.Drawing.Size(104, 28)
        Me.BtnNext.Location = New System.Drawing.Point(120, 264)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.Size = New System.Drawing.Size(104, 28)
        Me.ShowCost.Location = New System.Drawing.Point(230, 264)
        Me.ShowCost.Name = "ShowCost"
        Me.ShowCost.Size = New System.Drawing.Size(104, 28)
        Me.ShowRebah.Location = New System.Drawing.Point(10, 298)
        Me.ShowRebah.Name = "ShowRebah"
        Me.ShowRebah.Size = New System.Drawing.Size(104, 28)
        Me.BtnPrintTaslem.Location = New System.Drawing.Point(120, 298)
        Me.BtnPrintTaslem.Name = "BtnPrintTaslem"
        Me.BtnPrintTaslem.Size = New System.Drawing.Size(104, 28)
        Me.GroupStore.Size = New System.Drawing.Size(340, 340)
        Me.GroupStore.Controls.Add(Me.ToStoreID)
        Me.GroupStore.Controls.Add(Me.LabelControl17)
        Me.GroupStore.Controls.Add(Me.ToStoreName)
        Me.GroupStore.Controls.Add(Me.FromStoreID)
        Me.GroupStore.Controls.Add(Me.LabelControl16)
        Me.GroupStore.Controls.Add(Me.FromStoreName)
        Me.GroupStore.Controls.Add(Me.ShowItemCost)
        Me.GroupStore.Controls.Add(Me.LabelBottom)
        Me.GroupStore.Controls.Add(Me.ShowFatoraRebah)
        Me.GroupStore.Controls.Add(Me.ChSkipAddKmia)
        Me.GroupStore.Controls.Add(Me.LabelControl19)
        Me.GroupStore.Controls.Add(Me.BtnPrev)
        Me.GroupStore.Controls.Add(Me.BtnNext)
        Me.GroupStore.Controls.Add(Me.ShowCost)
        Me.GroupStore.Controls.Add(Me.ShowRebah)
        Me.GroupStore.Controls.Add(Me.BtnPrintTaslem)
        Me.GroupStore.Location = New System.Drawing.Point(10, 760)
        Me.GroupStore.Name = "GroupStore"
        Me.LabelControl4.Location = New System.Drawing.Point(20, 1139)
        Me.LabelControl4.Name = "LabelControl4"
        Me.BtnAddNewItemBarocde.Location = New System.Drawing.Point(20, 1160)
        Me.BtnAddNewItemBarocde.Name = "BtnAddNewItemBarocde"
        Me.BtnAddNewItemBarocde.Size = New System.Drawing.Size(104, 28)
        Me.BtnFinalTableFatora.Location = New System.Drawing.Point(230, 132)
        Me.BtnFinalTableFatora.Visible = False
        Me.BtnFinalTableFatora.Name = "BtnFinalTableFatora"
        Me.BtnFinalTableFatora.Text = "الجدول النهائي"
        Me.BtnFinalTableFatora.Size = New System.Drawing.Size(104, 28)
        Me.GroupControlSide.Size = New System.Drawing.Size(360, 2618)
        Me.GroupControlSide.Controls.Add(Me.LabelControl4)
        Me.GroupControlSide.Controls.Add(Me.BtnAddNewItemBarocde)
        Me.GroupPrice.Location = New System.Drawing.Point(10, 1106)
        Me.GroupPrice.Name = "GroupPrice"
        Me.GroupPrice.Size = New System.Drawing.Size(340, 96)
        Me.GroupPrices.Location = New System.Drawing.Point(10, 1208)
        Me.GroupPrices.Name = "GroupPrices"
        Me.GroupPrices.Size = New System.Drawing.Size(340, 36)
        Me.GroupBarcode.Location = New System.Drawing.Point(10, 1250)
        Me.GroupBarcode.Name = "GroupBarcode"
        Me.GroupBarcode.Size = New System.Drawing.Size(340, 36)
        Me.LabelControl35.Location = New System.Drawing.Point(10, 33)
        Me.LabelControl35.Name = "LabelControl35"
        Me.GroupControl7.Size = New System.Drawing.Size(320, 60)
        Me.GroupControl7.Controls.Add(Me.LabelControl35)
        Me.GroupControl7.Location = New System.Drawing.Point(10, 30)
        Me.GroupControl7.Name = "GroupControl7"
        Me.GroupControl8.Location = New System.Drawing.Point(10, 96)
        Me.GroupControl8.Name = "GroupControl8"
        Me.GroupControl8.Size = New System.Drawing.Size(320, 36)
        Me.GroupControl9.Location = New System.Drawing.Point(10, 138)
        Me.GroupControl9.Name = "GroupControl9"
        Me.GroupControl9.Size = New System.Drawing.Size(320, 36)
        Me.GroupControl10.Location = New System.Drawing.Point(10, 180)
        Me.GroupControl10.Name = "GroupControl10"
        Me.GroupControl10.Size = New System.Drawing.Size(320, 36)
        Me.GroupCysarex.Size = New System.Drawing.Size(340, 228)
        Me.GroupCysarex.Controls.Add(Me.GroupControl7)
        Me.GroupCysarex.Controls.Add(Me.GroupControl8)
        Me.GroupCysarex.Controls.Add(Me.GroupControl9)
        Me.GroupCysarex.Controls.Add(Me.GroupControl10)
        Me.GroupCysarex.Location = New System.Drawing.Point(10, 1292)
        Me.GroupCysarex.Name = "GroupCysarex"
        Me.LblMaxUnity.Location = New System.Drawing.Point(190, 33)
        Me.LblMaxUnity.Name = "LblMaxUnity"
        Me.MaxUnitKmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxUnitKmia.Location = New System.Drawing.Point(10, 30)
        Me.MaxUnitKmia.Name = "MaxUnitKmia"
        Me.MaxUnitKmia.Size = New System.Drawing.Size(170, 24)
        Me.CustomerMaxMelsavel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomerMaxMelsavel.Location = New System.Drawing.Point(10, 60)
        Me.CustomerMaxMelsavel.Name = "CustomerMaxMelsavel"
        Me.CustomerMaxMelsavel.Size = New System.Drawing.Size(170, 24)
        Me.ChHideTreeMelsavel.Location = New System.Drawing.Point(10, 90)
        Me.ChHideTreeMelsavel.Name = "ChHideTreeMelsavel"
        Me.ChHideTreeMelsavel.Size = New System.Drawing.Size(320, 24)
        Me.FatoraGridNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraGridNote.Location = New System.Drawing.Point(10, 120)
        Me.FatoraGridNote.Name = "FatoraGridNote"
        Me.FatoraGridNote.Size = New System.Drawing.Size(170, 24)
        Me.ReportFatoraType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportFatoraType.Location = New System.Drawing.Point(10, 150)
        Me.ReportFatoraType.Name = "ReportFatoraType"
        Me.ReportFatoraType.Properties.Items.AddRange(New Object() {"الإفتراضي", "A5", "80*80"})
        Me.ReportFatoraType.Size = New System.Drawing.Size(170, 24)
        Me.ChShowSadadForm.Location = New System.Drawing.Point(10, 180)
        Me.ChShowSadadForm.Name = "ChShowSadadForm"
        Me.ChShowSadadForm.Size = New System.Drawing.Size(320, 24)
        Me.CurrFatoraAlmadfoCard.Location = New System.Drawing.Point(10, 213)
        Me.CurrFatoraAlmadfoCard.Name = "CurrFatoraAlmadfoCard"
        Me.FatoraAlmadfoCard.Location = New System.Drawing.Point(10, 237)
        Me.FatoraAlmadfoCard.Name = "FatoraAlmadfoCard"
        Me.TreeID_Card.Location = New System.Drawing.Point(10, 261)
        Me.TreeID_Card.Name = "TreeID_Card"
        Me.LabelControl26.Location = New System.Drawing.Point(10, 285)
        Me.LabelControl26.Name = "LabelControl26"
        Me.BtnSetFatoraNote.Location = New System.Drawing.Point(780, 98)
        Me.BtnSetFatoraNote.Name = "BtnSetFatoraNote"
        Me.BtnSetFatoraNote.Text = "ملاحظة الفاتورة"
        Me.BtnSetFatoraNote.Size = New System.Drawing.Size(104, 28)
        Me.BtnSetFatoraItemCost.Location = New System.Drawing.Point(890, 98)
        Me.BtnSetFatoraItemCost.Name = "BtnSetFatoraItemCost"
        Me.BtnSetFatoraItemCost.Text = "إعادة ترصيد أسعار تكلفة الأصناف"
        Me.BtnSetFatoraItemCost.Size = New System.Drawing.Size(104, 28)
        Me.BtnGarmetraAmal.Location = New System.Drawing.Point(340, 132)
        Me.BtnGarmetraAmal.Visible = False
        Me.BtnGarmetraAmal.Name = "BtnGarmetraAmal"
        Me.BtnGarmetraAmal.Text = "أمر عمل"
        Me.BtnGarmetraAmal.Size = New System.Drawing.Size(104, 28)
        Me.BtnKhazena.Location = New System.Drawing.Point(10, 340)
        Me.BtnKhazena.Name = "BtnKhazena"
        Me.BtnKhazena.Size = New System.Drawing.Size(104, 28)
        Me.BtnFatoraNisba.Location = New System.Drawing.Point(120, 340)
        Me.BtnFatoraNisba.Name = "BtnFatoraNisba"
        Me.BtnFatoraNisba.Size = New System.Drawing.Size(104, 28)
        Me.GroupMaxUnity.Size = New System.Drawing.Size(340, 382)
        Me.GroupMaxUnity.Controls.Add(Me.LblMaxUnity)
        Me.GroupMaxUnity.Controls.Add(Me.MaxUnitKmia)
        Me.GroupMaxUnity.Controls.Add(Me.CustomerMaxMelsavel)
        Me.GroupMaxUnity.Controls.Add(Me.ChHideTreeMelsavel)
        Me.GroupMaxUnity.Controls.Add(Me.FatoraGridNote)
        Me.GroupMaxUnity.Controls.Add(Me.ReportFatoraType)
        Me.GroupMaxUnity.Controls.Add(Me.ChShowSadadForm)
        Me.GroupMaxUnity.Controls.Add(Me.CurrFatoraAlmadfoCard)
        Me.GroupMaxUnity.Controls.Add(Me.FatoraAlmadfoCard)
        Me.GroupMaxUnity.Controls.Add(Me.TreeID_Card)
        Me.GroupMaxUnity.Controls.Add(Me.LabelControl26)
        Me.GroupMaxUnity.Controls.Add(Me.BtnKhazena)
        Me.GroupMaxUnity.Controls.Add(Me.BtnFatoraNisba)
        Me.GroupMaxUnity.Location = New System.Drawing.Point(10, 1526)
        Me.GroupMaxUnity.Name = "GroupMaxUnity"
        Me.LabelControl13.Location = New System.Drawing.Point(190, 33)
        Me.LabelControl13.Name = "LabelControl13"
        Me.EstehqaqDay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EstehqaqDay.Location = New System.Drawing.Point(10, 30)
        Me.EstehqaqDay.Name = "EstehqaqDay"
        Me.EstehqaqDay.Size = New System.Drawing.Size(170, 24)
        Me.LabelControl30.Location = New System.Drawing.Point(190, 63)
        Me.LabelControl30.Text = "تاريخ الاستحقاق"
        Me.LabelControl30.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl30.Name = "LabelControl30"
        Me.EstehqaqDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EstehqaqDate.Location = New System.Drawing.Point(10, 60)
        Me.EstehqaqDate.Name = "EstehqaqDate"
        Me.EstehqaqDate.Size = New System.Drawing.Size(170, 24)
        Me.ReminderDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReminderDate.Location = New System.Drawing.Point(10, 90)
        Me.ReminderDate.Name = "ReminderDate"
        Me.ReminderDate.Size = New System.Drawing.Size(170, 24)
        Me.ReminderTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReminderTime.Location = New System.Drawing.Point(10, 120)
        Me.ReminderTime.Name = "ReminderTime"
        Me.ReminderTime.Size = New System.Drawing.Size(170, 24)
        Me.ReminderNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReminderNote.Location = New System.Drawing.Point(10, 150)
        Me.ReminderNote.Name = "ReminderNote"
        Me.ReminderNote.Size = New System.Drawing.Size(170, 24)
        Me.LabelBranch.Location = New System.Drawing.Point(190, 183)
        Me.LabelBranch.Text = "الفرع"
        Me.LabelBranch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelBranch.Name = "LabelBranch"
        Me.BranchName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BranchName.Location = New System.Drawing.Point(10, 180)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Size = New System.Drawing.Size(170, 24)
        Me.BranchID.Location = New System.Drawing.Point(10, 210)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Size = New System.Drawing.Size(60, 22)
        Me.BranchID.Visible = False
        Me.LabelReminderDate.Location = New System.Drawing.Point(190, 213)
        Me.LabelReminderDate.Name = "LabelReminderDate"
        Me.FatoraItemCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraItemCount.Location = New System.Drawing.Point(10, 210)
        Me.FatoraItemCount.Name = "FatoraItemCount"
        Me.FatoraItemCount.Size = New System.Drawing.Size(170, 24)
        Me.LabelReminderNote.Location = New System.Drawing.Point(10, 243)
        Me.LabelReminderNote.Name = "LabelReminderNote"
        Me.BtnSaveAsFinalFatora.Location = New System.Drawing.Point(1000, 4)
        Me.BtnSaveAsFinalFatora.Name = "BtnSaveAsFinalFatora"
        Me.BtnSaveAsFinalFatora.Size = New System.Drawing.Size(104, 28)
        Me.BtnCopyFatora.Location = New System.Drawing.Point(230, 98)
        Me.BtnCopyFatora.Name = "BtnCopyFatora"
        Me.BtnCopyFatora.Text = "فاتورة مماثلة"
        Me.BtnCopyFatora.Size = New System.Drawing.Size(104, 28)
        Me.DonDocumentLable.Location = New System.Drawing.Point(230, 264)
        Me.DonDocumentLable.Name = "DonDocumentLable"
        Me.DonDocumentLable.Size = New System.Drawing.Size(104, 28)
        Me.BtnConvertedLink.Location = New System.Drawing.Point(1110, 38)
        Me.BtnConvertedLink.Name = "BtnConvertedLink"
        Me.BtnConvertedLink.Size = New System.Drawing.Size(104, 28)
        Me.BtnUndoConversion.Location = New System.Drawing.Point(1110, 4)
        Me.BtnUndoConversion.Name = "BtnUndoConversion"
        Me.BtnUndoConversion.Size = New System.Drawing.Size(104, 28)
        Me.GroupItemCost.Size = New System.Drawing.Size(340, 340)
        Me.GroupItemCost.Controls.Add(Me.LabelControl13)
        Me.GroupItemCost.Controls.Add(Me.EstehqaqDay)
        Me.GroupItemCost.Controls.Add(Me.LabelControl30)
        Me.GroupItemCost.Controls.Add(Me.EstehqaqDate)
        Me.GroupItemCost.Controls.Add(Me.ReminderDate)
        Me.GroupItemCost.Controls.Add(Me.ReminderTime)
        Me.GroupItemCost.Controls.Add(Me.ReminderNote)
        Me.GroupItemCost.Controls.Add(Me.LabelBranch)
        Me.GroupItemCost.Controls.Add(Me.BranchName)
        Me.GroupItemCost.Controls.Add(Me.BranchID)
        Me.GroupItemCost.Controls.Add(Me.LabelReminderDate)
        Me.GroupItemCost.Controls.Add(Me.FatoraItemCount)
        Me.GroupItemCost.Controls.Add(Me.LabelReminderNote)
        Me.GroupItemCost.Controls.Add(Me.DonDocumentLable)
        Me.GroupItemCost.Location = New System.Drawing.Point(10, 1914)
        Me.GroupItemCost.Name = "GroupItemCost"
        Me.BtnClearItemDetails_2.Location = New System.Drawing.Point(10, 30)
        Me.BtnClearItemDetails_2.Name = "BtnClearItemDetails_2"
        Me.BtnClearItemDetails_2.Size = New System.Drawing.Size(104, 28)
        Me.GroupShortCutButon.Size = New System.Drawing.Size(340, 72)
        Me.GroupShortCutButon.Controls.Add(Me.BtnClearItemDetails_2)
        Me.GroupShortCutButon.Location = New System.Drawing.Point(10, 2260)
        Me.GroupShortCutButon.Name = "GroupShortCutButon"
        Me.CysarexBarcode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CysarexBarcode.Location = New System.Drawing.Point(10, 30)
        Me.CysarexBarcode.Name = "CysarexBarcode"
        Me.CysarexBarcode.Size = New System.Drawing.Size(170, 24)
        Me.Alhozma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Alhozma.Location = New System.Drawing.Point(10, 60)
        Me.Alhozma.Name = "Alhozma"
        Me.Alhozma.Size = New System.Drawing.Size(170, 24)
        Me.CysarexBarcodeID.Location = New System.Drawing.Point(10, 90)
        Me.CysarexBarcodeID.Name = "CysarexBarcodeID"
        Me.CysarexBarcodeID.Size = New System.Drawing.Size(60, 22)
        Me.CysarexBarcodeID.Visible = False
        Me.TreeID_Khazena.Location = New System.Drawing.Point(190, 93)
        Me.TreeID_Khazena.Name = "TreeID_Khazena"
        Me.ItemLastSarShra.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemLastSarShra.Location = New System.Drawing.Point(10, 90)
        Me.ItemLastSarShra.Name = "ItemLastSarShra"
        Me.ItemLastSarShra.Size = New System.Drawing.Size(170, 24)
        Me.LabelItemLastSarShra.Location = New System.Drawing.Point(190, 123)
        Me.LabelItemLastSarShra.Name = "LabelItemLastSarShra"
        Me.XtraTabControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(10, 120)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.Size = New System.Drawing.Size(170, 24)
        Me.BtnPrintAsGroup.Location = New System.Drawing.Point(10, 150)
        Me.BtnPrintAsGroup.Name = "BtnPrintAsGroup"
        Me.BtnPrintAsGroup.Size = New System.Drawing.Size(104, 28)
        Me.BtnPrint_Recipt.Location = New System.Drawing.Point(120, 150)
        Me.BtnPrint_Recipt.Name = "BtnPrint_Recipt"
        Me.BtnPrint_Recipt.Size = New System.Drawing.Size(104, 28)
        Me.BtnReportDesigner.Location = New System.Drawing.Point(1000, 98)
        Me.BtnReportDesigner.Name = "BtnReportDesigner"
        Me.BtnReportDesigner.Text = "تصميم التقرير"
        Me.BtnReportDesigner.Size = New System.Drawing.Size(104, 28)
        Me.BtnMardodPayShra.Location = New System.Drawing.Point(120, 98)
        Me.BtnMardodPayShra.Name = "BtnMardodPayShra"
        Me.BtnMardodPayShra.Text = "فاتورة مردودات"
        Me.BtnMardodPayShra.Size = New System.Drawing.Size(104, 28)
        Me.GroupSmartDevice.Size = New System.Drawing.Size(340, 226)
        Me.GroupSmartDevice.Controls.Add(Me.CysarexBarcode)
        Me.GroupSmartDevice.Controls.Add(Me.Alhozma)
        Me.GroupSmartDevice.Controls.Add(Me.CysarexBarcodeID)
        Me.GroupSmartDevice.Controls.Add(Me.TreeID_Khazena)
        Me.GroupSmartDevice.Controls.Add(Me.ItemLastSarShra)
        Me.GroupSmartDevice.Controls.Add(Me.LabelItemLastSarShra)
        Me.GroupSmartDevice.Controls.Add(Me.XtraTabControl1)
        Me.GroupSmartDevice.Controls.Add(Me.BtnPrintAsGroup)
        Me.GroupSmartDevice.Controls.Add(Me.BtnPrint_Recipt)
        Me.GroupSmartDevice.Location = New System.Drawing.Point(10, 2338)
        Me.GroupSmartDevice.Name = "GroupSmartDevice"
        Me.PanelItemBoxHost.Location = New System.Drawing.Point(10, 2570)
        Me.PanelItemBoxHost.Name = "PanelItemBoxHost"
        Me.PanelItemBoxHost.Size = New System.Drawing.Size(340, 36)
        Me.GroupControlSide.Controls.Add(Me.UnitID)
        Me.GroupControlSide.Controls.Add(Me.LabelItemBarcode)
        Me.GroupPrice.Controls.Add(Me.CurrSar)
        Me.GroupControlSide.Controls.Add(Me.LabelControl3)
        Me.GroupPrice.Controls.Add(Me.Sum)
        Me.GroupControlSide.Controls.Add(Me.LabelControl36)
        Me.GroupControlSide.Controls.Add(Me.LabelSar)
        Me.GroupControlSide.Controls.Add(Me.LabelControl8)
        Me.GroupControlSide.Controls.Add(Me.LabelControl10)
        Me.GroupControlSide.Controls.Add(Me.LabelControl11)
        Me.GroupControlSide.Controls.Add(Me.GroupControl3)
        Me.GroupControlSide.Controls.Add(Me.GroupControl4)
        Me.GroupControlSide.Controls.Add(Me.GroupSar)
        Me.GroupControlSide.Controls.Add(Me.GroupSlahiaDate)
        Me.GroupControlSide.Controls.Add(Me.GroupStore)
        Me.EntryRowHost.Size = New System.Drawing.Size(860, 40)
        Me.EntryRowHost.Controls.Add(Me.GroupPrice)
        Me.GroupControlSide.Controls.Add(Me.GroupPrices)
        Me.GroupControlSide.Controls.Add(Me.GroupBarcode)
        Me.GroupControlSide.Controls.Add(Me.GroupCysarex)
        Me.GroupControlSide.Controls.Add(Me.GroupMaxUnity)
        Me.GroupControlSide.Controls.Add(Me.GroupItemCost)
        Me.GroupControlSide.Controls.Add(Me.GroupShortCutButon)
        Me.GroupControlSide.Controls.Add(Me.GroupSmartDevice)
        Me.GroupControlSide.Controls.Add(Me.PanelItemBoxHost)
        Me.GroupControlSide.Location = New System.Drawing.Point(10, 316)
        Me.GroupControlSide.Name = "GroupControlSide"
        Me.BtnSidePanelRail.Location = New System.Drawing.Point(10, 30)
        Me.BtnSidePanelRail.Name = "BtnSidePanelRail"
        Me.BtnSidePanelRail.Size = New System.Drawing.Size(104, 28)
        Me.PanelSidePanelRail.Size = New System.Drawing.Size(360, 72)
        Me.PanelSidePanelRail.Controls.Add(Me.BtnSidePanelRail)
        Me.PanelSidePanelRail.Location = New System.Drawing.Point(10, 2940)
        Me.PanelSidePanelRail.Name = "PanelSidePanelRail"
        Me.SidePanelRight.Size = New System.Drawing.Size(380, 700)
        Me.SidePanelRight.Controls.Add(Me.LabelControl18)
        Me.SidePanelRight.Controls.Add(Me.FatoraType)
        Me.SidePanelRight.Controls.Add(Me.TreeCostID)
        Me.SidePanelRight.Controls.Add(Me.TreeCostName)
        Me.SidePanelRight.Controls.Add(Me.LabelControl27)
        Me.SidePanelRight.Controls.Add(Me.ToTreeCostID)
        Me.SidePanelRight.Controls.Add(Me.ToTreeCostName)
        Me.SidePanelRight.Controls.Add(Me.LabelControl29)
        Me.SidePanelRight.Controls.Add(Me.FromTreeCostID)
        Me.SidePanelRight.Controls.Add(Me.FromTreeCostName)
        Me.SidePanelRight.Controls.Add(Me.CurrID)
        Me.SidePanelRight.Controls.Add(Me.LabelControl28)
        Me.SidePanelRight.Controls.Add(Me.CurrName)
        Me.SidePanelRight.Controls.Add(Me.CurrSarf)
        Me.SidePanelRight.Controls.Add(Me.BtnInfo)
        Me.SidePanelRight.Controls.Add(Me.BtnArsheef)
        Me.SidePanelRight.Controls.Add(Me.BtnKashfHesab)
        Me.SidePanelRight.Controls.Add(Me.BtnExcel)
        Me.SidePanelRight.Controls.Add(Me.BtnExportSila)
        Me.SidePanelRight.Controls.Add(Me.BtnCostumPrint)
        Me.SidePanelRight.Controls.Add(Me.GroupControlSide)
        Me.SidePanelRight.Controls.Add(Me.PanelSidePanelRail)
        Me.SidePanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanelRight.AutoScroll = True
        Me.SidePanelRight.Name = "SidePanelRight"
        '
        'SidePanelBottom
        '
        Me.CurrFatoraAlsafy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrFatoraAlsafy.Location = New System.Drawing.Point(10, 30)
        Me.CurrFatoraAlsafy.Name = "CurrFatoraAlsafy"
        Me.CurrFatoraAlsafy.Size = New System.Drawing.Size(1090, 24)
        Me.lbl_alkhasm.Location = New System.Drawing.Point(1110, 63)
        Me.lbl_alkhasm.Name = "lbl_alkhasm"
        Me.CurrFatoraTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrFatoraTotal.Location = New System.Drawing.Point(10, 60)
        Me.CurrFatoraTotal.Name = "CurrFatoraTotal"
        Me.CurrFatoraTotal.Size = New System.Drawing.Size(1090, 24)
        Me.CurrFatoraAlkhasm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrFatoraAlkhasm.Location = New System.Drawing.Point(10, 90)
        Me.CurrFatoraAlkhasm.Name = "CurrFatoraAlkhasm"
        Me.CurrFatoraAlkhasm.Size = New System.Drawing.Size(1090, 24)
        Me.lbl_total.Location = New System.Drawing.Point(1110, 123)
        Me.lbl_total.Name = "lbl_total"
        Me.FatoraPCs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraPCs.Location = New System.Drawing.Point(10, 120)
        Me.FatoraPCs.Name = "FatoraPCs"
        Me.FatoraPCs.Size = New System.Drawing.Size(1090, 24)
        Me.LabelControl22.Location = New System.Drawing.Point(1110, 153)
        Me.LabelControl22.Text = "رقم الصنف"
        Me.LabelControl22.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl22.Name = "LabelControl22"
        Me.ItemID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemID.Location = New System.Drawing.Point(10, 150)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Size = New System.Drawing.Size(1090, 24)
        Me.LabelAddSarNisba.Location = New System.Drawing.Point(1110, 183)
        Me.LabelAddSarNisba.Name = "LabelAddSarNisba"
        Me.Kmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Kmia.Location = New System.Drawing.Point(10, 180)
        Me.Kmia.Name = "Kmia"
        Me.Kmia.Size = New System.Drawing.Size(1090, 24)
        Me.DocumentType.Location = New System.Drawing.Point(10, 213)
        Me.DocumentType.Name = "DocumentType"
        Me.BtnEnter.Location = New System.Drawing.Point(10, 234)
        Me.BtnEnter.Name = "BtnEnter"
        Me.BtnEnter.Size = New System.Drawing.Size(104, 28)
        Me.BtnSaveItem.Name = "BtnSaveItem"
        Me.BtnSaveItem.Text = "حفظ"
        Me.GroupTotal.Size = New System.Drawing.Size(1260, 276)
        Me.GroupTotal.Controls.Add(Me.CurrFatoraAlsafy)
        Me.GroupTotal.Controls.Add(Me.lbl_alkhasm)
        Me.GroupTotal.Controls.Add(Me.CurrFatoraTotal)
        Me.GroupTotal.Controls.Add(Me.CurrFatoraAlkhasm)
        Me.GroupTotal.Controls.Add(Me.lbl_total)
        Me.GroupTotal.Controls.Add(Me.FatoraPCs)
        Me.GroupTotal.Controls.Add(Me.LabelControl22)
        Me.GroupTotal.Controls.Add(Me.ItemID)
        Me.GroupTotal.Controls.Add(Me.LabelAddSarNisba)
        Me.GroupTotal.Controls.Add(Me.Kmia)
        Me.GroupTotal.Controls.Add(Me.DocumentType)
        Me.GroupTotal.Controls.Add(Me.BtnEnter)
        Me.GroupTotal.Location = New System.Drawing.Point(10, 6)
        Me.GroupTotal.Name = "GroupTotal"
        Me.FatoraAlsafy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraAlsafy.Location = New System.Drawing.Point(10, 30)
        Me.FatoraAlsafy.Name = "FatoraAlsafy"
        Me.FatoraAlsafy.Size = New System.Drawing.Size(1090, 24)
        Me.FatoraAlkhasm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraAlkhasm.Location = New System.Drawing.Point(10, 60)
        Me.FatoraAlkhasm.Name = "FatoraAlkhasm"
        Me.FatoraAlkhasm.Size = New System.Drawing.Size(1090, 24)
        Me.FatoraTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FatoraTotal.Location = New System.Drawing.Point(10, 90)
        Me.FatoraTotal.Name = "FatoraTotal"
        Me.FatoraTotal.Size = New System.Drawing.Size(1090, 24)
        Me.LabelSysCurrName.Location = New System.Drawing.Point(10, 123)
        Me.LabelSysCurrName.Name = "LabelSysCurrName"
        Me.FatoraAlbaqy.Location = New System.Drawing.Point(10, 147)
        Me.FatoraAlbaqy.Name = "FatoraAlbaqy"
        Me.FatoraAlmadfo.Location = New System.Drawing.Point(10, 171)
        Me.FatoraAlmadfo.Name = "FatoraAlmadfo"
        Me.LabelControl25.Location = New System.Drawing.Point(10, 195)
        Me.LabelControl25.Name = "LabelControl25"
        Me.LabelControl24.Location = New System.Drawing.Point(10, 219)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl23.Location = New System.Drawing.Point(10, 243)
        Me.LabelControl23.Name = "LabelControl23"
        Me.LabelControl21.Location = New System.Drawing.Point(10, 267)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl20.Location = New System.Drawing.Point(10, 291)
        Me.LabelControl20.Name = "LabelControl20"
        Me.BtnFatoraMasrof.Location = New System.Drawing.Point(670, 98)
        Me.BtnFatoraMasrof.Name = "BtnFatoraMasrof"
        Me.BtnFatoraMasrof.Text = "مصروفات الفاتورة"
        Me.BtnFatoraMasrof.Size = New System.Drawing.Size(104, 28)
        Me.GroupDefultCurrQema.Size = New System.Drawing.Size(1260, 354)
        Me.GroupDefultCurrQema.Controls.Add(Me.FatoraAlsafy)
        Me.GroupDefultCurrQema.Controls.Add(Me.FatoraAlkhasm)
        Me.GroupDefultCurrQema.Controls.Add(Me.FatoraTotal)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelSysCurrName)
        Me.GroupDefultCurrQema.Controls.Add(Me.FatoraAlbaqy)
        Me.GroupDefultCurrQema.Controls.Add(Me.FatoraAlmadfo)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl25)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl24)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl23)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl21)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl20)
        Me.GroupDefultCurrQema.Location = New System.Drawing.Point(10, 288)
        Me.GroupDefultCurrQema.Name = "GroupDefultCurrQema"
        Me.LabelControl34.Location = New System.Drawing.Point(1110, 33)
        Me.LabelControl34.Name = "LabelControl34"
        Me.DocumentDateTaslem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DocumentDateTaslem.Location = New System.Drawing.Point(10, 30)
        Me.DocumentDateTaslem.Name = "DocumentDateTaslem"
        Me.DocumentDateTaslem.Size = New System.Drawing.Size(1090, 24)
        Me.BtnPrintQRCode.Location = New System.Drawing.Point(10, 60)
        Me.BtnPrintQRCode.Name = "BtnPrintQRCode"
        Me.BtnPrintQRCode.Size = New System.Drawing.Size(104, 28)
        Me.BtnSearchSlahiaDate.Location = New System.Drawing.Point(120, 60)
        Me.BtnSearchSlahiaDate.Name = "BtnSearchSlahiaDate"
        Me.BtnSearchSlahiaDate.Size = New System.Drawing.Size(104, 28)
        Me.BtnStoreOrders.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnStoreOrders.Location = New System.Drawing.Point(10, 38)
        Me.BtnStoreOrders.Name = "BtnStoreOrders"
        Me.BtnStoreOrders.Size = New System.Drawing.Size(1070, 24)
        Me.CurrAlkhasmNisba.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrAlkhasmNisba.Location = New System.Drawing.Point(10, 68)
        Me.CurrAlkhasmNisba.Name = "CurrAlkhasmNisba"
        Me.CurrAlkhasmNisba.Size = New System.Drawing.Size(1070, 24)
        Me.QaidID.Location = New System.Drawing.Point(10, 98)
        Me.QaidID.Name = "QaidID"
        Me.QaidID.Size = New System.Drawing.Size(60, 22)
        Me.QaidID.Visible = False
        Me.CurrFatoraAlbaqy.Location = New System.Drawing.Point(10, 101)
        Me.CurrFatoraAlbaqy.Name = "CurrFatoraAlbaqy"
        Me.CurrFatoraAlmadfo.Location = New System.Drawing.Point(10, 125)
        Me.CurrFatoraAlmadfo.Name = "CurrFatoraAlmadfo"
        Me.BtnInvoiceLock.Location = New System.Drawing.Point(10, 4)
        Me.BtnInvoiceLock.Name = "BtnInvoiceLock"
        Me.BtnInvoiceLock.Size = New System.Drawing.Size(104, 28)
        Me.BtnInvoiceMore.Location = New System.Drawing.Point(120, 4)
        Me.BtnInvoiceMore.Name = "BtnInvoiceMore"
        Me.BtnInvoiceMore.Text = "المزيد"
        Me.BtnInvoiceMore.Size = New System.Drawing.Size(104, 28)
        Me.BtnPrintMenu.Location = New System.Drawing.Point(230, 4)
        Me.BtnPrintMenu.Name = "BtnPrintMenu"
        Me.BtnPrintMenu.Text = "طباعة"
        Me.BtnPrintMenu.Size = New System.Drawing.Size(104, 28)
        Me.BtnInvoiceTopMore.Location = New System.Drawing.Point(340, 4)
        Me.BtnInvoiceTopMore.Name = "BtnInvoiceTopMore"
        Me.BtnInvoiceTopMore.Text = "المزيد"
        Me.BtnInvoiceTopMore.Size = New System.Drawing.Size(104, 28)
        ' (its menu holds no item: every «المزيد» command is in BtnInvoiceMore's)
        Me.BtnInvoiceTopMore.Visible = False
        Me.BtnFatoraDon.Location = New System.Drawing.Point(450, 4)
        Me.BtnFatoraDon.Text = "اعتماد المستند"
        Me.BtnFatoraDon.Name = "BtnFatoraDon"
        Me.BtnFatoraDon.Size = New System.Drawing.Size(104, 28)
        Me.BtnDocumentWait.Location = New System.Drawing.Point(560, 4)
        Me.BtnDocumentWait.Name = "BtnDocumentWait"
        Me.BtnDocumentWait.Text = "تعليق"
        Me.BtnDocumentWait.Size = New System.Drawing.Size(104, 28)
        Me.BtnShorCut.Location = New System.Drawing.Point(670, 4)
        Me.BtnShorCut.Name = "BtnShorCut"
        Me.BtnShorCut.Text = "الإختصارات"
        Me.BtnShorCut.Size = New System.Drawing.Size(104, 28)
        Me.BtnClearItemDetails.Location = New System.Drawing.Point(780, 4)
        Me.BtnClearItemDetails.Name = "BtnClearItemDetails"
        Me.BtnClearItemDetails.Size = New System.Drawing.Size(104, 28)
        Me.BtnWaithigFatoraMesg.Location = New System.Drawing.Point(890, 4)
        Me.BtnWaithigFatoraMesg.Name = "BtnWaithigFatoraMesg"
        Me.BtnWaithigFatoraMesg.Size = New System.Drawing.Size(104, 28)
        Me.InvoiceServiceCommands.Size = New System.Drawing.Size(1240, 180)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnStoreOrders)
        Me.InvoiceServiceCommands.Controls.Add(Me.CurrAlkhasmNisba)
        Me.InvoiceServiceCommands.Controls.Add(Me.QaidID)
        Me.InvoiceServiceCommands.Controls.Add(Me.CurrFatoraAlbaqy)
        Me.InvoiceServiceCommands.Controls.Add(Me.CurrFatoraAlmadfo)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnInvoiceLock)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnInvoiceMore)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnPrintMenu)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnInvoiceTopMore)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnFatoraDon)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnDocumentWait)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnShorCut)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnClearItemDetails)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnWaithigFatoraMesg)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnSaveAsFinalFatora)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnConvertedLink)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnUndoConversion)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnMardodPayShra)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnCopyFatora)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnEsal)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnBarQaidTaswya)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnSetSarPay)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnFatoraMasrof)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnSetFatoraNote)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnSetFatoraItemCost)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnReportDesigner)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnConvertToFatoraPay)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnOpenChashDrawer)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnFinalTableFatora)
        Me.InvoiceServiceCommands.Controls.Add(Me.BtnGarmetraAmal)
        Me.InvoiceServiceCommands.Location = New System.Drawing.Point(10, 145)
        Me.InvoiceServiceCommands.Name = "InvoiceServiceCommands"
        Me.GroupButton.Size = New System.Drawing.Size(1260, 288)
        Me.GroupButton.Controls.Add(Me.LabelControl34)
        Me.GroupButton.Controls.Add(Me.DocumentDateTaslem)
        Me.GroupButton.Controls.Add(Me.BtnPrintQRCode)
        Me.GroupButton.Controls.Add(Me.BtnSearchSlahiaDate)
        Me.GroupButton.Location = New System.Drawing.Point(10, 648)
        Me.GroupButton.Name = "GroupButton"
        Me.BtnPrint.Location = New System.Drawing.Point(10, 30)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Size = New System.Drawing.Size(104, 28)
        Me.BtnDelete.Location = New System.Drawing.Point(120, 30)
        Me.BtnDelete.Text = "حذف"
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(104, 28)
        Me.SaveTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveTime.Location = New System.Drawing.Point(10, 30)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Size = New System.Drawing.Size(1070, 24)
        Me.MobileNo.Location = New System.Drawing.Point(10, 63)
        Me.MobileNo.Name = "MobileNo"
        Me.Del.Location = New System.Drawing.Point(10, 87)
        Me.Del.Name = "Del"
        Me.ShiftID.Location = New System.Drawing.Point(10, 111)
        Me.ShiftID.Name = "ShiftID"
        Me.SaveUser.Location = New System.Drawing.Point(10, 135)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveDate.Location = New System.Drawing.Point(10, 159)
        Me.SaveDate.Name = "SaveDate"
        Me.GroupInVisibleField.Size = New System.Drawing.Size(1240, 186)
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.GroupInVisibleField.Controls.Add(Me.MobileNo)
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.ShiftID)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Location = New System.Drawing.Point(10, 66)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.PanelControl1.Size = New System.Drawing.Size(1260, 264)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Location = New System.Drawing.Point(10, 942)
        Me.PanelControl1.Name = "PanelControl1"
        Me.SidePanelBottom.Size = New System.Drawing.Size(1280, 260)
        Me.SidePanelBottom.Controls.Add(Me.GroupTotal)
        Me.SidePanelBottom.Controls.Add(Me.GroupDefultCurrQema)
        Me.SidePanelBottom.Controls.Add(Me.GroupButton)
        Me.SidePanelBottom.Controls.Add(Me.PanelControl1)
        Me.SidePanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanelBottom.AutoScroll = True
        Me.SidePanelBottom.Name = "SidePanelBottom"
        '
        'SidePanelLeft
        '
        Me.XtraTabControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(10, 6)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.Size = New System.Drawing.Size(250, 24)
        Me.HasMarbleDetails.Location = New System.Drawing.Point(10, 30)
        Me.HasMarbleDetails.Name = "HasMarbleDetails"
        Me.HasMarbleDetails.Size = New System.Drawing.Size(60, 22)
        Me.HasMarbleDetails.Visible = False
        Me.ShortcutSplitter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShortcutSplitter.Location = New System.Drawing.Point(10, 30)
        Me.ShortcutSplitter.Name = "ShortcutSplitter"
        Me.ShortcutSplitter.Size = New System.Drawing.Size(230, 24)
        Me.ItemShortcutPanel.Location = New System.Drawing.Point(10, 60)
        Me.ItemShortcutPanel.Name = "ItemShortcutPanel"
        Me.ItemShortcutPanel.Size = New System.Drawing.Size(380, 36)
        Me.ShortcutDockPanel.Location = New System.Drawing.Point(10, 102)
        Me.ShortcutDockPanel.Name = "ShortcutDockPanel"
        Me.ShortcutDockPanel.Size = New System.Drawing.Size(380, 36)
        Me.SidePanelShortcut.Size = New System.Drawing.Size(400, 150)
        Me.SidePanelShortcut.Controls.Add(Me.HasMarbleDetails)
        Me.SidePanelShortcut.Controls.Add(Me.ShortcutSplitter)
        Me.SidePanelShortcut.Controls.Add(Me.ItemShortcutPanel)
        Me.SidePanelShortcut.Controls.Add(Me.ShortcutDockPanel)
        Me.SidePanelShortcut.Location = New System.Drawing.Point(10, 36)
        Me.SidePanelShortcut.Name = "SidePanelShortcut"
        Me.SidePanelLeft.Size = New System.Drawing.Size(100, 700)
        Me.SidePanelLeft.Controls.Add(Me.XtraTabControl1)
        Me.SidePanelLeft.Controls.Add(Me.SidePanelShortcut)
        Me.SidePanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanelLeft.AutoScroll = True
        Me.SidePanelLeft.Name = "SidePanelLeft"
        '
        'SidePanel1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Name = "GridControl1"
        Me.SidePanel1.Controls.Add(Me.GridControl1)
        Me.EntryRowHost.Name = "EntryRowHost"
        Me.EntryBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EntryBar.Name = "EntryBar"
        Me.EntryRowHost.Controls.Add(Me.EntryBar)
        Me.EntryRowHost.Controls.Add(Me.CellItem)
        Me.CellItem.Name = "CellItem"
        Me.CellItem.Size = New System.Drawing.Size(260, 34)
        Me.ItemBarcode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemBarcode.Name = "ItemBarcode"
        Me.CellItem.Controls.Add(Me.ItemBarcode)
        Me.EntryRowHost.Controls.Add(Me.CellUnit)
        Me.CellUnit.Name = "CellUnit"
        Me.CellUnit.Size = New System.Drawing.Size(140, 34)
        Me.UnitName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnitName.Name = "UnitName"
        Me.CellUnit.Controls.Add(Me.UnitName)
        Me.EntryRowHost.Controls.Add(Me.CellQty)
        Me.CellQty.Name = "CellQty"
        Me.CellQty.Size = New System.Drawing.Size(140, 34)
        Me.FatoraKmia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraKmia.Name = "FatoraKmia"
        Me.CellQty.Controls.Add(Me.FatoraKmia)
        Me.EntryRowHost.Controls.Add(Me.CellAdd)
        Me.CellAdd.Name = "CellAdd"
        Me.CellAdd.Size = New System.Drawing.Size(140, 34)
        Me.BtnSaveItem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CellAdd.Controls.Add(Me.BtnSaveItem)
        Me.EntryBar.Controls.Add(Me.LblDimHeight)
        Me.LblDimHeight.Name = "LblDimHeight"
        Me.EntryBar.Controls.Add(Me.LblDimWidth)
        Me.LblDimWidth.Name = "LblDimWidth"
        Me.EntryBar.Controls.Add(Me.LblDimLength)
        Me.LblDimLength.Name = "LblDimLength"
        Me.EntryBar.Controls.Add(Me.LblDimCount)
        Me.LblDimCount.Name = "LblDimCount"
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidePanel1.Name = "SidePanel1"
        Me.ItemBarcode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {Me.EntryItemSearchButton, Me.EntryItemClearButton, Me.EntrySlahiaInputButton})
        Me.GroupControlSide.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {Me.SideFoldButton})
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Visible = False
        '
        'SaveStatus
        '
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Name = "SaveStatus"
        '
        'GridControl1
        '
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemPartNumber, Me.colItemModel, Me.colItemSecondName, Me.colItemMadeYear, Me.colItemStoreName2, Me.colItemAlraqmAltejary, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas, Me.colMontajItemNisba, Me.colItemOnPay, Me.colSmartDeviceID, Me.colAltol, Me.colAlard, Me.colAlertefa, Me.colAladad, Me.colAlhozma, Me.colCysarexBarcode, Me.colCysarexBarcodeID, Me.colItemBayan, Me.colItemImage, Me.colItemCurrID, Me.colKmia, Me.colGridIndex, Me.colUnitKmia, Me.colIDNumber, Me.colOrderWfBilled, Me.colEntrySave, Me.colUnitID, Me.colItemCost, Me.colStoreID, Me.colItemStoreName, Me.colStoreMelsavel, Me.GridItemAlKhasm, Me.colItemAlwasf, Me.colItemAltasnef, Me.colItemGroup, Me.colItemAledafat, Me.colItemSar, Me.colStoreName, Me.colCarIDNo, Me.colItemSarPay, Me.colItemSarPayJ, Me.colItemSarPayJJ, Me.colMaxUnitKmia, Me.colKmiaNisba, Me.colItemKmiaNisba, Me.colItemID, Me.colItemName, Me.colSlahiaDate, Me.colUnitName, Me.colFatoraKmia, Me.colCurrSar, Me.colSum, Me.colOrderWfFulfilled, Me.colOrderWfBilled, Me.colEntrySave, Me.colItemCurrName, Me.colItemCurrID, Me.colDefultItemBarcode})
        '
        'colItemPartNumber
        '
        Me.colItemPartNumber.Caption = "رقم القطعة"
        Me.colItemPartNumber.FieldName = "ItemPartNumber"
        Me.colItemPartNumber.Name = "colItemPartNumber"
        '
        'colItemModel
        '
        Me.colItemModel.Caption = "الموديل"
        Me.colItemModel.FieldName = "ItemModel"
        Me.colItemModel.Name = "colItemModel"
        '
        'colItemSecondName
        '
        Me.colItemSecondName.Caption = "الاسم التجاري"
        Me.colItemSecondName.FieldName = "ItemSecondName"
        Me.colItemSecondName.Name = "colItemSecondName"
        '
        'colItemMadeYear
        '
        Me.colItemMadeYear.Caption = "سنة الصنع"
        Me.colItemMadeYear.FieldName = "ItemMadeYear"
        Me.colItemMadeYear.Name = "colItemMadeYear"
        '
        'colItemStoreName2
        '
        Me.colItemStoreName2.Caption = "مكان التخزين"
        Me.colItemStoreName2.FieldName = "ItemStoreName"
        Me.colItemStoreName2.Name = "colItemStoreName2"
        '
        'colItemAlraqmAltejary
        '
        Me.colItemAlraqmAltejary.Caption = "الرقم التجاري"
        Me.colItemAlraqmAltejary.FieldName = "ItemAlraqmAltejary"
        Me.colItemAlraqmAltejary.Name = "colItemAlraqmAltejary"
        '
        'colItemCarName
        '
        Me.colItemCarName.Caption = "اسم السيارة"
        Me.colItemCarName.FieldName = "ItemCarName"
        Me.colItemCarName.Name = "colItemCarName"
        '
        'colItemCarModel
        '
        Me.colItemCarModel.Caption = "موديل السيارة"
        Me.colItemCarModel.FieldName = "ItemCarModel"
        Me.colItemCarModel.Name = "colItemCarModel"
        '
        'colItemGlassType
        '
        Me.colItemGlassType.Caption = "نوع الزجاج"
        Me.colItemGlassType.FieldName = "ItemGlassType"
        Me.colItemGlassType.Name = "colItemGlassType"
        '
        'colItemGlassColor
        '
        Me.colItemGlassColor.Caption = "لون الزجاج"
        Me.colItemGlassColor.FieldName = "ItemGlassColor"
        Me.colItemGlassColor.Name = "colItemGlassColor"
        '
        'colItemAlmaqas
        '
        Me.colItemAlmaqas.Caption = "المقاس"
        Me.colItemAlmaqas.FieldName = "ItemAlmaqas"
        Me.colItemAlmaqas.Name = "colItemAlmaqas"
        '
        'colMontajItemNisba
        '
        Me.colMontajItemNisba.Caption = "نسبة المنتج"
        Me.colMontajItemNisba.FieldName = "MontajItemNisba"
        Me.colMontajItemNisba.Name = "colMontajItemNisba"
        '
        'colItemOnPay
        '
        Me.colItemOnPay.Caption = "ItemOnPay"
        Me.colItemOnPay.FieldName = "ItemOnPay"
        Me.colItemOnPay.Name = "colItemOnPay"
        '
        'colSmartDeviceID
        '
        Me.colSmartDeviceID.Caption = "SmartDeviceID"
        Me.colSmartDeviceID.FieldName = "SmartDeviceID"
        Me.colSmartDeviceID.Name = "colSmartDeviceID"
        '
        'colAltol
        '
        Me.colAltol.Caption = "الطول (م)"
        Me.colAltol.FieldName = "Altol"
        Me.colAltol.Name = "colAltol"
        '
        'colAlard
        '
        Me.colAlard.Caption = "العرض (م)"
        Me.colAlard.FieldName = "Alard"
        Me.colAlard.Name = "colAlard"
        '
        'colAlertefa
        '
        Me.colAlertefa.Caption = "الإرتفاع"
        Me.colAlertefa.FieldName = "Alertefa"
        Me.colAlertefa.Name = "colAlertefa"
        '
        'colAladad
        '
        Me.colAladad.Caption = "العدد"
        Me.colAladad.FieldName = "Aladad"
        Me.colAladad.Name = "colAladad"
        '
        'colAlhozma
        '
        Me.colAlhozma.Caption = "الحزمة"
        Me.colAlhozma.FieldName = "Alhozma"
        Me.colAlhozma.Name = "colAlhozma"
        '
        'colCysarexBarcode
        '
        Me.colCysarexBarcode.Caption = "CysarexBarcode"
        Me.colCysarexBarcode.FieldName = "CysarexBarcode"
        Me.colCysarexBarcode.Name = "colCysarexBarcode"
        '
        'colCysarexBarcodeID
        '
        Me.colCysarexBarcodeID.Caption = "CysarexBarcodeID"
        Me.colCysarexBarcodeID.FieldName = "CysarexBarcodeID"
        Me.colCysarexBarcodeID.Name = "colCysarexBarcodeID"
        '
        'colItemBayan
        '
        Me.colItemBayan.Caption = "بيان المنتج"
        Me.colItemBayan.FieldName = "ItemBayan"
        Me.colItemBayan.Name = "colItemBayan"
        '
        'colItemImage
        '
        Me.colItemImage.Caption = "صورة الصنف"
        Me.colItemImage.FieldName = "ItemImage"
        Me.colItemImage.Name = "colItemImage"
        '
        'colItemCurrID
        '
        Me.colItemCurrID.FieldName = "ItemCurrID"
        Me.colItemCurrID.Name = "colItemCurrID"
        '
        'colKmia
        '
        Me.colKmia.Caption = "Kmia=FatoraKmia*UnitKmia"
        Me.colKmia.FieldName = "Kmia"
        Me.colKmia.Name = "colKmia"
        '
        'colGridIndex
        '
        Me.colGridIndex.Caption = "ت.م"
        Me.colGridIndex.FieldName = "GridIndex"
        Me.colGridIndex.Name = "colGridIndex"
        Me.colGridIndex.Visible = True
        Me.colGridIndex.VisibleIndex = 0
        '
        'colUnitKmia
        '
        Me.colUnitKmia.Caption = "UnitKmia"
        Me.colUnitKmia.FieldName = "UnitKmia"
        Me.colUnitKmia.Name = "colUnitKmia"
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        '
        'colOrderWfBilled
        '
        Me.colOrderWfBilled.FieldName = "OrderWfBilled"
        Me.colOrderWfBilled.Name = "colOrderWfBilled"
        '
        'colEntrySave
        '
        Me.colEntrySave.FieldName = "EntrySave"
        Me.colEntrySave.Name = "colEntrySave"
        '
        'colUnitID
        '
        Me.colUnitID.Caption = "UnitID"
        Me.colUnitID.FieldName = "UnitID"
        Me.colUnitID.Name = "colUnitID"
        '
        'colItemCost
        '
        Me.colItemCost.Caption = "سعر التكلفة"
        Me.colItemCost.FieldName = "ItemCost"
        Me.colItemCost.Name = "colItemCost"
        '
        'colStoreID
        '
        Me.colStoreID.Caption = "StoreID"
        Me.colStoreID.FieldName = "StoreID"
        Me.colStoreID.Name = "colStoreID"
        '
        'colItemStoreName
        '
        Me.colItemStoreName.Caption = "مكان التخزين"
        Me.colItemStoreName.FieldName = "ItemStoreName"
        Me.colItemStoreName.Name = "colItemStoreName"
        '
        'colStoreMelsavel
        '
        Me.colStoreMelsavel.FieldName = "StoreMelsavel"
        Me.colStoreMelsavel.Name = "colStoreMelsavel"
        '
        'GridItemAlKhasm
        '
        Me.GridItemAlKhasm.Caption = "الخصم"
        Me.GridItemAlKhasm.FieldName = "ItemAlKhasm"
        Me.GridItemAlKhasm.Name = "GridItemAlKhasm"
        '
        'colItemAlwasf
        '
        Me.colItemAlwasf.Caption = "الوصف"
        Me.colItemAlwasf.FieldName = "ItemAlwasf"
        Me.colItemAlwasf.Name = "colItemAlwasf"
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.Caption = "التصنيف"
        Me.colItemAltasnef.FieldName = "ItemAltasnef"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        '
        'colItemGroup
        '
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemGroup"
        Me.colItemGroup.Name = "colItemGroup"
        '
        'colItemAledafat
        '
        Me.colItemAledafat.Caption = "ItemAledafat"
        Me.colItemAledafat.FieldName = "ItemAledafat"
        Me.colItemAledafat.Name = "colItemAledafat"
        '
        'colItemSar
        '
        Me.colItemSar.Caption = "السعر الأول"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.Name = "colItemSar"
        '
        'colStoreName
        '
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.Name = "colStoreName"
        '
        'colCarIDNo
        '
        Me.colCarIDNo.Caption = "رقم الهيكل"
        Me.colCarIDNo.FieldName = "CarIDNo"
        Me.colCarIDNo.Name = "colCarIDNo"
        '
        'colItemSarPay
        '
        Me.colItemSarPay.Caption = "السعر الأول"
        Me.colItemSarPay.FieldName = "ItemSarPay"
        Me.colItemSarPay.Name = "colItemSarPay"
        '
        'colItemSarPayJ
        '
        Me.colItemSarPayJ.Caption = "السعر الثاني"
        Me.colItemSarPayJ.FieldName = "ItemSarPayJ"
        Me.colItemSarPayJ.Name = "colItemSarPayJ"
        '
        'colItemSarPayJJ
        '
        Me.colItemSarPayJJ.FieldName = "ItemSarPayJJ"
        Me.colItemSarPayJJ.Name = "colItemSarPayJJ"
        '
        'colMaxUnitKmia
        '
        Me.colMaxUnitKmia.Caption = "الكمية بالوحدة"
        Me.colMaxUnitKmia.FieldName = "MaxUnitKmia"
        Me.colMaxUnitKmia.Name = "colMaxUnitKmia"
        '
        'colKmiaNisba
        '
        Me.colKmiaNisba.Caption = "KmiaNisba"
        Me.colKmiaNisba.FieldName = "KmiaNisba"
        Me.colKmiaNisba.Name = "colKmiaNisba"
        '
        'colItemKmiaNisba
        '
        Me.colItemKmiaNisba.Caption = "ItemKmiaNisba"
        Me.colItemKmiaNisba.FieldName = "ItemKmiaNisba"
        Me.colItemKmiaNisba.Name = "colItemKmiaNisba"
        '
        'colItemID
        '
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Name = "colItemID"
        Me.colItemID.Visible = True
        Me.colItemID.VisibleIndex = 1
        '
        'colItemName
        '
        Me.colItemName.Caption = "اسم الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 2
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.Caption = "الصلاحية"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.Name = "colSlahiaDate"
        '
        'colUnitName
        '
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 3
        '
        'colFatoraKmia
        '
        Me.colFatoraKmia.Caption = "الكمية"
        Me.colFatoraKmia.FieldName = "FatoraKmia"
        Me.colFatoraKmia.Name = "colFatoraKmia"
        Me.colFatoraKmia.Visible = True
        Me.colFatoraKmia.VisibleIndex = 4
        '
        'colCurrSar
        '
        Me.colCurrSar.Caption = "السعر"
        Me.colCurrSar.FieldName = "CurrSar"
        Me.colCurrSar.Name = "colCurrSar"
        Me.colCurrSar.Visible = True
        Me.colCurrSar.VisibleIndex = 5
        '
        'colSum
        '
        Me.colSum.Caption = "المجموع"
        Me.colSum.FieldName = "Sum"
        Me.colSum.Name = "colSum"
        Me.colSum.Visible = True
        Me.colSum.VisibleIndex = 6
        '
        'colOrderWfFulfilled
        '
        Me.colOrderWfFulfilled.FieldName = "OrderWfFulfilled"
        Me.colOrderWfFulfilled.Name = "colOrderWfFulfilled"
        '
        'colOrderWfBilled
        '
        Me.colOrderWfBilled.FieldName = "OrderWfBilled"
        Me.colOrderWfBilled.Name = "colOrderWfBilled"
        '
        'colEntrySave
        '
        Me.colEntrySave.FieldName = "EntrySave"
        Me.colEntrySave.Name = "colEntrySave"
        '
        'colItemCurrName
        '
        Me.colItemCurrName.Caption = "عملة البيع"
        Me.colItemCurrName.FieldName = "ItemCurrName"
        Me.colItemCurrName.Name = "colItemCurrName"
        '
        'colItemCurrID
        '
        Me.colItemCurrID.FieldName = "ItemCurrID"
        Me.colItemCurrID.Name = "colItemCurrID"
        '
        'GridControl2
        '
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2, Me.GridColumn3, Me.colUnitSar, Me.colUnitMelsavel})
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "UserID"
        Me.GridColumn1.FieldName = "UserID"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "اسم الصنف"
        Me.GridColumn2.FieldName = "ItemName"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "نوع الصنف"
        Me.GridColumn3.FieldName = "ItemType"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 2
        '
        'colUnitSar
        '
        Me.colUnitSar.FieldName = "UnitSar"
        Me.colUnitSar.Name = "colUnitSar"
        Me.colUnitSar.Visible = True
        Me.colUnitSar.VisibleIndex = 3
        '
        'colUnitMelsavel
        '
        Me.colUnitMelsavel.FieldName = "UnitMelsavel"
        Me.colUnitMelsavel.Name = "colUnitMelsavel"
        Me.colUnitMelsavel.Visible = True
        Me.colUnitMelsavel.VisibleIndex = 4
        '
        'GridControl3
        '
        Me.GridControl3.MainView = Me.GridView3
        Me.GridControl3.Name = "GridControl3"
        Me.GridControl3.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView3})
        '
        'GridView3
        '
        Me.GridView3.GridControl = Me.GridControl3
        Me.GridView3.Name = "GridView3"
        '
        'GridView3
        '
        Me.GridView3.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn7, Me.GridColumn8, Me.colItemID_Mardod, Me.GridColumn10, Me.GridColumn11, Me.colUnitID_Mardod, Me.GridColumn13, Me.colUnitKmia_Mardod, Me.colFatoraKmia_Mardod, Me.GridColumn16, Me.colSar_Mardod, Me.GridColumn18, Me.GridColumn19, Me.GridColumn20, Me.GridColumn21})
        '
        'GridColumn7
        '
        Me.GridColumn7.FieldName = "GridColumn7"
        Me.GridColumn7.Name = "GridColumn7"
        Me.GridColumn7.Visible = True
        Me.GridColumn7.VisibleIndex = 0
        '
        'GridColumn8
        '
        Me.GridColumn8.FieldName = "GridColumn8"
        Me.GridColumn8.Name = "GridColumn8"
        Me.GridColumn8.Visible = True
        Me.GridColumn8.VisibleIndex = 1
        '
        'colItemID_Mardod
        '
        Me.colItemID_Mardod.FieldName = "ItemID"
        Me.colItemID_Mardod.Name = "colItemID_Mardod"
        Me.colItemID_Mardod.Visible = True
        Me.colItemID_Mardod.VisibleIndex = 2
        '
        'GridColumn10
        '
        Me.GridColumn10.FieldName = "GridColumn10"
        Me.GridColumn10.Name = "GridColumn10"
        Me.GridColumn10.Visible = True
        Me.GridColumn10.VisibleIndex = 3
        '
        'GridColumn11
        '
        Me.GridColumn11.FieldName = "GridColumn11"
        Me.GridColumn11.Name = "GridColumn11"
        Me.GridColumn11.Visible = True
        Me.GridColumn11.VisibleIndex = 4
        '
        'colUnitID_Mardod
        '
        Me.colUnitID_Mardod.FieldName = "UnitID"
        Me.colUnitID_Mardod.Name = "colUnitID_Mardod"
        Me.colUnitID_Mardod.Visible = True
        Me.colUnitID_Mardod.VisibleIndex = 5
        '
        'GridColumn13
        '
        Me.GridColumn13.FieldName = "GridColumn13"
        Me.GridColumn13.Name = "GridColumn13"
        Me.GridColumn13.Visible = True
        Me.GridColumn13.VisibleIndex = 6
        '
        'colUnitKmia_Mardod
        '
        Me.colUnitKmia_Mardod.FieldName = "UnitKmia"
        Me.colUnitKmia_Mardod.Name = "colUnitKmia_Mardod"
        Me.colUnitKmia_Mardod.Visible = True
        Me.colUnitKmia_Mardod.VisibleIndex = 7
        '
        'colFatoraKmia_Mardod
        '
        Me.colFatoraKmia_Mardod.FieldName = "FatoraKmia"
        Me.colFatoraKmia_Mardod.Name = "colFatoraKmia_Mardod"
        Me.colFatoraKmia_Mardod.Visible = True
        Me.colFatoraKmia_Mardod.VisibleIndex = 8
        '
        'GridColumn16
        '
        Me.GridColumn16.FieldName = "GridColumn16"
        Me.GridColumn16.Name = "GridColumn16"
        Me.GridColumn16.Visible = True
        Me.GridColumn16.VisibleIndex = 9
        '
        'colSar_Mardod
        '
        Me.colSar_Mardod.FieldName = "Sar"
        Me.colSar_Mardod.Name = "colSar_Mardod"
        Me.colSar_Mardod.Visible = True
        Me.colSar_Mardod.VisibleIndex = 10
        '
        'GridColumn18
        '
        Me.GridColumn18.FieldName = "GridColumn18"
        Me.GridColumn18.Name = "GridColumn18"
        Me.GridColumn18.Visible = True
        Me.GridColumn18.VisibleIndex = 11
        '
        'GridColumn19
        '
        Me.GridColumn19.FieldName = "GridColumn19"
        Me.GridColumn19.Name = "GridColumn19"
        Me.GridColumn19.Visible = True
        Me.GridColumn19.VisibleIndex = 12
        '
        'GridColumn20
        '
        Me.GridColumn20.FieldName = "GridColumn20"
        Me.GridColumn20.Name = "GridColumn20"
        Me.GridColumn20.Visible = True
        Me.GridColumn20.VisibleIndex = 13
        '
        'GridColumn21
        '
        Me.GridColumn21.FieldName = "GridColumn21"
        Me.GridColumn21.Name = "GridColumn21"
        Me.GridColumn21.Visible = True
        Me.GridColumn21.VisibleIndex = 14
        '
        'GridControl4
        '
        Me.GridControl4.MainView = Me.GridView4
        Me.GridControl4.Name = "GridControl4"
        Me.GridControl4.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView4})
        '
        'GridView4
        '
        Me.GridView4.GridControl = Me.GridControl4
        Me.GridView4.Name = "GridView4"
        '
        'GridView4
        '
        Me.GridView4.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn4, Me.GridColumn5, Me.colSlahiaStoreName, Me.colSlahiaMelsavel})
        '
        'GridColumn4
        '
        Me.GridColumn4.FieldName = "GridColumn4"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 0
        '
        'GridColumn5
        '
        Me.GridColumn5.Caption = "Country"
        Me.GridColumn5.FieldName = "Country"
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 1
        '
        'colSlahiaStoreName
        '
        Me.colSlahiaStoreName.FieldName = "SlahiaStoreName"
        Me.colSlahiaStoreName.Name = "colSlahiaStoreName"
        Me.colSlahiaStoreName.Visible = True
        Me.colSlahiaStoreName.VisibleIndex = 2
        '
        'colSlahiaMelsavel
        '
        Me.colSlahiaMelsavel.FieldName = "SlahiaMelsavel"
        Me.colSlahiaMelsavel.Name = "colSlahiaMelsavel"
        Me.colSlahiaMelsavel.Visible = True
        Me.colSlahiaMelsavel.VisibleIndex = 3
        '
        'GridControl5
        '
        Me.GridControl5.MainView = Me.GridView5
        Me.GridControl5.Name = "GridControl5"
        Me.GridControl5.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView5})
        '
        'GridView5
        '
        Me.GridView5.GridControl = Me.GridControl5
        Me.GridView5.Name = "GridView5"
        '
        'GridView5
        '
        Me.GridView5.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemStoreID})
        '
        'colItemStoreID
        '
        Me.colItemStoreID.FieldName = "ItemStoreID"
        Me.colItemStoreID.Name = "colItemStoreID"
        Me.colItemStoreID.Visible = True
        Me.colItemStoreID.VisibleIndex = 0
        '
        'GridControl6
        '
        Me.GridControl6.MainView = Me.GridView6
        Me.GridControl6.Name = "GridControl6"
        Me.GridControl6.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView6})
        '
        'GridView6
        '
        Me.GridView6.GridControl = Me.GridControl6
        Me.GridView6.Name = "GridView6"
        '
        'GridView6
        '
        Me.GridView6.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSerialID, Me.colSerialNumber, Me.colItemHasSerialNumber, Me.colGridIndex_2})
        '
        'colSerialID
        '
        Me.colSerialID.FieldName = "SerialID"
        Me.colSerialID.Name = "colSerialID"
        Me.colSerialID.Visible = True
        Me.colSerialID.VisibleIndex = 0
        '
        'colSerialNumber
        '
        Me.colSerialNumber.FieldName = "SerialNumber"
        Me.colSerialNumber.Name = "colSerialNumber"
        Me.colSerialNumber.Visible = True
        Me.colSerialNumber.VisibleIndex = 1
        '
        'colItemHasSerialNumber
        '
        Me.colItemHasSerialNumber.Caption = "له رقم تسلسلي"
        Me.colItemHasSerialNumber.FieldName = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.Name = "colItemHasSerialNumber"
        Me.colItemHasSerialNumber.Visible = True
        Me.colItemHasSerialNumber.VisibleIndex = 2
        '
        'colGridIndex_2
        '
        Me.colGridIndex_2.FieldName = "GridIndex_2"
        Me.colGridIndex_2.Name = "colGridIndex_2"
        Me.colGridIndex_2.Visible = True
        Me.colGridIndex_2.VisibleIndex = 3
        '
        'GridControl7
        '
        Me.GridControl7.MainView = Me.GridView7
        Me.GridControl7.Name = "GridControl7"
        Me.GridControl7.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView7})
        '
        'GridView7
        '
        Me.GridView7.GridControl = Me.GridControl7
        Me.GridView7.Name = "GridView7"
        '
        'GridView7
        '
        Me.GridView7.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.colDocumentDate, Me.colDocumentNo, Me.colTalabyaID, Me.colTreeID, Me.colTreeName, Me.colFatoraTotal, Me.COLFatoraAlkhasm, Me.colFatoraAlsafy, Me.colUserID, Me.colUserName, Me.colFatoraNote, Me.colDocumentWait, Me.colFatoraType, Me.colTreeName_Mandob, Me.colShippingComName})
        '
        'colFatoraID
        '
        Me.colFatoraID.Caption = "الرقم الآلي"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        '
        'colDocumentDate
        '
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 1
        '
        'colDocumentNo
        '
        Me.colDocumentNo.Caption = "رقم المستند"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 2
        '
        'colTalabyaID
        '
        Me.colTalabyaID.Caption = "رقم الطلبية"
        Me.colTalabyaID.FieldName = "TalabyaID"
        Me.colTalabyaID.Name = "colTalabyaID"
        Me.colTalabyaID.Visible = True
        Me.colTalabyaID.VisibleIndex = 3
        '
        'colTreeID
        '
        Me.colTreeID.Caption = "TreeID"
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.Visible = True
        Me.colTreeID.VisibleIndex = 4
        '
        'colTreeName
        '
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 5
        '
        'colFatoraTotal
        '
        Me.colFatoraTotal.Caption = "الإجمالي"
        Me.colFatoraTotal.FieldName = "CurrFatoraTotal"
        Me.colFatoraTotal.Name = "colFatoraTotal"
        Me.colFatoraTotal.Visible = True
        Me.colFatoraTotal.VisibleIndex = 6
        '
        'COLFatoraAlkhasm
        '
        Me.COLFatoraAlkhasm.Caption = "الخصم"
        Me.COLFatoraAlkhasm.FieldName = "CurrFatoraAlkhasm"
        Me.COLFatoraAlkhasm.Name = "COLFatoraAlkhasm"
        Me.COLFatoraAlkhasm.Visible = True
        Me.COLFatoraAlkhasm.VisibleIndex = 7
        '
        'colFatoraAlsafy
        '
        Me.colFatoraAlsafy.Caption = "الصافي"
        Me.colFatoraAlsafy.FieldName = "CurrFatoraAlsafy"
        Me.colFatoraAlsafy.Name = "colFatoraAlsafy"
        Me.colFatoraAlsafy.Visible = True
        Me.colFatoraAlsafy.VisibleIndex = 8
        '
        'colUserID
        '
        Me.colUserID.Caption = "UserID"
        Me.colUserID.FieldName = "UserID"
        Me.colUserID.Name = "colUserID"
        Me.colUserID.Visible = True
        Me.colUserID.VisibleIndex = 9
        '
        'colUserName
        '
        Me.colUserName.Caption = "اسم المستخدم"
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.Name = "colUserName"
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 10
        '
        'colFatoraNote
        '
        Me.colFatoraNote.Caption = "ملاحظات"
        Me.colFatoraNote.FieldName = "FatoraNote"
        Me.colFatoraNote.Name = "colFatoraNote"
        Me.colFatoraNote.Visible = True
        Me.colFatoraNote.VisibleIndex = 11
        '
        'colDocumentWait
        '
        Me.colDocumentWait.Caption = "DocumentWait"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.Visible = True
        Me.colDocumentWait.VisibleIndex = 12
        '
        'colFatoraType
        '
        Me.colFatoraType.Caption = "FatoraType"
        Me.colFatoraType.FieldName = "FatoraType"
        Me.colFatoraType.Name = "colFatoraType"
        Me.colFatoraType.Visible = True
        Me.colFatoraType.VisibleIndex = 13
        '
        'colTreeName_Mandob
        '
        Me.colTreeName_Mandob.Caption = "المندوب"
        Me.colTreeName_Mandob.FieldName = "TreeName_Mandob"
        Me.colTreeName_Mandob.Name = "colTreeName_Mandob"
        Me.colTreeName_Mandob.Visible = True
        Me.colTreeName_Mandob.VisibleIndex = 14
        '
        'colShippingComName
        '
        Me.colShippingComName.Caption = "شركة الشخن"
        Me.colShippingComName.FieldName = "ShippingComName"
        Me.colShippingComName.Name = "colShippingComName"
        Me.colShippingComName.Visible = True
        Me.colShippingComName.VisibleIndex = 15
        '
        'GridControlEwaa
        '
        Me.GridControlEwaa.MainView = Me.GridViewEwaa
        Me.GridControlEwaa.Name = "GridControlEwaa"
        Me.GridControlEwaa.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewEwaa})
        '
        'GridViewEwaa
        '
        Me.GridViewEwaa.GridControl = Me.GridControlEwaa
        Me.GridViewEwaa.Name = "GridViewEwaa"
        '
        'GridViewEwaa
        '
        Me.GridViewEwaa.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEwaaItemName, Me.colEwaaQty, Me.colEwaaDose, Me.colEwaaPresNo, Me.colEwaaPresDate})
        '
        'colEwaaItemName
        '
        Me.colEwaaItemName.FieldName = "EwaaItemName"
        Me.colEwaaItemName.Name = "colEwaaItemName"
        Me.colEwaaItemName.Visible = True
        Me.colEwaaItemName.VisibleIndex = 0
        '
        'colEwaaQty
        '
        Me.colEwaaQty.FieldName = "EwaaQty"
        Me.colEwaaQty.Name = "colEwaaQty"
        Me.colEwaaQty.Visible = True
        Me.colEwaaQty.VisibleIndex = 1
        '
        'colEwaaDose
        '
        Me.colEwaaDose.FieldName = "EwaaDose"
        Me.colEwaaDose.Name = "colEwaaDose"
        Me.colEwaaDose.Visible = True
        Me.colEwaaDose.VisibleIndex = 2
        '
        'colEwaaPresNo
        '
        Me.colEwaaPresNo.FieldName = "EwaaPresNo"
        Me.colEwaaPresNo.Name = "colEwaaPresNo"
        Me.colEwaaPresNo.Visible = True
        Me.colEwaaPresNo.VisibleIndex = 3
        '
        'colEwaaPresDate
        '
        Me.colEwaaPresDate.FieldName = "EwaaPresDate"
        Me.colEwaaPresDate.Name = "colEwaaPresDate"
        Me.colEwaaPresDate.Visible = True
        Me.colEwaaPresDate.VisibleIndex = 4
        '
        'colDefultItemBarcode
        '
        Me.colDefultItemBarcode.Caption = "الباركود"
        Me.colDefultItemBarcode.FieldName = "DefultItemBarcode"
        Me.colDefultItemBarcode.Name = "colDefultItemBarcode"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.BtnImageEdit})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        Me.BarMarblePrint.ItemLinks.Add(Me.BarMarblePrintCustomer)
        Me.BarMarblePrint.ItemLinks.Add(Me.BarMarblePrintSketch)
        Me.BarMarblePrint.ItemLinks.Add(Me.BarMarblePrintInternal)
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarShowItemArsheef, Me.BaUpdateItemName, Me.BarCreateHozma, Me.BarGridEdit, Me.BarMakhzonHaraka, Me.BarItemHaraka, Me.BarInvoiceOrderDown, Me.BarInvoiceOrderSave, Me.BarDeleteInvoiceLine, Me.BarItem, Me.BarAddToFatoraTempShra, Me.BarShowItemFolder, Me.BarShowItemPrice, Me.BarShowItemUnity, Me.BarShowMelsavel, Me.BarBarcodeCreator, Me.BarEnterTarkeba, Me.BarInvoiceOrderUp, Me.CommandBtnExcel, Me.CommandBtnArsheef, Me.CommandBtnEsal, Me.CommandBtnBarQaidTaswya, Me.CommandBtnInfo, Me.CommandBtnConvertToFatoraPay, Me.CommandBtnMardodPayShra, Me.CommandBtnCopyFatora, Me.CommandBtnPrintTaslem_Gartefen, Me.CommandBtnFinalTableFatora, Me.CommandBtnOpenChashDrawer, Me.CommandBtnPrintTaslem, Me.CommandBtnPrintAsGroup, Me.CommandBtnPrint_Recipt, Me.CommandBtnGarmetraAmal, Me.CommandBtnInvoiceLock, Me.CommandBtnSaveAsFinalFatora, Me.CommandBtnCostumPrint, Me.CommandBtnSetSarPay, Me.CommandBtnFatoraMasrof, Me.CommandBtnSetFatoraItemCost, Me.CommandBtnReportDesigner, Me.CommandBtnSetFatoraNote})
        Me.BarManager1.MaxItemId = 41
        '
        'BarShowItemArsheef
        '
        Me.BarShowItemArsheef.Caption = "عرض أرشيف الصنف"
        Me.BarShowItemArsheef.Id = 0
        Me.BarShowItemArsheef.Name = "BarShowItemArsheef"
        '
        'BaUpdateItemName
        '
        Me.BaUpdateItemName.Id = 1
        Me.BaUpdateItemName.Name = "BaUpdateItemName"
        '
        'BarCreateHozma
        '
        Me.BarCreateHozma.Id = 2
        Me.BarCreateHozma.Name = "BarCreateHozma"
        '
        'BarGridEdit
        '
        Me.BarGridEdit.Id = 3
        Me.BarGridEdit.Name = "BarGridEdit"
        '
        'BarMakhzonHaraka
        '
        Me.BarMakhzonHaraka.Caption = "حـركـة الـمـخـزون"
        Me.BarMakhzonHaraka.Id = 4
        Me.BarMakhzonHaraka.Name = "BarMakhzonHaraka"
        '
        'BarItemHaraka
        '
        Me.BarItemHaraka.Caption = "حـركـة صـنـف"
        Me.BarItemHaraka.Id = 5
        Me.BarItemHaraka.Name = "BarItemHaraka"
        '
        'BarInvoiceOrderDown
        '
        Me.BarInvoiceOrderDown.Id = 6
        Me.BarInvoiceOrderDown.Name = "BarInvoiceOrderDown"
        '
        'BarInvoiceOrderSave
        '
        Me.BarInvoiceOrderSave.Id = 7
        Me.BarInvoiceOrderSave.Name = "BarInvoiceOrderSave"
        '
        'BarDeleteInvoiceLine
        '
        Me.BarDeleteInvoiceLine.Id = 8
        Me.BarDeleteInvoiceLine.Name = "BarDeleteInvoiceLine"
        '
        'BarItem
        '
        Me.BarItem.Caption = "بطاقة الصنف"
        Me.BarItem.Id = 9
        Me.BarItem.Name = "BarItem"
        '
        'BarAddToFatoraTempShra
        '
        Me.BarAddToFatoraTempShra.Caption = "إضافة إلى طلبية الشراء"
        Me.BarAddToFatoraTempShra.Id = 10
        Me.BarAddToFatoraTempShra.Name = "BarAddToFatoraTempShra"
        '
        'BarShowItemFolder
        '
        Me.BarShowItemFolder.Caption = "عرض مجلد الصنف"
        Me.BarShowItemFolder.Id = 11
        Me.BarShowItemFolder.Name = "BarShowItemFolder"
        '
        'BarShowItemPrice
        '
        Me.BarShowItemPrice.Caption = "عرض أسعار الصنف"
        Me.BarShowItemPrice.Id = 12
        Me.BarShowItemPrice.Name = "BarShowItemPrice"
        '
        'BarShowItemUnity
        '
        Me.BarShowItemUnity.Caption = "عرض وحدات الصنف"
        Me.BarShowItemUnity.Id = 13
        Me.BarShowItemUnity.Name = "BarShowItemUnity"
        '
        'BarShowMelsavel
        '
        Me.BarShowMelsavel.Caption = "عرض رصيد الصف"
        Me.BarShowMelsavel.Id = 14
        Me.BarShowMelsavel.Name = "BarShowMelsavel"
        '
        'BarBarcodeCreator
        '
        Me.BarBarcodeCreator.Caption = "صانع الأكواد"
        Me.BarBarcodeCreator.Id = 15
        Me.BarBarcodeCreator.Name = "BarBarcodeCreator"
        '
        'BarEnterTarkeba
        '
        Me.BarEnterTarkeba.Id = 16
        Me.BarEnterTarkeba.Name = "BarEnterTarkeba"
        '
        'BarInvoiceOrderUp
        '
        Me.BarInvoiceOrderUp.Id = 17
        Me.BarInvoiceOrderUp.Name = "BarInvoiceOrderUp"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Manager = Me.BarManager1
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Manager = Me.BarManager1
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Manager = Me.BarManager1
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Manager = Me.BarManager1
        '
        'BarManager2
        '
        Me.BarManager2.DockControls.Add(Me.BarDockControl1)
        Me.BarManager2.DockControls.Add(Me.BarDockControl2)
        Me.BarManager2.DockControls.Add(Me.BarDockControl3)
        Me.BarManager2.DockControls.Add(Me.BarDockControl4)
        Me.BarManager2.DockControls.Add(Me.BarDockControl5)
        Me.BarManager2.Form = Me
        Me.BarManager2.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarMarbleDimensions, Me.BarMarblePrint, Me.BarMarblePrintCustomer, Me.BarMarblePrintSketch, Me.BarMarblePrintInternal, Me.BarMarbleWagesInternal, Me.BarMarbleHeaderCustomer, Me.BarMarbleHeaderWorkers, Me.BarMarbleHeaderManagement, Me.BarEntryNewBarcodeItem, Me.BarEntryRepeatItem})
        Me.BarManager2.MaxItemId = 34
        '
        'BarMarbleDimensions
        '
        Me.BarMarbleDimensions.Id = 0
        Me.BarMarbleDimensions.Name = "BarMarbleDimensions"
        '
        'BarMarblePrint
        '
        Me.BarMarblePrint.Id = 1
        Me.BarMarblePrint.Name = "BarMarblePrint"
        '
        'BarMarblePrintCustomer
        '
        Me.BarMarblePrintCustomer.Id = 2
        Me.BarMarblePrintCustomer.Name = "BarMarblePrintCustomer"
        '
        'BarMarblePrintSketch
        '
        Me.BarMarblePrintSketch.Id = 3
        Me.BarMarblePrintSketch.Name = "BarMarblePrintSketch"
        '
        'BarMarblePrintInternal
        '
        Me.BarMarblePrintInternal.Id = 4
        Me.BarMarblePrintInternal.Name = "BarMarblePrintInternal"
        '
        'BarMarbleWagesInternal
        '
        Me.BarMarbleWagesInternal.Id = 5
        Me.BarMarbleWagesInternal.Name = "BarMarbleWagesInternal"
        '
        'BarMarbleHeaderCustomer
        '
        Me.BarMarbleHeaderCustomer.Id = 6
        Me.BarMarbleHeaderCustomer.Name = "BarMarbleHeaderCustomer"
        '
        'BarMarbleHeaderWorkers
        '
        Me.BarMarbleHeaderWorkers.Id = 7
        Me.BarMarbleHeaderWorkers.Name = "BarMarbleHeaderWorkers"
        '
        'BarMarbleHeaderManagement
        '
        Me.BarMarbleHeaderManagement.Id = 8
        Me.BarMarbleHeaderManagement.Name = "BarMarbleHeaderManagement"
        '
        'BarEntryNewBarcodeItem
        '
        Me.BarEntryNewBarcodeItem.Id = 9
        Me.BarEntryNewBarcodeItem.Name = "BarEntryNewBarcodeItem"
        '
        'CommandBtnExcel
        '
        Me.CommandBtnExcel.Id = 18
        Me.CommandBtnExcel.Name = "CommandBtnExcel"
        Me.CommandBtnExcel.Caption = "الاستيراد الذكي"
        Me.CommandBtnExcel.Tag = Me.BtnExcel
        '
        'CommandBtnArsheef
        '
        Me.CommandBtnArsheef.Id = 19
        Me.CommandBtnArsheef.Name = "CommandBtnArsheef"
        Me.CommandBtnArsheef.Caption = "الأرشيف"
        Me.CommandBtnArsheef.Tag = Me.BtnArsheef
        '
        'CommandBtnEsal
        '
        Me.CommandBtnEsal.Id = 20
        Me.CommandBtnEsal.Name = "CommandBtnEsal"
        Me.CommandBtnEsal.Caption = "إيصال المستند"
        Me.CommandBtnEsal.Tag = Me.BtnEsal
        '
        'CommandBtnBarQaidTaswya
        '
        Me.CommandBtnBarQaidTaswya.Id = 21
        Me.CommandBtnBarQaidTaswya.Name = "CommandBtnBarQaidTaswya"
        Me.CommandBtnBarQaidTaswya.Caption = "قيد التسوية"
        Me.CommandBtnBarQaidTaswya.Tag = Me.BtnBarQaidTaswya
        '
        'CommandBtnInfo
        '
        Me.CommandBtnInfo.Id = 22
        Me.CommandBtnInfo.Name = "CommandBtnInfo"
        Me.CommandBtnInfo.Caption = "معلومات"
        Me.CommandBtnInfo.Tag = Me.BtnInfo
        '
        'CommandBtnConvertToFatoraPay
        '
        Me.CommandBtnConvertToFatoraPay.Id = 23
        Me.CommandBtnConvertToFatoraPay.Name = "CommandBtnConvertToFatoraPay"
        Me.CommandBtnConvertToFatoraPay.Caption = "تحويل إلى فاتورة مبيعات"
        Me.CommandBtnConvertToFatoraPay.Tag = Me.BtnConvertToFatoraPay
        '
        'CommandBtnMardodPayShra
        '
        Me.CommandBtnMardodPayShra.Id = 24
        Me.CommandBtnMardodPayShra.Name = "CommandBtnMardodPayShra"
        Me.CommandBtnMardodPayShra.Caption = "فاتورة مردودات"
        Me.CommandBtnMardodPayShra.Tag = Me.BtnMardodPayShra
        '
        'CommandBtnCopyFatora
        '
        Me.CommandBtnCopyFatora.Id = 25
        Me.CommandBtnCopyFatora.Name = "CommandBtnCopyFatora"
        Me.CommandBtnCopyFatora.Caption = "فاتورة مماثلة"
        Me.CommandBtnCopyFatora.Tag = Me.BtnCopyFatora
        '
        'CommandBtnPrintTaslem_Gartefen
        '
        Me.CommandBtnPrintTaslem_Gartefen.Id = 26
        Me.CommandBtnPrintTaslem_Gartefen.Name = "CommandBtnPrintTaslem_Gartefen"
        Me.CommandBtnPrintTaslem_Gartefen.Caption = "طباعة الإذن دون أسعار"
        Me.CommandBtnPrintTaslem_Gartefen.Tag = Me.BtnPrintTaslem_Gartefen
        '
        'CommandBtnFinalTableFatora
        '
        Me.CommandBtnFinalTableFatora.Id = 27
        Me.CommandBtnFinalTableFatora.Name = "CommandBtnFinalTableFatora"
        Me.CommandBtnFinalTableFatora.Caption = "الجدول النهائي"
        Me.CommandBtnFinalTableFatora.Tag = Me.BtnFinalTableFatora
        '
        'CommandBtnOpenChashDrawer
        '
        Me.CommandBtnOpenChashDrawer.Id = 28
        Me.CommandBtnOpenChashDrawer.Name = "CommandBtnOpenChashDrawer"
        Me.CommandBtnOpenChashDrawer.Caption = "فتح درج النقدية"
        Me.CommandBtnOpenChashDrawer.Tag = Me.BtnOpenChashDrawer
        '
        'CommandBtnPrintTaslem
        '
        Me.CommandBtnPrintTaslem.Id = 29
        Me.CommandBtnPrintTaslem.Name = "CommandBtnPrintTaslem"
        Me.CommandBtnPrintTaslem.Caption = "طباعة إذن التسليم"
        Me.CommandBtnPrintTaslem.Tag = Me.BtnPrintTaslem
        '
        'CommandBtnPrintAsGroup
        '
        Me.CommandBtnPrintAsGroup.Id = 30
        Me.CommandBtnPrintAsGroup.Name = "CommandBtnPrintAsGroup"
        Me.CommandBtnPrintAsGroup.Caption = "طباعة مجمعة"
        Me.CommandBtnPrintAsGroup.Tag = Me.BtnPrintAsGroup
        '
        'CommandBtnPrint_Recipt
        '
        Me.CommandBtnPrint_Recipt.Id = 31
        Me.CommandBtnPrint_Recipt.Name = "CommandBtnPrint_Recipt"
        Me.CommandBtnPrint_Recipt.Caption = "طباعة إيصال"
        Me.CommandBtnPrint_Recipt.Tag = Me.BtnPrint_Recipt
        '
        'CommandBtnGarmetraAmal
        '
        Me.CommandBtnGarmetraAmal.Id = 32
        Me.CommandBtnGarmetraAmal.Name = "CommandBtnGarmetraAmal"
        Me.CommandBtnGarmetraAmal.Caption = "أمر عمل"
        Me.CommandBtnGarmetraAmal.Tag = Me.BtnGarmetraAmal
        '
        'CommandBtnInvoiceLock
        '
        Me.CommandBtnInvoiceLock.Id = 33
        Me.CommandBtnInvoiceLock.Name = "CommandBtnInvoiceLock"
        Me.CommandBtnInvoiceLock.Caption = "قفل المستند"
        Me.CommandBtnInvoiceLock.Tag = Me.BtnInvoiceLock
        '
        'CommandBtnSaveAsFinalFatora
        '
        Me.CommandBtnSaveAsFinalFatora.Id = 34
        Me.CommandBtnSaveAsFinalFatora.Name = "CommandBtnSaveAsFinalFatora"
        Me.CommandBtnSaveAsFinalFatora.Caption = "إعتماد كفاتورة نهائية"
        Me.CommandBtnSaveAsFinalFatora.Tag = Me.BtnSaveAsFinalFatora
        '
        'CommandBtnCostumPrint
        '
        Me.CommandBtnCostumPrint.Id = 35
        Me.CommandBtnCostumPrint.Name = "CommandBtnCostumPrint"
        Me.CommandBtnCostumPrint.Caption = "طباعة مصروفات الفاتورة"
        Me.CommandBtnCostumPrint.Tag = Me.BtnCostumPrint
        '
        'CommandBtnSetSarPay
        '
        Me.CommandBtnSetSarPay.Id = 36
        Me.CommandBtnSetSarPay.Name = "CommandBtnSetSarPay"
        Me.CommandBtnSetSarPay.Caption = "تعديل الأسعار"
        Me.CommandBtnSetSarPay.Tag = Me.BtnSetSarPay
        '
        'CommandBtnFatoraMasrof
        '
        Me.CommandBtnFatoraMasrof.Id = 37
        Me.CommandBtnFatoraMasrof.Name = "CommandBtnFatoraMasrof"
        Me.CommandBtnFatoraMasrof.Caption = "مصروفات الفاتورة"
        Me.CommandBtnFatoraMasrof.Tag = Me.BtnFatoraMasrof
        '
        'CommandBtnSetFatoraItemCost
        '
        Me.CommandBtnSetFatoraItemCost.Id = 38
        Me.CommandBtnSetFatoraItemCost.Name = "CommandBtnSetFatoraItemCost"
        Me.CommandBtnSetFatoraItemCost.Caption = "إعادة ترصيد أسعار تكلفة الأصناف"
        Me.CommandBtnSetFatoraItemCost.Tag = Me.BtnSetFatoraItemCost
        '
        'CommandBtnReportDesigner
        '
        Me.CommandBtnReportDesigner.Id = 39
        Me.CommandBtnReportDesigner.Name = "CommandBtnReportDesigner"
        Me.CommandBtnReportDesigner.Caption = "تصميم التقرير"
        Me.CommandBtnReportDesigner.Tag = Me.BtnReportDesigner
        '
        'CommandBtnSetFatoraNote
        '
        Me.CommandBtnSetFatoraNote.Id = 40
        Me.CommandBtnSetFatoraNote.Name = "CommandBtnSetFatoraNote"
        Me.CommandBtnSetFatoraNote.Caption = "ملاحظة الفاتورة"
        Me.CommandBtnSetFatoraNote.Tag = Me.BtnSetFatoraNote
        '
        'BarEntryRepeatItem
        '
        Me.BarEntryRepeatItem.Id = 33
        Me.BarEntryRepeatItem.Name = "BarEntryRepeatItem"
        '
        'BarDockControl1
        '
        Me.BarDockControl1.CausesValidation = False
        Me.BarDockControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.BarDockControl1.Manager = Me.BarManager2
        '
        'BarDockControl2
        '
        Me.BarDockControl2.CausesValidation = False
        Me.BarDockControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BarDockControl2.Manager = Me.BarManager2
        '
        'BarDockControl3
        '
        Me.BarDockControl3.CausesValidation = False
        Me.BarDockControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.BarDockControl3.Manager = Me.BarManager2
        '
        'BarDockControl4
        '
        Me.BarDockControl4.CausesValidation = False
        Me.BarDockControl4.Dock = System.Windows.Forms.DockStyle.Right
        Me.BarDockControl4.Manager = Me.BarManager2
        '
        'BarDockControl5
        '
        Me.BarDockControl5.CausesValidation = False
        Me.BarDockControl5.Dock = System.Windows.Forms.DockStyle.Top
        Me.BarDockControl5.Manager = Me.BarManager2
        Me.BarManager1.SetPopupContextMenu(Me.GridControl1, Me.PopupMenu1)
        '
        'PopupMenu1
        '
        Me.PopupMenu1.ItemLinks.Add(Me.BarShowItemArsheef)
        Me.PopupMenu1.ItemLinks.Add(Me.BaUpdateItemName)
        Me.PopupMenu1.ItemLinks.Add(Me.BarCreateHozma)
        Me.PopupMenu1.ItemLinks.Add(Me.BarGridEdit)
        Me.PopupMenu1.ItemLinks.Add(Me.BarMakhzonHaraka)
        Me.PopupMenu1.ItemLinks.Add(Me.BarItemHaraka)
        Me.PopupMenu1.ItemLinks.Add(Me.BarInvoiceOrderDown)
        Me.PopupMenu1.ItemLinks.Add(Me.BarInvoiceOrderSave)
        Me.PopupMenu1.ItemLinks.Add(Me.BarDeleteInvoiceLine)
        Me.PopupMenu1.ItemLinks.Add(Me.BarItem)
        Me.PopupMenu1.ItemLinks.Add(Me.BarAddToFatoraTempShra)
        Me.PopupMenu1.ItemLinks.Add(Me.BarShowItemFolder)
        Me.PopupMenu1.ItemLinks.Add(Me.BarShowItemPrice)
        Me.PopupMenu1.ItemLinks.Add(Me.BarShowItemUnity)
        Me.PopupMenu1.ItemLinks.Add(Me.BarShowMelsavel)
        Me.PopupMenu1.ItemLinks.Add(Me.BarBarcodeCreator)
        Me.PopupMenu1.ItemLinks.Add(Me.BarEnterTarkeba)
        Me.PopupMenu1.ItemLinks.Add(Me.BarInvoiceOrderUp)
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'PopupInvoiceMore
        '
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnEsal)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnBarQaidTaswya)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnConvertToFatoraPay)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnMardodPayShra)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnCopyFatora)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnFinalTableFatora)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnOpenChashDrawer)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnGarmetraAmal)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnInvoiceLock)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnSaveAsFinalFatora)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnSetSarPay)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnFatoraMasrof)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnSetFatoraItemCost)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnReportDesigner)
        Me.PopupInvoiceMore.ItemLinks.Add(Me.CommandBtnSetFatoraNote)
        Me.PopupInvoiceMore.Manager = Me.BarManager1
        Me.PopupInvoiceMore.Name = "PopupInvoiceMore"
        '
        'PopupPrintOptions
        '
        Me.PopupPrintOptions.ItemLinks.Add(Me.CommandBtnPrintTaslem_Gartefen)
        Me.PopupPrintOptions.ItemLinks.Add(Me.CommandBtnPrintTaslem)
        Me.PopupPrintOptions.ItemLinks.Add(Me.CommandBtnPrintAsGroup)
        Me.PopupPrintOptions.ItemLinks.Add(Me.CommandBtnPrint_Recipt)
        Me.PopupPrintOptions.ItemLinks.Add(Me.CommandBtnCostumPrint)
        Me.PopupPrintOptions.Manager = Me.BarManager1
        Me.PopupPrintOptions.Name = "PopupPrintOptions"
        '
        'PopupInvoiceTopMore
        '
        Me.PopupInvoiceTopMore.Manager = Me.BarManager1
        Me.PopupInvoiceTopMore.Name = "PopupInvoiceTopMore"
        '
        'PopupMarblePrint
        '
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarbleHeaderCustomer)
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarblePrintCustomer)
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarblePrintSketch)
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarbleHeaderWorkers)
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarbleWagesInternal)
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarbleHeaderManagement)
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarblePrintInternal)
        Me.PopupMarblePrint.ItemLinks.Add(Me.BarMarbleDimensions)
        Me.PopupMarblePrint.Manager = Me.BarManager2
        Me.PopupMarblePrint.Name = "PopupMarblePrint"
        '
        'PopupMenuEntryRow
        '
        Me.PopupMenuEntryRow.ItemLinks.Add(Me.BarEntryRepeatItem)
        Me.PopupMenuEntryRow.ItemLinks.Add(Me.BarEntryNewBarcodeItem)
        Me.PopupMenuEntryRow.Manager = Me.BarManager2
        Me.PopupMenuEntryRow.Name = "PopupMenuEntryRow"
        Me.BtnInvoiceMore.DropDownControl = Me.PopupInvoiceMore
        Me.BtnInvoiceTopMore.DropDownControl = Me.PopupInvoiceTopMore
        Me.BtnPrintMenu.DropDownControl = Me.PopupPrintOptions
        '
        'FrmFatora
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 760)
        Me.Controls.Add(Me.EntryRowHost)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.SidePanelLeft)
        Me.Controls.Add(Me.SidePanelRight)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.SidePanelBottom)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Controls.Add(Me.BarDockControl3)
        Me.Controls.Add(Me.BarDockControl4)
        Me.Controls.Add(Me.BarDockControl2)
        Me.Controls.Add(Me.BarDockControl1)
        Me.Controls.Add(Me.BarDockControl5)
        Me.KeyPreview = True
        Me.Name = "FrmFatora"
        Me.Tag = "الفواتير"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ResumeLayout(False)
    End Sub

End Class
