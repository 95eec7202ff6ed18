Partial Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TreeID_MardodPay = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_AlKhasmAlMasmoh = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_CostSale = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Customer = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_Customer = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Customer2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_Customer2 = New DevExpress.XtraEditors.TextEdit()
        Me.XtraTabPage_Shra = New DevExpress.XtraTab.XtraTabPage()
        Me.PurchaseAccountsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PurchaseAccountsLayout = New TableLayoutPanel()
        Me.LabelTotalShra = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_TotalShra = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelMardodShra = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_MardodShra = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelAlKhasmAlMoktasab = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_AlKhasmAlMoktasab = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelAlKhasmAlMoktasab1 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_AlKhasmAlMoktasab1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShraHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_TotalShra = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_MardodShra = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_AlKhasmAlMoktasab = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_AlKhasmAlMoktasab1 = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Supplier = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_Supplier = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Supplier2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_Supplier2 = New DevExpress.XtraEditors.TextEdit()
        Me.XtraTabPage_Entaj = New DevExpress.XtraTab.XtraTabPage()
        Me.EntajGroup = New DevExpress.XtraEditors.GroupControl()
        Me.EntajLayout = New TableLayoutPanel()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraEntajStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraEntajStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.EntajHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.XtraTabPage_Jard = New DevExpress.XtraTab.XtraTabPage()
        Me.JardGroup = New DevExpress.XtraEditors.GroupControl()
        Me.JardLayout = New TableLayoutPanel()
        Me.LabelAjezFaiedStore = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_AjezFaiedStore = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_AjezFaiedStore = New DevExpress.XtraEditors.TextEdit()
        Me.JardHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.XtraTabPage_PayShra1 = New DevExpress.XtraTab.XtraTabPage()
        Me.ItemsAgentGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ItemsAgentLayout = New TableLayoutPanel()
        Me.LabelFatoraTree = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_FatoraTree = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelFatoraTree2 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_FatoraTree2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelFatoraTreeMasrof = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_FatoraTreeMasrof = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelMandobMasrof = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_MandobMasrof = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl31 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraTreeName_Mandob = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelMandobNisba = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraMandobSarNisba = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_FatoraTree = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_FatoraTree2 = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_FatoraTreeMasrof = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID_MandobMasrof = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraTreeID_Mandob = New DevExpress.XtraEditors.TextEdit()
        Me.PayShra1HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.ItemGroupBar = New TableLayoutPanel()
        Me.AllowFatoraItemGroupSheet = New DevExpress.XtraEditors.ToggleSwitch()
        Me.BtnAddItemGroup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRemoveItemGroup = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl17 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSheetID_2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPage_PayShra2 = New DevExpress.XtraTab.XtraTabPage()
        Me.InvoiceOptionsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ToggleGrid = New TableLayoutPanel()
        Me.StopFatoraQaid = New DevExpress.XtraEditors.ToggleSwitch()
        Me.StopFatoraHaraka = New DevExpress.XtraEditors.ToggleSwitch()
        Me.StopFatoraCostSale = New DevExpress.XtraEditors.ToggleSwitch()
        Me.SkipSetItemOrHesabMelsavel = New DevExpress.XtraEditors.ToggleSwitch()
        Me.SkipCheackItemMelsavel = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Sheet_StopUserHistory = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ChFatoraLiveEnter = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ChFatoraBarcode = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ShowSadadForm = New DevExpress.XtraEditors.ToggleSwitch()
        Me.NewAfterSave = New DevExpress.XtraEditors.ToggleSwitch()
        Me.PrintAfterSave = New DevExpress.XtraEditors.ToggleSwitch()
        Me.PrintFatoraDirect = New DevExpress.XtraEditors.ToggleSwitch()
        Me.PrintFatoraTaslem = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ShowMaxUnityKmia = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ShowAlbaad = New DevExpress.XtraEditors.ToggleSwitch()
        Me.StopAutoSelectUnity = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Fatora_POS = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Fatora_Resturant = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Fatora_DeviceFix = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Fatora_Hajez = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Fatora_Hotel = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Fatora_Masrof = New DevExpress.XtraEditors.ToggleSwitch()
        Me.XtraTabPageEsal = New DevExpress.XtraTab.XtraTabPage()
        Me.ReceiptsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ReceiptsLayout = New TableLayoutPanel()
        Me.LabelEsalMa = New DevExpress.XtraEditors.LabelControl()
        Me.EsalTreeName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelEsalDa = New DevExpress.XtraEditors.LabelControl()
        Me.EsalTreeName_da = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelEsalMa2 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalTreeName_ma2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelEsalDa2 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalTreeName_da2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalTreeCostName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalTreeCostName_da = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalCurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ChEsalSarfDriver = New DevExpress.XtraEditors.ToggleSwitch()
        Me.EsalTreeID_ma = New DevExpress.XtraEditors.TextEdit()
        Me.EsalTreeID_da = New DevExpress.XtraEditors.TextEdit()
        Me.EsalTreeID_ma2 = New DevExpress.XtraEditors.TextEdit()
        Me.EsalTreeID_da2 = New DevExpress.XtraEditors.TextEdit()
        Me.EsalTreeCostID_ma = New DevExpress.XtraEditors.TextEdit()
        Me.EsalTreeCostID_da = New DevExpress.XtraEditors.TextEdit()
        Me.EsalCurrID = New DevExpress.XtraEditors.TextEdit()
        Me.EsalHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.XtraTabPageQaidMaly = New DevExpress.XtraTab.XtraTabPage()
        Me.JournalGroup = New DevExpress.XtraEditors.GroupControl()
        Me.JournalLayout = New TableLayoutPanel()
        Me.QaidSignatureCell = New TableLayoutPanel()
        Me.BtnSpaceQaid = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidCurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.QaidCurrID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidTreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.QaidTreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidDocumentSing = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidBottomNote = New DevExpress.XtraEditors.TextEdit()
        Me.IsQaidFirst = New DevExpress.XtraEditors.ToggleSwitch()
        Me.QaidHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.XtraTabPageWelvezoEsalHajez = New DevExpress.XtraTab.XtraTabPage()
        Me.HajezGroup = New DevExpress.XtraEditors.GroupControl()
        Me.HajezLayout = New TableLayoutPanel()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoHajezType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalHajezPrintCopy = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalHajezCurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EsalHajezCurrID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalHajezTreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EsalHajezTreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelHajezMa = New DevExpress.XtraEditors.LabelControl()
        Me.EsalHajezTreeName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EsalHajezTreeID_ma = New DevExpress.XtraEditors.TextEdit()
        Me.LabelHajezDa = New DevExpress.XtraEditors.LabelControl()
        Me.EsalHajezTreeName_da = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EsalHajezTreeID_da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelHajezMa2 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalHajezTreeName_ma2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EsalHajezTreeID_ma2 = New DevExpress.XtraEditors.TextEdit()
        Me.LabelHajezDa2 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalHajezTreeName_da2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EsalHajezTreeID_da2 = New DevExpress.XtraEditors.TextEdit()
        Me.LabelNaqabaNisba = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_NaqabaNisba = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_NaqabaNisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelBaladyNisba = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_BaladyNisba = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_BaladyNisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelDriverNisba = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_DriverNisba = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_DriverNisba = New DevExpress.XtraEditors.TextEdit()
        Me.HajezHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.NumberPadding = New DevExpress.XtraEditors.TextEdit()
        Me.LabelNextNumber = New DevExpress.XtraEditors.LabelControl()
        Me.NextNumber = New DevExpress.XtraEditors.TextEdit()
        Me.NumberYearly = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelNumberPreview = New DevExpress.XtraEditors.LabelControl()
        Me.NumberPreview = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSuggestNumbering = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControlDetails = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPageFatora = New DevExpress.XtraTab.XtraTabPage()
        Me.InvoiceGroup = New DevExpress.XtraEditors.GroupControl()
        Me.FatoraLayout = New TableLayoutPanel()
        Me.SignatureCell = New TableLayoutPanel()
        Me.BtnSpace = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentSing = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraTreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraTreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraAddSarNisba = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraSarType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraCurrID = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraCurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraBottomNote = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraNaqdyAjel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelPaperType = New DevExpress.XtraEditors.LabelControl()
        Me.PaperType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.XtraTabPage_Pay = New DevExpress.XtraTab.XtraTabPage()
        Me.SalesAccountsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.SalesAccountsLayout = New TableLayoutPanel()
        Me.LabelTotalPay = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_TotalPay = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelMardodPay = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_MardodPay = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelAlKhasmAlMasmoh = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_AlKhasmAlMasmoh = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelCostSale = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_CostSale = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PayHiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_TotalPay = New DevExpress.XtraEditors.TextEdit()
        Me.VoucherAccountGroup = New DevExpress.XtraEditors.GroupControl()
        Me.VoucherAccountTable = New TableLayoutPanel()
        Me.XtraTabPage_OrderWorkflow = New DevExpress.XtraTab.XtraTabPage()
        Me.OrderWorkflowSheetGroup = New DevExpress.XtraEditors.GroupControl()
        Me.OrderWorkflowSheetTable = New TableLayoutPanel()
        Me.SheetOrderWorkflow = New DevExpress.XtraEditors.ToggleSwitch()
        Me.SheetBillingPolicyLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SheetBillingPolicy = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SheetOrderWorkflowHint = New DevExpress.XtraEditors.LabelControl()
        Me.VoucherFixedLabel = New DevExpress.XtraEditors.LabelControl()
        Me.VoucherFixedAccount = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.VoucherLineGroupLabel = New DevExpress.XtraEditors.LabelControl()
        Me.VoucherLineGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSheetID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeRank = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNumberPrefix = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNextPreview = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBranchName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.BasicsLayout = New TableLayoutPanel()
        Me.BasicsHidden = New DevExpress.XtraEditors.GroupControl()
        Me.DocumentType = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SheetID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.SheetName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.TblNoName = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOrderWorkflowSetup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrefixAll = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopySheet = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMoveBooks = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.HeaderPanel = New DevExpress.XtraEditors.PanelControl()
        Me.LblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.LblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.SheetSplit = New DevExpress.XtraEditors.SplitContainerControl()
        Me.NumberingGroup = New DevExpress.XtraEditors.GroupControl()
        Me.NumberingLayout = New TableLayoutPanel()
        Me.LabelNumberPrefix = New DevExpress.XtraEditors.LabelControl()
        Me.NumberPrefix = New DevExpress.XtraEditors.TextEdit()
        Me.LabelNumberPadding = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        '
        'XtraTabControlDetails
        '
        Me.XtraTabControlDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControlDetails.Name = "XtraTabControlDetails"
        Me.XtraTabControlDetails.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageFatora, Me.XtraTabPage_Pay, Me.XtraTabPage_Shra, Me.XtraTabPage_Entaj, Me.XtraTabPage_Jard, Me.XtraTabPage_PayShra1, Me.XtraTabPage_PayShra2, Me.XtraTabPageEsal, Me.XtraTabPageQaidMaly, Me.XtraTabPageWelvezoEsalHajez, Me.XtraTabPage_OrderWorkflow})
        '
        'XtraTabPageFatora
        '
        Me.XtraTabPageFatora.Controls.Add(Me.InvoiceGroup)
        Me.XtraTabPageFatora.Controls.Add(Me.FatoraHiddenFields)
        Me.XtraTabPageFatora.Name = "XtraTabPageFatora"
        Me.XtraTabPageFatora.Text = "الفواتير"
        '
        'InvoiceGroup
        '
        Me.InvoiceGroup.Controls.Add(Me.FatoraLayout)
        Me.InvoiceGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InvoiceGroup.Name = "InvoiceGroup"
        '
        'FatoraLayout
        '
        Me.FatoraLayout.ColumnCount = 2
        Me.FatoraLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.FatoraLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FatoraLayout.Controls.Add(Me.LabelControl13, 0, 0)
        Me.FatoraLayout.Controls.Add(Me.SignatureCell, 1, 0)
        Me.FatoraLayout.Controls.Add(Me.LabelControl12, 0, 1)
        Me.FatoraLayout.Controls.Add(Me.FatoraTreeCostName, 1, 1)
        Me.FatoraLayout.Controls.Add(Me.LabelControl27, 0, 2)
        Me.FatoraLayout.Controls.Add(Me.FatoraAddSarNisba, 1, 2)
        Me.FatoraLayout.Controls.Add(Me.LabelControl7, 0, 3)
        Me.FatoraLayout.Controls.Add(Me.FatoraSarType, 1, 3)
        Me.FatoraLayout.Controls.Add(Me.LabelControl5, 0, 4)
        Me.FatoraLayout.Controls.Add(Me.FatoraStoreName, 1, 4)
        Me.FatoraLayout.Controls.Add(Me.LabelControl4, 0, 5)
        Me.FatoraLayout.Controls.Add(Me.FatoraCurrName, 1, 5)
        Me.FatoraLayout.Controls.Add(Me.LabelControl1, 0, 6)
        Me.FatoraLayout.Controls.Add(Me.FatoraBottomNote, 1, 6)
        Me.FatoraLayout.Controls.Add(Me.LabelControl18, 0, 7)
        Me.FatoraLayout.Controls.Add(Me.FatoraNaqdyAjel, 1, 7)
        Me.FatoraLayout.Controls.Add(Me.LabelPaperType, 0, 8)
        Me.FatoraLayout.Controls.Add(Me.PaperType, 1, 8)
        Me.FatoraLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraLayout.Name = "FatoraLayout"
        Me.FatoraLayout.RowCount = 10
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.FatoraLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelControl13
        '
        Me.LabelControl13.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Text = "التوقيع"
        '
        'SignatureCell
        '
        Me.SignatureCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SignatureCell.Name = "SignatureCell"
        '
        'LabelControl12
        '
        Me.LabelControl12.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Text = "مركز التكلفة"
        '
        'FatoraTreeCostName
        '
        Me.FatoraTreeCostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraTreeCostName.Name = "FatoraTreeCostName"
        '
        'LabelControl27
        '
        Me.LabelControl27.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Text = "نسبة الزيادة على سعر البيع"
        '
        'FatoraAddSarNisba
        '
        Me.FatoraAddSarNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraAddSarNisba.Name = "FatoraAddSarNisba"
        '
        'LabelControl7
        '
        Me.LabelControl7.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl7.Name = "LabelControl7"
        '
        'FatoraSarType
        '
        Me.FatoraSarType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraSarType.Name = "FatoraSarType"
        Me.FatoraSarType.Properties.Items.AddRange(New Object() {"الـكـل", "السعر الأول", "السعر الثاني", "السعر الثالث", "سعر التكلفة", "أخر سعر بيع"})
        Me.FatoraSarType.Tag = "index"
        '
        'LabelControl5
        '
        Me.LabelControl5.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Text = "اسم المخزن"
        '
        'FatoraStoreName
        '
        Me.FatoraStoreName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraStoreName.Name = "FatoraStoreName"
        '
        'LabelControl4
        '
        Me.LabelControl4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Text = "العملة"
        '
        'FatoraCurrName
        '
        Me.FatoraCurrName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraCurrName.Name = "FatoraCurrName"
        '
        'LabelControl1
        '
        Me.LabelControl1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl1.Name = "LabelControl1"
        '
        'FatoraBottomNote
        '
        Me.FatoraBottomNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraBottomNote.Name = "FatoraBottomNote"
        '
        'LabelControl18
        '
        Me.LabelControl18.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl18.Name = "LabelControl18"
        '
        'FatoraNaqdyAjel
        '
        Me.FatoraNaqdyAjel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraNaqdyAjel.Name = "FatoraNaqdyAjel"
        '
        'LabelPaperType
        '
        Me.LabelPaperType.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelPaperType.Name = "LabelPaperType"
        Me.LabelPaperType.Text = "نوع الورق"
        '
        'PaperType
        '
        Me.PaperType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PaperType.Name = "PaperType"
        '
        'FatoraHiddenFields
        '
        Me.FatoraHiddenFields.Controls.Add(Me.FatoraTreeCostID)
        Me.FatoraHiddenFields.Controls.Add(Me.FatoraCurrID)
        Me.FatoraHiddenFields.Controls.Add(Me.FatoraStoreID)
        Me.FatoraHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FatoraHiddenFields.Name = "FatoraHiddenFields"
        Me.FatoraHiddenFields.Visible = False
        '
        'FatoraTreeCostID
        '
        Me.FatoraTreeCostID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraTreeCostID.Name = "FatoraTreeCostID"
        '
        'FatoraCurrID
        '
        Me.FatoraCurrID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraCurrID.Name = "FatoraCurrID"
        '
        'FatoraStoreID
        '
        Me.FatoraStoreID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraStoreID.Name = "FatoraStoreID"
        '
        'SignatureCell
        '
        Me.SignatureCell.ColumnCount = 2
        Me.SignatureCell.Controls.Add(Me.DocumentSing, 0, 0)
        Me.SignatureCell.Controls.Add(Me.BtnSpace, 1, 0)
        Me.SignatureCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SignatureCell.Name = "SignatureCell"
        Me.SignatureCell.RowCount = 1
        '
        'DocumentSing
        '
        Me.DocumentSing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentSing.Name = "DocumentSing"
        '
        'BtnSpace
        '
        Me.BtnSpace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnSpace.Name = "BtnSpace"
        Me.PaperType.Properties.Items.AddRange(New Object() {"الإفتراضي", "A4", "A5", "80*80"})
        '
        'XtraTabPage_Pay
        '
        Me.XtraTabPage_Pay.Controls.Add(Me.SalesAccountsGroup)
        Me.XtraTabPage_Pay.Controls.Add(Me.PayHiddenFields)
        Me.XtraTabPage_Pay.Name = "XtraTabPage_Pay"
        Me.XtraTabPage_Pay.Text = "المبيعات"
        '
        'SalesAccountsGroup
        '
        Me.SalesAccountsGroup.Controls.Add(Me.SalesAccountsLayout)
        Me.SalesAccountsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SalesAccountsGroup.Name = "SalesAccountsGroup"
        '
        'SalesAccountsLayout
        '
        Me.SalesAccountsLayout.ColumnCount = 2
        Me.SalesAccountsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.SalesAccountsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SalesAccountsLayout.Controls.Add(Me.LabelTotalPay, 0, 0)
        Me.SalesAccountsLayout.Controls.Add(Me.TreeName_TotalPay, 1, 0)
        Me.SalesAccountsLayout.Controls.Add(Me.LabelMardodPay, 0, 1)
        Me.SalesAccountsLayout.Controls.Add(Me.TreeName_MardodPay, 1, 1)
        Me.SalesAccountsLayout.Controls.Add(Me.LabelAlKhasmAlMasmoh, 0, 2)
        Me.SalesAccountsLayout.Controls.Add(Me.TreeName_AlKhasmAlMasmoh, 1, 2)
        Me.SalesAccountsLayout.Controls.Add(Me.LabelCostSale, 0, 3)
        Me.SalesAccountsLayout.Controls.Add(Me.TreeName_CostSale, 1, 3)
        Me.SalesAccountsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SalesAccountsLayout.Name = "SalesAccountsLayout"
        Me.SalesAccountsLayout.RowCount = 5
        Me.SalesAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.SalesAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.SalesAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.SalesAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.SalesAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelTotalPay
        '
        Me.LabelTotalPay.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelTotalPay.Name = "LabelTotalPay"
        Me.LabelTotalPay.Text = "حساب إجمالي المبيعات"
        '
        'TreeName_TotalPay
        '
        Me.TreeName_TotalPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_TotalPay.Name = "TreeName_TotalPay"
        Me.TreeName_TotalPay.Tag = "TotalPay"
        '
        'LabelMardodPay
        '
        Me.LabelMardodPay.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelMardodPay.Name = "LabelMardodPay"
        Me.LabelMardodPay.Text = "حساب مردود المبيعات"
        '
        'TreeName_MardodPay
        '
        Me.TreeName_MardodPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_MardodPay.Name = "TreeName_MardodPay"
        Me.TreeName_MardodPay.Tag = "MardodPay"
        '
        'LabelAlKhasmAlMasmoh
        '
        Me.LabelAlKhasmAlMasmoh.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelAlKhasmAlMasmoh.Name = "LabelAlKhasmAlMasmoh"
        Me.LabelAlKhasmAlMasmoh.Text = "حساب الخصم المسموح"
        '
        'TreeName_AlKhasmAlMasmoh
        '
        Me.TreeName_AlKhasmAlMasmoh.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_AlKhasmAlMasmoh.Name = "TreeName_AlKhasmAlMasmoh"
        Me.TreeName_AlKhasmAlMasmoh.Tag = "AlKhasmAlMasmoh"
        '
        'LabelCostSale
        '
        Me.LabelCostSale.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelCostSale.Name = "LabelCostSale"
        Me.LabelCostSale.Text = "حساب تكلفة المبيعات"
        '
        'TreeName_CostSale
        '
        Me.TreeName_CostSale.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_CostSale.Name = "TreeName_CostSale"
        Me.TreeName_CostSale.Tag = "CostSale"
        '
        'PayHiddenFields
        '
        Me.PayHiddenFields.Controls.Add(Me.TreeID_TotalPay)
        Me.PayHiddenFields.Controls.Add(Me.TreeID_MardodPay)
        Me.PayHiddenFields.Controls.Add(Me.TreeID_AlKhasmAlMasmoh)
        Me.PayHiddenFields.Controls.Add(Me.TreeID_CostSale)
        Me.PayHiddenFields.Controls.Add(Me.TreeName_Customer)
        Me.PayHiddenFields.Controls.Add(Me.TreeID_Customer)
        Me.PayHiddenFields.Controls.Add(Me.TreeName_Customer2)
        Me.PayHiddenFields.Controls.Add(Me.TreeID_Customer2)
        Me.PayHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PayHiddenFields.Name = "PayHiddenFields"
        Me.PayHiddenFields.Visible = False
        '
        'TreeID_TotalPay
        '
        Me.TreeID_TotalPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_TotalPay.Name = "TreeID_TotalPay"
        Me.TreeID_TotalPay.Tag = "TotalPay"
        '
        'TreeID_MardodPay
        '
        Me.TreeID_MardodPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_MardodPay.Name = "TreeID_MardodPay"
        Me.TreeID_MardodPay.Tag = "MardodPay"
        '
        'TreeID_AlKhasmAlMasmoh
        '
        Me.TreeID_AlKhasmAlMasmoh.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_AlKhasmAlMasmoh.Name = "TreeID_AlKhasmAlMasmoh"
        Me.TreeID_AlKhasmAlMasmoh.Tag = "AlKhasmAlMasmoh"
        '
        'TreeID_CostSale
        '
        Me.TreeID_CostSale.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_CostSale.Name = "TreeID_CostSale"
        Me.TreeID_CostSale.Tag = "CostSale"
        '
        'TreeName_Customer
        '
        Me.TreeName_Customer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_Customer.Name = "TreeName_Customer"
        Me.TreeName_Customer.Tag = "Customer"
        '
        'TreeID_Customer
        '
        Me.TreeID_Customer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_Customer.Name = "TreeID_Customer"
        Me.TreeID_Customer.Tag = "Customer"
        '
        'TreeName_Customer2
        '
        Me.TreeName_Customer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_Customer2.Name = "TreeName_Customer2"
        Me.TreeName_Customer2.Tag = "Customer2"
        '
        'TreeID_Customer2
        '
        Me.TreeID_Customer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_Customer2.Name = "TreeID_Customer2"
        Me.TreeID_Customer2.Tag = "Customer2"
        '
        'XtraTabPage_Shra
        '
        Me.XtraTabPage_Shra.Controls.Add(Me.PurchaseAccountsGroup)
        Me.XtraTabPage_Shra.Controls.Add(Me.ShraHiddenFields)
        Me.XtraTabPage_Shra.Name = "XtraTabPage_Shra"
        Me.XtraTabPage_Shra.Text = "المشتريات"
        '
        'PurchaseAccountsGroup
        '
        Me.PurchaseAccountsGroup.Controls.Add(Me.PurchaseAccountsLayout)
        Me.PurchaseAccountsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PurchaseAccountsGroup.Name = "PurchaseAccountsGroup"
        '
        'PurchaseAccountsLayout
        '
        Me.PurchaseAccountsLayout.ColumnCount = 2
        Me.PurchaseAccountsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.PurchaseAccountsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PurchaseAccountsLayout.Controls.Add(Me.LabelTotalShra, 0, 0)
        Me.PurchaseAccountsLayout.Controls.Add(Me.TreeName_TotalShra, 1, 0)
        Me.PurchaseAccountsLayout.Controls.Add(Me.LabelMardodShra, 0, 1)
        Me.PurchaseAccountsLayout.Controls.Add(Me.TreeName_MardodShra, 1, 1)
        Me.PurchaseAccountsLayout.Controls.Add(Me.LabelAlKhasmAlMoktasab, 0, 2)
        Me.PurchaseAccountsLayout.Controls.Add(Me.TreeName_AlKhasmAlMoktasab, 1, 2)
        Me.PurchaseAccountsLayout.Controls.Add(Me.LabelAlKhasmAlMoktasab1, 0, 3)
        Me.PurchaseAccountsLayout.Controls.Add(Me.TreeName_AlKhasmAlMoktasab1, 1, 3)
        Me.PurchaseAccountsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PurchaseAccountsLayout.Name = "PurchaseAccountsLayout"
        Me.PurchaseAccountsLayout.RowCount = 5
        Me.PurchaseAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.PurchaseAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.PurchaseAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.PurchaseAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.PurchaseAccountsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelTotalShra
        '
        Me.LabelTotalShra.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelTotalShra.Name = "LabelTotalShra"
        Me.LabelTotalShra.Text = "حساب إجمالي المشتريات"
        '
        'TreeName_TotalShra
        '
        Me.TreeName_TotalShra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_TotalShra.Name = "TreeName_TotalShra"
        Me.TreeName_TotalShra.Tag = "TotalShra"
        '
        'LabelMardodShra
        '
        Me.LabelMardodShra.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelMardodShra.Name = "LabelMardodShra"
        Me.LabelMardodShra.Text = "حساب مردود المشتريات"
        '
        'TreeName_MardodShra
        '
        Me.TreeName_MardodShra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_MardodShra.Name = "TreeName_MardodShra"
        Me.TreeName_MardodShra.Tag = "MardodShra"
        '
        'LabelAlKhasmAlMoktasab
        '
        Me.LabelAlKhasmAlMoktasab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelAlKhasmAlMoktasab.Name = "LabelAlKhasmAlMoktasab"
        Me.LabelAlKhasmAlMoktasab.Text = "حساب الخصم المكتسب"
        '
        'TreeName_AlKhasmAlMoktasab
        '
        Me.TreeName_AlKhasmAlMoktasab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_AlKhasmAlMoktasab.Name = "TreeName_AlKhasmAlMoktasab"
        Me.TreeName_AlKhasmAlMoktasab.Tag = "AlKhasmAlMoktasab"
        '
        'LabelAlKhasmAlMoktasab1
        '
        Me.LabelAlKhasmAlMoktasab1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelAlKhasmAlMoktasab1.Name = "LabelAlKhasmAlMoktasab1"
        Me.LabelAlKhasmAlMoktasab1.Text = "حساب الخصم المكتسب للمخزون"
        '
        'TreeName_AlKhasmAlMoktasab1
        '
        Me.TreeName_AlKhasmAlMoktasab1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_AlKhasmAlMoktasab1.Name = "TreeName_AlKhasmAlMoktasab1"
        Me.TreeName_AlKhasmAlMoktasab1.Tag = "AlKhasmAlMoktasab1"
        '
        'ShraHiddenFields
        '
        Me.ShraHiddenFields.Controls.Add(Me.TreeID_TotalShra)
        Me.ShraHiddenFields.Controls.Add(Me.TreeID_MardodShra)
        Me.ShraHiddenFields.Controls.Add(Me.TreeID_AlKhasmAlMoktasab)
        Me.ShraHiddenFields.Controls.Add(Me.TreeID_AlKhasmAlMoktasab1)
        Me.ShraHiddenFields.Controls.Add(Me.TreeName_Supplier)
        Me.ShraHiddenFields.Controls.Add(Me.TreeID_Supplier)
        Me.ShraHiddenFields.Controls.Add(Me.TreeName_Supplier2)
        Me.ShraHiddenFields.Controls.Add(Me.TreeID_Supplier2)
        Me.ShraHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ShraHiddenFields.Name = "ShraHiddenFields"
        Me.ShraHiddenFields.Visible = False
        '
        'TreeID_TotalShra
        '
        Me.TreeID_TotalShra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_TotalShra.Name = "TreeID_TotalShra"
        Me.TreeID_TotalShra.Tag = "TotalShra"
        '
        'TreeID_MardodShra
        '
        Me.TreeID_MardodShra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_MardodShra.Name = "TreeID_MardodShra"
        Me.TreeID_MardodShra.Tag = "MardodShra"
        '
        'TreeID_AlKhasmAlMoktasab
        '
        Me.TreeID_AlKhasmAlMoktasab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_AlKhasmAlMoktasab.Name = "TreeID_AlKhasmAlMoktasab"
        Me.TreeID_AlKhasmAlMoktasab.Tag = "AlKhasmAlMoktasab"
        '
        'TreeID_AlKhasmAlMoktasab1
        '
        Me.TreeID_AlKhasmAlMoktasab1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_AlKhasmAlMoktasab1.Name = "TreeID_AlKhasmAlMoktasab1"
        Me.TreeID_AlKhasmAlMoktasab1.Tag = "AlKhasmAlMoktasab1"
        '
        'TreeName_Supplier
        '
        Me.TreeName_Supplier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_Supplier.Name = "TreeName_Supplier"
        Me.TreeName_Supplier.Tag = "Supplier"
        '
        'TreeID_Supplier
        '
        Me.TreeID_Supplier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_Supplier.Name = "TreeID_Supplier"
        Me.TreeID_Supplier.Tag = "Supplier"
        '
        'TreeName_Supplier2
        '
        Me.TreeName_Supplier2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_Supplier2.Name = "TreeName_Supplier2"
        Me.TreeName_Supplier2.Tag = "Supplier2"
        '
        'TreeID_Supplier2
        '
        Me.TreeID_Supplier2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_Supplier2.Name = "TreeID_Supplier2"
        Me.TreeID_Supplier2.Tag = "Supplier2"
        '
        'XtraTabPage_Entaj
        '
        Me.XtraTabPage_Entaj.Controls.Add(Me.EntajGroup)
        Me.XtraTabPage_Entaj.Controls.Add(Me.EntajHiddenFields)
        Me.XtraTabPage_Entaj.Name = "XtraTabPage_Entaj"
        Me.XtraTabPage_Entaj.Text = "التصنيع"
        '
        'EntajGroup
        '
        Me.EntajGroup.Controls.Add(Me.EntajLayout)
        Me.EntajGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EntajGroup.Name = "EntajGroup"
        '
        'EntajLayout
        '
        Me.EntajLayout.ColumnCount = 2
        Me.EntajLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.EntajLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.EntajLayout.Controls.Add(Me.LabelControl11, 0, 0)
        Me.EntajLayout.Controls.Add(Me.FatoraEntajStoreName, 1, 0)
        Me.EntajLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EntajLayout.Name = "EntajLayout"
        Me.EntajLayout.RowCount = 2
        Me.EntajLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.EntajLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelControl11
        '
        Me.LabelControl11.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Text = "اسم مخزن الإنتاج التام"
        '
        'FatoraEntajStoreName
        '
        Me.FatoraEntajStoreName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraEntajStoreName.Name = "FatoraEntajStoreName"
        '
        'EntajHiddenFields
        '
        Me.EntajHiddenFields.Controls.Add(Me.FatoraEntajStoreID)
        Me.EntajHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EntajHiddenFields.Name = "EntajHiddenFields"
        Me.EntajHiddenFields.Visible = False
        '
        'FatoraEntajStoreID
        '
        Me.FatoraEntajStoreID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraEntajStoreID.Name = "FatoraEntajStoreID"
        '
        'XtraTabPage_Jard
        '
        Me.XtraTabPage_Jard.Controls.Add(Me.JardGroup)
        Me.XtraTabPage_Jard.Controls.Add(Me.JardHiddenFields)
        Me.XtraTabPage_Jard.Name = "XtraTabPage_Jard"
        Me.XtraTabPage_Jard.Text = "تسويات جردية"
        '
        'JardGroup
        '
        Me.JardGroup.Controls.Add(Me.JardLayout)
        Me.JardGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.JardGroup.Name = "JardGroup"
        '
        'JardLayout
        '
        Me.JardLayout.ColumnCount = 2
        Me.JardLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.JardLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.JardLayout.Controls.Add(Me.LabelAjezFaiedStore, 0, 0)
        Me.JardLayout.Controls.Add(Me.TreeName_AjezFaiedStore, 1, 0)
        Me.JardLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.JardLayout.Name = "JardLayout"
        Me.JardLayout.RowCount = 2
        Me.JardLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.JardLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelAjezFaiedStore
        '
        Me.LabelAjezFaiedStore.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelAjezFaiedStore.Name = "LabelAjezFaiedStore"
        Me.LabelAjezFaiedStore.Text = "حساب عجز وفائض المخزون"
        '
        'TreeName_AjezFaiedStore
        '
        Me.TreeName_AjezFaiedStore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_AjezFaiedStore.Name = "TreeName_AjezFaiedStore"
        Me.TreeName_AjezFaiedStore.Tag = "AjezFaiedStore"
        '
        'JardHiddenFields
        '
        Me.JardHiddenFields.Controls.Add(Me.TreeID_AjezFaiedStore)
        Me.JardHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.JardHiddenFields.Name = "JardHiddenFields"
        Me.JardHiddenFields.Visible = False
        '
        'TreeID_AjezFaiedStore
        '
        Me.TreeID_AjezFaiedStore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_AjezFaiedStore.Name = "TreeID_AjezFaiedStore"
        Me.TreeID_AjezFaiedStore.Tag = "AjezFaiedStore"
        '
        'XtraTabPage_PayShra1
        '
        Me.XtraTabPage_PayShra1.Controls.Add(Me.GroupControl17)
        Me.XtraTabPage_PayShra1.Controls.Add(Me.ItemGroupBar)
        Me.XtraTabPage_PayShra1.Controls.Add(Me.ItemsAgentGroup)
        Me.XtraTabPage_PayShra1.Controls.Add(Me.PayShra1HiddenFields)
        Me.XtraTabPage_PayShra1.Name = "XtraTabPage_PayShra1"
        '
        'ItemsAgentGroup
        '
        Me.ItemsAgentGroup.Controls.Add(Me.ItemsAgentLayout)
        Me.ItemsAgentGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ItemsAgentGroup.Name = "ItemsAgentGroup"
        Me.ItemsAgentGroup.Size = New System.Drawing.Size(600, 240)
        '
        'ItemsAgentLayout
        '
        Me.ItemsAgentLayout.ColumnCount = 2
        Me.ItemsAgentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.ItemsAgentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ItemsAgentLayout.Controls.Add(Me.LabelFatoraTree, 0, 0)
        Me.ItemsAgentLayout.Controls.Add(Me.TreeName_FatoraTree, 1, 0)
        Me.ItemsAgentLayout.Controls.Add(Me.LabelFatoraTree2, 0, 1)
        Me.ItemsAgentLayout.Controls.Add(Me.TreeName_FatoraTree2, 1, 1)
        Me.ItemsAgentLayout.Controls.Add(Me.LabelFatoraTreeMasrof, 0, 2)
        Me.ItemsAgentLayout.Controls.Add(Me.TreeName_FatoraTreeMasrof, 1, 2)
        Me.ItemsAgentLayout.Controls.Add(Me.LabelMandobMasrof, 0, 3)
        Me.ItemsAgentLayout.Controls.Add(Me.TreeName_MandobMasrof, 1, 3)
        Me.ItemsAgentLayout.Controls.Add(Me.LabelControl31, 0, 4)
        Me.ItemsAgentLayout.Controls.Add(Me.FatoraTreeName_Mandob, 1, 4)
        Me.ItemsAgentLayout.Controls.Add(Me.LabelMandobNisba, 0, 5)
        Me.ItemsAgentLayout.Controls.Add(Me.FatoraMandobSarNisba, 1, 5)
        Me.ItemsAgentLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemsAgentLayout.Name = "ItemsAgentLayout"
        Me.ItemsAgentLayout.RowCount = 7
        Me.ItemsAgentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ItemsAgentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ItemsAgentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ItemsAgentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ItemsAgentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ItemsAgentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ItemsAgentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelFatoraTree
        '
        Me.LabelFatoraTree.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelFatoraTree.Name = "LabelFatoraTree"
        '
        'TreeName_FatoraTree
        '
        Me.TreeName_FatoraTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_FatoraTree.Name = "TreeName_FatoraTree"
        Me.TreeName_FatoraTree.Tag = "FatoraTree"
        '
        'LabelFatoraTree2
        '
        Me.LabelFatoraTree2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelFatoraTree2.Name = "LabelFatoraTree2"
        '
        'TreeName_FatoraTree2
        '
        Me.TreeName_FatoraTree2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_FatoraTree2.Name = "TreeName_FatoraTree2"
        Me.TreeName_FatoraTree2.Tag = "FatoraTree2"
        '
        'LabelFatoraTreeMasrof
        '
        Me.LabelFatoraTreeMasrof.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelFatoraTreeMasrof.Name = "LabelFatoraTreeMasrof"
        '
        'TreeName_FatoraTreeMasrof
        '
        Me.TreeName_FatoraTreeMasrof.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_FatoraTreeMasrof.Name = "TreeName_FatoraTreeMasrof"
        Me.TreeName_FatoraTreeMasrof.Tag = "FatoraTreeMasrof"
        '
        'LabelMandobMasrof
        '
        Me.LabelMandobMasrof.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelMandobMasrof.Name = "LabelMandobMasrof"
        '
        'TreeName_MandobMasrof
        '
        Me.TreeName_MandobMasrof.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_MandobMasrof.Name = "TreeName_MandobMasrof"
        Me.TreeName_MandobMasrof.Tag = "MandobMasrof"
        '
        'LabelControl31
        '
        Me.LabelControl31.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl31.Name = "LabelControl31"
        Me.LabelControl31.Text = "المندوب"
        '
        'FatoraTreeName_Mandob
        '
        Me.FatoraTreeName_Mandob.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraTreeName_Mandob.Name = "FatoraTreeName_Mandob"
        '
        'LabelMandobNisba
        '
        Me.LabelMandobNisba.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelMandobNisba.Name = "LabelMandobNisba"
        Me.LabelMandobNisba.Text = "نسبة المندوب"
        '
        'FatoraMandobSarNisba
        '
        Me.FatoraMandobSarNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraMandobSarNisba.Name = "FatoraMandobSarNisba"
        '
        'PayShra1HiddenFields
        '
        Me.PayShra1HiddenFields.Controls.Add(Me.TreeID_FatoraTree)
        Me.PayShra1HiddenFields.Controls.Add(Me.TreeID_FatoraTree2)
        Me.PayShra1HiddenFields.Controls.Add(Me.TreeID_FatoraTreeMasrof)
        Me.PayShra1HiddenFields.Controls.Add(Me.TreeID_MandobMasrof)
        Me.PayShra1HiddenFields.Controls.Add(Me.FatoraTreeID_Mandob)
        Me.PayShra1HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PayShra1HiddenFields.Name = "PayShra1HiddenFields"
        Me.PayShra1HiddenFields.Visible = False
        '
        'TreeID_FatoraTree
        '
        Me.TreeID_FatoraTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_FatoraTree.Name = "TreeID_FatoraTree"
        Me.TreeID_FatoraTree.Tag = "FatoraTree"
        '
        'TreeID_FatoraTree2
        '
        Me.TreeID_FatoraTree2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_FatoraTree2.Name = "TreeID_FatoraTree2"
        Me.TreeID_FatoraTree2.Tag = "FatoraTree2"
        '
        'TreeID_FatoraTreeMasrof
        '
        Me.TreeID_FatoraTreeMasrof.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_FatoraTreeMasrof.Name = "TreeID_FatoraTreeMasrof"
        Me.TreeID_FatoraTreeMasrof.Tag = "FatoraTreeMasrof"
        '
        'TreeID_MandobMasrof
        '
        Me.TreeID_MandobMasrof.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_MandobMasrof.Name = "TreeID_MandobMasrof"
        Me.TreeID_MandobMasrof.Tag = "MandobMasrof"
        '
        'FatoraTreeID_Mandob
        '
        Me.FatoraTreeID_Mandob.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FatoraTreeID_Mandob.Name = "FatoraTreeID_Mandob"
        '
        'ItemGroupBar
        '
        Me.ItemGroupBar.ColumnCount = 3
        Me.ItemGroupBar.Controls.Add(Me.AllowFatoraItemGroupSheet, 0, 0)
        Me.ItemGroupBar.Controls.Add(Me.BtnAddItemGroup, 1, 0)
        Me.ItemGroupBar.Controls.Add(Me.BtnRemoveItemGroup, 2, 0)
        Me.ItemGroupBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ItemGroupBar.Name = "ItemGroupBar"
        Me.ItemGroupBar.RowCount = 1
        Me.ItemGroupBar.Size = New System.Drawing.Size(600, 34)
        '
        'AllowFatoraItemGroupSheet
        '
        Me.AllowFatoraItemGroupSheet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AllowFatoraItemGroupSheet.Name = "AllowFatoraItemGroupSheet"
        '
        'BtnAddItemGroup
        '
        Me.BtnAddItemGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAddItemGroup.Name = "BtnAddItemGroup"
        Me.BtnAddItemGroup.Text = "الإضافة"
        '
        'BtnRemoveItemGroup
        '
        Me.BtnRemoveItemGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnRemoveItemGroup.Name = "BtnRemoveItemGroup"
        Me.BtnRemoveItemGroup.Text = "حذف"
        '
        'GroupControl17
        '
        Me.GroupControl17.Controls.Add(Me.GridControl2)
        Me.GroupControl17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl17.Name = "GroupControl17"
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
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
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSheetID_2, Me.colItemGroup})
        '
        'colSheetID_2
        '
        Me.colSheetID_2.Caption = "رقم الدفتر"
        Me.colSheetID_2.FieldName = "SheetID"
        Me.colSheetID_2.Name = "colSheetID_2"
        '
        'colItemGroup
        '
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemGroup"
        Me.colItemGroup.Name = "colItemGroup"
        Me.colItemGroup.Visible = True
        Me.colItemGroup.VisibleIndex = 0
        '
        'XtraTabPage_PayShra2
        '
        Me.XtraTabPage_PayShra2.Controls.Add(Me.InvoiceOptionsGroup)
        Me.XtraTabPage_PayShra2.Name = "XtraTabPage_PayShra2"
        '
        'InvoiceOptionsGroup
        '
        Me.InvoiceOptionsGroup.Controls.Add(Me.ToggleGrid)
        Me.InvoiceOptionsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InvoiceOptionsGroup.Name = "InvoiceOptionsGroup"
        '
        'ToggleGrid
        '
        Me.ToggleGrid.ColumnCount = 2
        Me.ToggleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToggleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToggleGrid.Controls.Add(Me.StopFatoraQaid, 0, 0)
        Me.ToggleGrid.Controls.Add(Me.StopFatoraHaraka, 1, 0)
        Me.ToggleGrid.Controls.Add(Me.StopFatoraCostSale, 0, 1)
        Me.ToggleGrid.Controls.Add(Me.SkipSetItemOrHesabMelsavel, 1, 1)
        Me.ToggleGrid.Controls.Add(Me.SkipCheackItemMelsavel, 0, 2)
        Me.ToggleGrid.Controls.Add(Me.Sheet_StopUserHistory, 1, 2)
        Me.ToggleGrid.Controls.Add(Me.ChFatoraLiveEnter, 0, 3)
        Me.ToggleGrid.Controls.Add(Me.ChFatoraBarcode, 1, 3)
        Me.ToggleGrid.Controls.Add(Me.ShowSadadForm, 0, 4)
        Me.ToggleGrid.Controls.Add(Me.NewAfterSave, 1, 4)
        Me.ToggleGrid.Controls.Add(Me.PrintAfterSave, 0, 5)
        Me.ToggleGrid.Controls.Add(Me.PrintFatoraDirect, 1, 5)
        Me.ToggleGrid.Controls.Add(Me.PrintFatoraTaslem, 0, 6)
        Me.ToggleGrid.Controls.Add(Me.ShowMaxUnityKmia, 1, 6)
        Me.ToggleGrid.Controls.Add(Me.ShowAlbaad, 0, 7)
        Me.ToggleGrid.Controls.Add(Me.StopAutoSelectUnity, 1, 7)
        Me.ToggleGrid.Controls.Add(Me.Fatora_POS, 0, 8)
        Me.ToggleGrid.Controls.Add(Me.Fatora_Resturant, 1, 8)
        Me.ToggleGrid.Controls.Add(Me.Fatora_DeviceFix, 0, 9)
        Me.ToggleGrid.Controls.Add(Me.Fatora_Hajez, 1, 9)
        Me.ToggleGrid.Controls.Add(Me.Fatora_Hotel, 0, 10)
        Me.ToggleGrid.Controls.Add(Me.Fatora_Masrof, 1, 10)
        Me.ToggleGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToggleGrid.Name = "ToggleGrid"
        Me.ToggleGrid.RowCount = 11
        '
        'StopFatoraQaid
        '
        Me.StopFatoraQaid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopFatoraQaid.Name = "StopFatoraQaid"
        '
        'StopFatoraHaraka
        '
        Me.StopFatoraHaraka.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopFatoraHaraka.Name = "StopFatoraHaraka"
        '
        'StopFatoraCostSale
        '
        Me.StopFatoraCostSale.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopFatoraCostSale.Name = "StopFatoraCostSale"
        '
        'SkipSetItemOrHesabMelsavel
        '
        Me.SkipSetItemOrHesabMelsavel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SkipSetItemOrHesabMelsavel.Name = "SkipSetItemOrHesabMelsavel"
        Me.SkipSetItemOrHesabMelsavel.Properties.OffText = "إيقاف ترصيد الأصناف والحسابات"
        Me.SkipSetItemOrHesabMelsavel.Properties.OnText = "إيقاف ترصيد الأصناف والحسابات"
        '
        'SkipCheackItemMelsavel
        '
        Me.SkipCheackItemMelsavel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SkipCheackItemMelsavel.Name = "SkipCheackItemMelsavel"
        Me.SkipCheackItemMelsavel.Properties.OffText = "إيقاف التحقق من رصيد الأصناف"
        Me.SkipCheackItemMelsavel.Properties.OnText = "إيقاف التحقق من رصيد الأصناف"
        '
        'Sheet_StopUserHistory
        '
        Me.Sheet_StopUserHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sheet_StopUserHistory.Name = "Sheet_StopUserHistory"
        '
        'ChFatoraLiveEnter
        '
        Me.ChFatoraLiveEnter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChFatoraLiveEnter.Name = "ChFatoraLiveEnter"
        Me.ChFatoraLiveEnter.Properties.OffText = "إدخال مباشر للفاتورة"
        Me.ChFatoraLiveEnter.Properties.OnText = "إدخال مباشر للفاتورة"
        '
        'ChFatoraBarcode
        '
        Me.ChFatoraBarcode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChFatoraBarcode.Name = "ChFatoraBarcode"
        Me.ChFatoraBarcode.Properties.OffText = "البحث بالباركود"
        Me.ChFatoraBarcode.Properties.OnText = "البحث بالباركود"
        '
        'ShowSadadForm
        '
        Me.ShowSadadForm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowSadadForm.Name = "ShowSadadForm"
        Me.ShowSadadForm.Properties.OffText = "عرض شاشة السداد"
        Me.ShowSadadForm.Properties.OnText = "عرض شاشة السداد"
        '
        'NewAfterSave
        '
        Me.NewAfterSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewAfterSave.Name = "NewAfterSave"
        Me.NewAfterSave.Properties.OffText = "فتح فاتورة جديدة بعد الاعتماد"
        Me.NewAfterSave.Properties.OnText = "فتح فاتورة جديدة بعد الاعتماد"
        '
        'PrintAfterSave
        '
        Me.PrintAfterSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrintAfterSave.Name = "PrintAfterSave"
        Me.PrintAfterSave.Properties.OffText = "طباعة آلية بعد الاعتماد"
        Me.PrintAfterSave.Properties.OnText = "طباعة آلية بعد الاعتماد"
        '
        'PrintFatoraDirect
        '
        Me.PrintFatoraDirect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrintFatoraDirect.Name = "PrintFatoraDirect"
        Me.PrintFatoraDirect.Properties.OffText = "إيقاف المعاينة قبل الطباعة"
        Me.PrintFatoraDirect.Properties.OnText = "إيقاف المعاينة قبل الطباعة"
        '
        'PrintFatoraTaslem
        '
        Me.PrintFatoraTaslem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrintFatoraTaslem.Name = "PrintFatoraTaslem"
        '
        'ShowMaxUnityKmia
        '
        Me.ShowMaxUnityKmia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowMaxUnityKmia.Name = "ShowMaxUnityKmia"
        Me.ShowMaxUnityKmia.Properties.OffText = "عرض حقل الكمية بالوحدة الكبرى"
        Me.ShowMaxUnityKmia.Properties.OnText = "عرض حقل الكمية بالوحدة الكبرى"
        '
        'ShowAlbaad
        '
        Me.ShowAlbaad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowAlbaad.Name = "ShowAlbaad"
        Me.ShowAlbaad.Properties.OffText = "عرض حقول أبعاد الصنف"
        Me.ShowAlbaad.Properties.OnText = "عرض حقول أبعاد الصنف"
        '
        'StopAutoSelectUnity
        '
        Me.StopAutoSelectUnity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopAutoSelectUnity.Name = "StopAutoSelectUnity"
        Me.StopAutoSelectUnity.Properties.OffText = "عرض شاشة اختيار الوحدة"
        Me.StopAutoSelectUnity.Properties.OnText = "عرض شاشة اختيار الوحدة"
        '
        'Fatora_POS
        '
        Me.Fatora_POS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fatora_POS.Name = "Fatora_POS"
        '
        'Fatora_Resturant
        '
        Me.Fatora_Resturant.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fatora_Resturant.Name = "Fatora_Resturant"
        '
        'Fatora_DeviceFix
        '
        Me.Fatora_DeviceFix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fatora_DeviceFix.Name = "Fatora_DeviceFix"
        '
        'Fatora_Hajez
        '
        Me.Fatora_Hajez.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fatora_Hajez.Name = "Fatora_Hajez"
        '
        'Fatora_Hotel
        '
        Me.Fatora_Hotel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fatora_Hotel.Name = "Fatora_Hotel"
        '
        'Fatora_Masrof
        '
        Me.Fatora_Masrof.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fatora_Masrof.Name = "Fatora_Masrof"
        '
        'XtraTabPageEsal
        '
        Me.XtraTabPageEsal.Controls.Add(Me.ReceiptsGroup)
        Me.XtraTabPageEsal.Controls.Add(Me.EsalHiddenFields)
        Me.XtraTabPageEsal.Name = "XtraTabPageEsal"
        Me.XtraTabPageEsal.Text = "الإيصالات"
        '
        'ReceiptsGroup
        '
        Me.ReceiptsGroup.Controls.Add(Me.ReceiptsLayout)
        Me.ReceiptsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptsGroup.Name = "ReceiptsGroup"
        '
        'ReceiptsLayout
        '
        Me.ReceiptsLayout.ColumnCount = 2
        Me.ReceiptsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.ReceiptsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptsLayout.Controls.Add(Me.LabelEsalMa, 0, 0)
        Me.ReceiptsLayout.Controls.Add(Me.EsalTreeName_ma, 1, 0)
        Me.ReceiptsLayout.Controls.Add(Me.LabelEsalDa, 0, 1)
        Me.ReceiptsLayout.Controls.Add(Me.EsalTreeName_da, 1, 1)
        Me.ReceiptsLayout.Controls.Add(Me.LabelEsalMa2, 0, 2)
        Me.ReceiptsLayout.Controls.Add(Me.EsalTreeName_ma2, 1, 2)
        Me.ReceiptsLayout.Controls.Add(Me.LabelEsalDa2, 0, 3)
        Me.ReceiptsLayout.Controls.Add(Me.EsalTreeName_da2, 1, 3)
        Me.ReceiptsLayout.Controls.Add(Me.LabelControl8, 0, 4)
        Me.ReceiptsLayout.Controls.Add(Me.EsalTreeCostName_ma, 1, 4)
        Me.ReceiptsLayout.Controls.Add(Me.LabelControl9, 0, 5)
        Me.ReceiptsLayout.Controls.Add(Me.EsalTreeCostName_da, 1, 5)
        Me.ReceiptsLayout.Controls.Add(Me.LabelControl3, 0, 6)
        Me.ReceiptsLayout.Controls.Add(Me.EsalCurrName, 1, 6)
        Me.ReceiptsLayout.Controls.Add(Me.ChEsalSarfDriver, 0, 7)
        Me.ReceiptsLayout.SetColumnSpan(Me.ChEsalSarfDriver, 2)
        Me.ReceiptsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptsLayout.Name = "ReceiptsLayout"
        Me.ReceiptsLayout.RowCount = 9
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ReceiptsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelEsalMa
        '
        Me.LabelEsalMa.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelEsalMa.Name = "LabelEsalMa"
        '
        'EsalTreeName_ma
        '
        Me.EsalTreeName_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeName_ma.Name = "EsalTreeName_ma"
        Me.EsalTreeName_ma.Tag = "ma"
        '
        'LabelEsalDa
        '
        Me.LabelEsalDa.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelEsalDa.Name = "LabelEsalDa"
        '
        'EsalTreeName_da
        '
        Me.EsalTreeName_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeName_da.Name = "EsalTreeName_da"
        Me.EsalTreeName_da.Tag = "da"
        '
        'LabelEsalMa2
        '
        Me.LabelEsalMa2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelEsalMa2.Name = "LabelEsalMa2"
        '
        'EsalTreeName_ma2
        '
        Me.EsalTreeName_ma2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeName_ma2.Name = "EsalTreeName_ma2"
        Me.EsalTreeName_ma2.Tag = "ma2"
        '
        'LabelEsalDa2
        '
        Me.LabelEsalDa2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelEsalDa2.Name = "LabelEsalDa2"
        '
        'EsalTreeName_da2
        '
        Me.EsalTreeName_da2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeName_da2.Name = "EsalTreeName_da2"
        Me.EsalTreeName_da2.Tag = "da2"
        '
        'LabelControl8
        '
        Me.LabelControl8.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Text = "مركز التكلفة"
        '
        'EsalTreeCostName_ma
        '
        Me.EsalTreeCostName_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeCostName_ma.Name = "EsalTreeCostName_ma"
        '
        'LabelControl9
        '
        Me.LabelControl9.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Text = "مركز التكلفة"
        '
        'EsalTreeCostName_da
        '
        Me.EsalTreeCostName_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeCostName_da.Name = "EsalTreeCostName_da"
        '
        'LabelControl3
        '
        Me.LabelControl3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Text = "العملة"
        '
        'EsalCurrName
        '
        Me.EsalCurrName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalCurrName.Name = "EsalCurrName"
        '
        'ChEsalSarfDriver
        '
        Me.ChEsalSarfDriver.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChEsalSarfDriver.Name = "ChEsalSarfDriver"
        '
        'EsalHiddenFields
        '
        Me.EsalHiddenFields.Controls.Add(Me.EsalTreeID_ma)
        Me.EsalHiddenFields.Controls.Add(Me.EsalTreeID_da)
        Me.EsalHiddenFields.Controls.Add(Me.EsalTreeID_ma2)
        Me.EsalHiddenFields.Controls.Add(Me.EsalTreeID_da2)
        Me.EsalHiddenFields.Controls.Add(Me.EsalTreeCostID_ma)
        Me.EsalHiddenFields.Controls.Add(Me.EsalTreeCostID_da)
        Me.EsalHiddenFields.Controls.Add(Me.EsalCurrID)
        Me.EsalHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EsalHiddenFields.Name = "EsalHiddenFields"
        Me.EsalHiddenFields.Visible = False
        '
        'EsalTreeID_ma
        '
        Me.EsalTreeID_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeID_ma.Name = "EsalTreeID_ma"
        Me.EsalTreeID_ma.Tag = "ma"
        '
        'EsalTreeID_da
        '
        Me.EsalTreeID_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeID_da.Name = "EsalTreeID_da"
        Me.EsalTreeID_da.Tag = "da"
        '
        'EsalTreeID_ma2
        '
        Me.EsalTreeID_ma2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeID_ma2.Name = "EsalTreeID_ma2"
        Me.EsalTreeID_ma2.Tag = "ma2"
        '
        'EsalTreeID_da2
        '
        Me.EsalTreeID_da2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeID_da2.Name = "EsalTreeID_da2"
        Me.EsalTreeID_da2.Tag = "da2"
        '
        'EsalTreeCostID_ma
        '
        Me.EsalTreeCostID_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeCostID_ma.Name = "EsalTreeCostID_ma"
        '
        'EsalTreeCostID_da
        '
        Me.EsalTreeCostID_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalTreeCostID_da.Name = "EsalTreeCostID_da"
        '
        'EsalCurrID
        '
        Me.EsalCurrID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalCurrID.Name = "EsalCurrID"
        '
        'XtraTabPageQaidMaly
        '
        Me.XtraTabPageQaidMaly.Controls.Add(Me.VoucherAccountGroup)
        Me.XtraTabPageQaidMaly.Controls.Add(Me.JournalGroup)
        Me.XtraTabPageQaidMaly.Controls.Add(Me.QaidHiddenFields)
        Me.XtraTabPageQaidMaly.Name = "XtraTabPageQaidMaly"
        Me.XtraTabPageQaidMaly.Text = "قيد مالي"
        '
        'JournalGroup
        '
        Me.JournalGroup.Controls.Add(Me.JournalLayout)
        Me.JournalGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.JournalGroup.Name = "JournalGroup"
        '
        'JournalLayout
        '
        Me.JournalLayout.ColumnCount = 2
        Me.JournalLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.JournalLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.JournalLayout.Controls.Add(Me.LabelControl6, 0, 0)
        Me.JournalLayout.Controls.Add(Me.QaidCurrName, 1, 0)
        Me.JournalLayout.Controls.Add(Me.LabelControl10, 0, 1)
        Me.JournalLayout.Controls.Add(Me.QaidTreeCostName, 1, 1)
        Me.JournalLayout.Controls.Add(Me.LabelControl16, 0, 2)
        Me.JournalLayout.Controls.Add(Me.QaidSignatureCell, 1, 2)
        Me.JournalLayout.Controls.Add(Me.LabelControl17, 0, 3)
        Me.JournalLayout.Controls.Add(Me.QaidBottomNote, 1, 3)
        Me.JournalLayout.Controls.Add(Me.IsQaidFirst, 0, 4)
        Me.JournalLayout.SetColumnSpan(Me.IsQaidFirst, 2)
        Me.JournalLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.JournalLayout.Name = "JournalLayout"
        Me.JournalLayout.RowCount = 6
        Me.JournalLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.JournalLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.JournalLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.JournalLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.JournalLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.JournalLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelControl6
        '
        Me.LabelControl6.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Text = "العملة"
        '
        'QaidCurrName
        '
        Me.QaidCurrName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidCurrName.Name = "QaidCurrName"
        '
        'LabelControl10
        '
        Me.LabelControl10.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Text = "مركز التكلفة"
        '
        'QaidTreeCostName
        '
        Me.QaidTreeCostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidTreeCostName.Name = "QaidTreeCostName"
        '
        'LabelControl16
        '
        Me.LabelControl16.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Text = "التوقيع"
        '
        'QaidSignatureCell
        '
        Me.QaidSignatureCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidSignatureCell.Name = "QaidSignatureCell"
        '
        'LabelControl17
        '
        Me.LabelControl17.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl17.Name = "LabelControl17"
        '
        'QaidBottomNote
        '
        Me.QaidBottomNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidBottomNote.Name = "QaidBottomNote"
        '
        'IsQaidFirst
        '
        Me.IsQaidFirst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IsQaidFirst.Name = "IsQaidFirst"
        '
        'QaidHiddenFields
        '
        Me.QaidHiddenFields.Controls.Add(Me.QaidCurrID)
        Me.QaidHiddenFields.Controls.Add(Me.QaidTreeCostID)
        Me.QaidHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.QaidHiddenFields.Name = "QaidHiddenFields"
        Me.QaidHiddenFields.Visible = False
        '
        'QaidCurrID
        '
        Me.QaidCurrID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidCurrID.Name = "QaidCurrID"
        '
        'QaidTreeCostID
        '
        Me.QaidTreeCostID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidTreeCostID.Name = "QaidTreeCostID"
        '
        'QaidSignatureCell
        '
        Me.QaidSignatureCell.ColumnCount = 2
        Me.QaidSignatureCell.Controls.Add(Me.QaidDocumentSing, 0, 0)
        Me.QaidSignatureCell.Controls.Add(Me.BtnSpaceQaid, 1, 0)
        Me.QaidSignatureCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidSignatureCell.Name = "QaidSignatureCell"
        Me.QaidSignatureCell.RowCount = 1
        '
        'QaidDocumentSing
        '
        Me.QaidDocumentSing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidDocumentSing.Name = "QaidDocumentSing"
        '
        'BtnSpaceQaid
        '
        Me.BtnSpaceQaid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnSpaceQaid.Name = "BtnSpaceQaid"
        '
        'VoucherAccountGroup
        '
        Me.VoucherAccountGroup.Controls.Add(Me.VoucherAccountTable)
        Me.VoucherAccountGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.VoucherAccountGroup.Name = "VoucherAccountGroup"
        Me.VoucherAccountGroup.Size = New System.Drawing.Size(600, 120)
        '
        'VoucherAccountTable
        '
        Me.VoucherAccountTable.ColumnCount = 2
        Me.VoucherAccountTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.VoucherAccountTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.VoucherAccountTable.Controls.Add(Me.VoucherFixedLabel, 0, 0)
        Me.VoucherAccountTable.Controls.Add(Me.VoucherFixedAccount, 1, 0)
        Me.VoucherAccountTable.Controls.Add(Me.VoucherLineGroupLabel, 0, 1)
        Me.VoucherAccountTable.Controls.Add(Me.VoucherLineGroup, 1, 1)
        Me.VoucherAccountTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VoucherAccountTable.Name = "VoucherAccountTable"
        Me.VoucherAccountTable.RowCount = 3
        Me.VoucherAccountTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.VoucherAccountTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.VoucherAccountTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'VoucherFixedLabel
        '
        Me.VoucherFixedLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.VoucherFixedLabel.Name = "VoucherFixedLabel"
        '
        'VoucherFixedAccount
        '
        Me.VoucherFixedAccount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VoucherFixedAccount.Name = "VoucherFixedAccount"
        '
        'VoucherLineGroupLabel
        '
        Me.VoucherLineGroupLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.VoucherLineGroupLabel.Name = "VoucherLineGroupLabel"
        '
        'VoucherLineGroup
        '
        Me.VoucherLineGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VoucherLineGroup.Name = "VoucherLineGroup"
        Me.VoucherAccountGroup.Visible = False
        '
        'XtraTabPageWelvezoEsalHajez
        '
        Me.XtraTabPageWelvezoEsalHajez.Controls.Add(Me.HajezGroup)
        Me.XtraTabPageWelvezoEsalHajez.Controls.Add(Me.HajezHiddenFields)
        Me.XtraTabPageWelvezoEsalHajez.Name = "XtraTabPageWelvezoEsalHajez"
        Me.XtraTabPageWelvezoEsalHajez.Text = "إيصالات الحجز"
        '
        'HajezGroup
        '
        Me.HajezGroup.Controls.Add(Me.HajezLayout)
        Me.HajezGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HajezGroup.Name = "HajezGroup"
        '
        'HajezLayout
        '
        Me.HajezLayout.ColumnCount = 2
        Me.HajezLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.HajezLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.HajezLayout.Controls.Add(Me.LabelControl20, 0, 0)
        Me.HajezLayout.Controls.Add(Me.WelvezoHajezType, 1, 0)
        Me.HajezLayout.Controls.Add(Me.LabelControl15, 0, 1)
        Me.HajezLayout.Controls.Add(Me.EsalHajezPrintCopy, 1, 1)
        Me.HajezLayout.Controls.Add(Me.LabelControl21, 0, 2)
        Me.HajezLayout.Controls.Add(Me.EsalHajezCurrName, 1, 2)
        Me.HajezLayout.Controls.Add(Me.LabelControl19, 0, 3)
        Me.HajezLayout.Controls.Add(Me.EsalHajezTreeCostName, 1, 3)
        Me.HajezLayout.Controls.Add(Me.LabelHajezMa, 0, 4)
        Me.HajezLayout.Controls.Add(Me.EsalHajezTreeName_ma, 1, 4)
        Me.HajezLayout.Controls.Add(Me.LabelHajezDa, 0, 5)
        Me.HajezLayout.Controls.Add(Me.EsalHajezTreeName_da, 1, 5)
        Me.HajezLayout.Controls.Add(Me.LabelHajezMa2, 0, 6)
        Me.HajezLayout.Controls.Add(Me.EsalHajezTreeName_ma2, 1, 6)
        Me.HajezLayout.Controls.Add(Me.LabelHajezDa2, 0, 7)
        Me.HajezLayout.Controls.Add(Me.EsalHajezTreeName_da2, 1, 7)
        Me.HajezLayout.Controls.Add(Me.LabelNaqabaNisba, 0, 8)
        Me.HajezLayout.Controls.Add(Me.TreeName_NaqabaNisba, 1, 8)
        Me.HajezLayout.Controls.Add(Me.LabelBaladyNisba, 0, 9)
        Me.HajezLayout.Controls.Add(Me.TreeName_BaladyNisba, 1, 9)
        Me.HajezLayout.Controls.Add(Me.LabelDriverNisba, 0, 10)
        Me.HajezLayout.Controls.Add(Me.TreeName_DriverNisba, 1, 10)
        Me.HajezLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HajezLayout.Name = "HajezLayout"
        Me.HajezLayout.RowCount = 12
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.HajezLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelControl20
        '
        Me.LabelControl20.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Text = "نوع الحجز"
        '
        'WelvezoHajezType
        '
        Me.WelvezoHajezType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WelvezoHajezType.Name = "WelvezoHajezType"
        '
        'LabelControl15
        '
        Me.LabelControl15.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl15.Name = "LabelControl15"
        '
        'EsalHajezPrintCopy
        '
        Me.EsalHajezPrintCopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezPrintCopy.Name = "EsalHajezPrintCopy"
        '
        'LabelControl21
        '
        Me.LabelControl21.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Text = "العملة"
        '
        'EsalHajezCurrName
        '
        Me.EsalHajezCurrName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezCurrName.Name = "EsalHajezCurrName"
        '
        'LabelControl19
        '
        Me.LabelControl19.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Text = "مركز التكلفة"
        '
        'EsalHajezTreeCostName
        '
        Me.EsalHajezTreeCostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeCostName.Name = "EsalHajezTreeCostName"
        '
        'LabelHajezMa
        '
        Me.LabelHajezMa.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelHajezMa.Name = "LabelHajezMa"
        '
        'EsalHajezTreeName_ma
        '
        Me.EsalHajezTreeName_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeName_ma.Name = "EsalHajezTreeName_ma"
        Me.EsalHajezTreeName_ma.Tag = "ma"
        '
        'LabelHajezDa
        '
        Me.LabelHajezDa.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelHajezDa.Name = "LabelHajezDa"
        '
        'EsalHajezTreeName_da
        '
        Me.EsalHajezTreeName_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeName_da.Name = "EsalHajezTreeName_da"
        Me.EsalHajezTreeName_da.Tag = "da"
        '
        'LabelHajezMa2
        '
        Me.LabelHajezMa2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelHajezMa2.Name = "LabelHajezMa2"
        '
        'EsalHajezTreeName_ma2
        '
        Me.EsalHajezTreeName_ma2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeName_ma2.Name = "EsalHajezTreeName_ma2"
        Me.EsalHajezTreeName_ma2.Tag = "ma2"
        '
        'LabelHajezDa2
        '
        Me.LabelHajezDa2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelHajezDa2.Name = "LabelHajezDa2"
        '
        'EsalHajezTreeName_da2
        '
        Me.EsalHajezTreeName_da2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeName_da2.Name = "EsalHajezTreeName_da2"
        Me.EsalHajezTreeName_da2.Tag = "da2"
        '
        'LabelNaqabaNisba
        '
        Me.LabelNaqabaNisba.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelNaqabaNisba.Name = "LabelNaqabaNisba"
        '
        'TreeName_NaqabaNisba
        '
        Me.TreeName_NaqabaNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_NaqabaNisba.Name = "TreeName_NaqabaNisba"
        Me.TreeName_NaqabaNisba.Tag = "NaqabaNisba"
        '
        'LabelBaladyNisba
        '
        Me.LabelBaladyNisba.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelBaladyNisba.Name = "LabelBaladyNisba"
        '
        'TreeName_BaladyNisba
        '
        Me.TreeName_BaladyNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_BaladyNisba.Name = "TreeName_BaladyNisba"
        Me.TreeName_BaladyNisba.Tag = "BaladyNisba"
        '
        'LabelDriverNisba
        '
        Me.LabelDriverNisba.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelDriverNisba.Name = "LabelDriverNisba"
        '
        'TreeName_DriverNisba
        '
        Me.TreeName_DriverNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName_DriverNisba.Name = "TreeName_DriverNisba"
        Me.TreeName_DriverNisba.Tag = "DriverNisba"
        '
        'HajezHiddenFields
        '
        Me.HajezHiddenFields.Controls.Add(Me.EsalHajezCurrID)
        Me.HajezHiddenFields.Controls.Add(Me.EsalHajezTreeCostID)
        Me.HajezHiddenFields.Controls.Add(Me.EsalHajezTreeID_ma)
        Me.HajezHiddenFields.Controls.Add(Me.EsalHajezTreeID_da)
        Me.HajezHiddenFields.Controls.Add(Me.EsalHajezTreeID_ma2)
        Me.HajezHiddenFields.Controls.Add(Me.EsalHajezTreeID_da2)
        Me.HajezHiddenFields.Controls.Add(Me.TreeID_NaqabaNisba)
        Me.HajezHiddenFields.Controls.Add(Me.TreeID_BaladyNisba)
        Me.HajezHiddenFields.Controls.Add(Me.TreeID_DriverNisba)
        Me.HajezHiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HajezHiddenFields.Name = "HajezHiddenFields"
        Me.HajezHiddenFields.Visible = False
        '
        'EsalHajezCurrID
        '
        Me.EsalHajezCurrID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezCurrID.Name = "EsalHajezCurrID"
        '
        'EsalHajezTreeCostID
        '
        Me.EsalHajezTreeCostID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeCostID.Name = "EsalHajezTreeCostID"
        '
        'EsalHajezTreeID_ma
        '
        Me.EsalHajezTreeID_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeID_ma.Name = "EsalHajezTreeID_ma"
        Me.EsalHajezTreeID_ma.Tag = "ma"
        '
        'EsalHajezTreeID_da
        '
        Me.EsalHajezTreeID_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeID_da.Name = "EsalHajezTreeID_da"
        Me.EsalHajezTreeID_da.Tag = "da"
        '
        'EsalHajezTreeID_ma2
        '
        Me.EsalHajezTreeID_ma2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeID_ma2.Name = "EsalHajezTreeID_ma2"
        Me.EsalHajezTreeID_ma2.Tag = "ma2"
        '
        'EsalHajezTreeID_da2
        '
        Me.EsalHajezTreeID_da2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalHajezTreeID_da2.Name = "EsalHajezTreeID_da2"
        Me.EsalHajezTreeID_da2.Tag = "da2"
        '
        'TreeID_NaqabaNisba
        '
        Me.TreeID_NaqabaNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_NaqabaNisba.Name = "TreeID_NaqabaNisba"
        Me.TreeID_NaqabaNisba.Tag = "NaqabaNisba"
        '
        'TreeID_BaladyNisba
        '
        Me.TreeID_BaladyNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_BaladyNisba.Name = "TreeID_BaladyNisba"
        Me.TreeID_BaladyNisba.Tag = "BaladyNisba"
        '
        'TreeID_DriverNisba
        '
        Me.TreeID_DriverNisba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeID_DriverNisba.Name = "TreeID_DriverNisba"
        Me.TreeID_DriverNisba.Tag = "DriverNisba"
        '
        'XtraTabPage_OrderWorkflow
        '
        Me.XtraTabPage_OrderWorkflow.Controls.Add(Me.OrderWorkflowSheetGroup)
        Me.XtraTabPage_OrderWorkflow.Name = "XtraTabPage_OrderWorkflow"
        Me.XtraTabPage_OrderWorkflow.Text = "دورة الأوامر"
        '
        'OrderWorkflowSheetGroup
        '
        Me.OrderWorkflowSheetGroup.Controls.Add(Me.OrderWorkflowSheetTable)
        Me.OrderWorkflowSheetGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OrderWorkflowSheetGroup.Name = "OrderWorkflowSheetGroup"
        '
        'OrderWorkflowSheetTable
        '
        Me.OrderWorkflowSheetTable.ColumnCount = 2
        Me.OrderWorkflowSheetTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.OrderWorkflowSheetTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OrderWorkflowSheetTable.Controls.Add(Me.SheetOrderWorkflow, 0, 0)
        Me.OrderWorkflowSheetTable.SetColumnSpan(Me.SheetOrderWorkflow, 2)
        Me.OrderWorkflowSheetTable.Controls.Add(Me.SheetBillingPolicyLabel, 0, 1)
        Me.OrderWorkflowSheetTable.Controls.Add(Me.SheetBillingPolicy, 1, 1)
        Me.OrderWorkflowSheetTable.Controls.Add(Me.SheetOrderWorkflowHint, 0, 2)
        Me.OrderWorkflowSheetTable.SetColumnSpan(Me.SheetOrderWorkflowHint, 2)
        Me.OrderWorkflowSheetTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OrderWorkflowSheetTable.Name = "OrderWorkflowSheetTable"
        Me.OrderWorkflowSheetTable.RowCount = 4
        Me.OrderWorkflowSheetTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.OrderWorkflowSheetTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.OrderWorkflowSheetTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.OrderWorkflowSheetTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SheetOrderWorkflow
        '
        Me.SheetOrderWorkflow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetOrderWorkflow.Name = "SheetOrderWorkflow"
        '
        'SheetBillingPolicyLabel
        '
        Me.SheetBillingPolicyLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.SheetBillingPolicyLabel.Name = "SheetBillingPolicyLabel"
        Me.SheetBillingPolicyLabel.Text = "سياسة الفوترة"
        '
        'SheetBillingPolicy
        '
        Me.SheetBillingPolicy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetBillingPolicy.Name = "SheetBillingPolicy"
        '
        'SheetOrderWorkflowHint
        '
        Me.SheetOrderWorkflowHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetOrderWorkflowHint.Name = "SheetOrderWorkflowHint"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BasicsLayout)
        Me.GroupControl1.Controls.Add(Me.BasicsHidden)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(600, 150)
        '
        'BasicsLayout
        '
        Me.BasicsLayout.ColumnCount = 6
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        ' The branch label and box: ApplyBranchLayout widens these two when branches are on.
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 0.0!))
        Me.BasicsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 0.0!))
        Me.BasicsLayout.Controls.Add(Me.LabelControl14, 0, 0)
        Me.BasicsLayout.Controls.Add(Me.DocumentTypeName, 1, 0)
        Me.BasicsLayout.Controls.Add(Me.SheetID, 0, 1)
        Me.BasicsLayout.SetColumnSpan(Me.SheetID, 2)
        Me.BasicsLayout.Controls.Add(Me.LabelControl2, 0, 2)
        Me.BasicsLayout.Controls.Add(Me.SheetName, 1, 2)
        Me.BasicsLayout.Controls.Add(Me.LabelBranch, 4, 2)
        Me.BasicsLayout.Controls.Add(Me.BranchName, 5, 2)
        Me.BasicsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasicsLayout.Name = "BasicsLayout"
        Me.BasicsLayout.RowCount = 5
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.BasicsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelControl14
        '
        Me.LabelControl14.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Text = "نوع المستند"
        '
        'DocumentTypeName
        '
        Me.DocumentTypeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentTypeName.Name = "DocumentTypeName"
        Me.DocumentTypeName.Tag = "*"
        '
        'SheetID
        '
        Me.SheetID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetID.Name = "SheetID"
        '
        'LabelControl2
        '
        Me.LabelControl2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Text = "الدفتر"
        '
        'SheetName
        '
        Me.SheetName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetName.Name = "SheetName"
        '
        'LabelBranch
        '
        Me.LabelBranch.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelBranch.Name = "LabelBranch"
        '
        'BranchName
        '
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BranchName.Name = "BranchName"
        Me.LabelBranch.Text = "الفرع :"
        '
        'BasicsHidden
        '
        Me.BasicsHidden.Controls.Add(Me.DocumentType)
        Me.BasicsHidden.Controls.Add(Me.BranchID)
        Me.BasicsHidden.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BasicsHidden.Name = "BasicsHidden"
        Me.BasicsHidden.Visible = False
        '
        'DocumentType
        '
        Me.DocumentType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Tag = "*"
        '
        'BranchID
        '
        Me.BranchID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BranchID.Name = "BranchID"
        '
        'NumberingGroup
        '
        Me.NumberingGroup.Controls.Add(Me.NumberingLayout)
        Me.NumberingGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.NumberingGroup.Name = "NumberingGroup"
        Me.NumberingGroup.Size = New System.Drawing.Size(600, 210)
        '
        'NumberingLayout
        '
        Me.NumberingLayout.ColumnCount = 2
        Me.NumberingLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.NumberingLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NumberingLayout.Controls.Add(Me.LabelNumberPrefix, 0, 0)
        Me.NumberingLayout.Controls.Add(Me.NumberPrefix, 1, 0)
        Me.NumberingLayout.Controls.Add(Me.LabelNumberPadding, 0, 1)
        Me.NumberingLayout.Controls.Add(Me.NumberPadding, 1, 1)
        Me.NumberingLayout.Controls.Add(Me.LabelNextNumber, 0, 2)
        Me.NumberingLayout.Controls.Add(Me.NextNumber, 1, 2)
        Me.NumberingLayout.Controls.Add(Me.NumberYearly, 0, 3)
        Me.NumberingLayout.SetColumnSpan(Me.NumberYearly, 2)
        Me.NumberingLayout.Controls.Add(Me.LabelNumberPreview, 0, 4)
        Me.NumberingLayout.Controls.Add(Me.NumberPreview, 1, 4)
        Me.NumberingLayout.Controls.Add(Me.BtnSuggestNumbering, 0, 5)
        Me.NumberingLayout.SetColumnSpan(Me.BtnSuggestNumbering, 2)
        Me.NumberingLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumberingLayout.Name = "NumberingLayout"
        Me.NumberingLayout.RowCount = 7
        Me.NumberingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.NumberingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.NumberingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.NumberingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.NumberingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.NumberingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.NumberingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelNumberPrefix
        '
        Me.LabelNumberPrefix.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelNumberPrefix.Name = "LabelNumberPrefix"
        Me.LabelNumberPrefix.Text = "البادئة"
        '
        'NumberPrefix
        '
        Me.NumberPrefix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumberPrefix.Name = "NumberPrefix"
        '
        'LabelNumberPadding
        '
        Me.LabelNumberPadding.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelNumberPadding.Name = "LabelNumberPadding"
        Me.LabelNumberPadding.Text = "عدد الخانات"
        '
        'NumberPadding
        '
        Me.NumberPadding.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumberPadding.Name = "NumberPadding"
        '
        'LabelNextNumber
        '
        Me.LabelNextNumber.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelNextNumber.Name = "LabelNextNumber"
        Me.LabelNextNumber.Text = "الرقم التالي"
        '
        'NextNumber
        '
        Me.NextNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NextNumber.Name = "NextNumber"
        '
        'NumberYearly
        '
        Me.NumberYearly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumberYearly.Name = "NumberYearly"
        '
        'LabelNumberPreview
        '
        Me.LabelNumberPreview.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelNumberPreview.Name = "LabelNumberPreview"
        '
        'NumberPreview
        '
        Me.NumberPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumberPreview.Name = "NumberPreview"
        '
        'BtnSuggestNumbering
        '
        Me.BtnSuggestNumbering.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnSuggestNumbering.Name = "BtnSuggestNumbering"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSheetID, Me.colSheetName, Me.colDocumentTypeName, Me.colDocumentTypeRank, Me.colNumberPrefix, Me.colNextPreview, Me.colBranchName})
        '
        'colSheetID
        '
        Me.colSheetID.Caption = "رقم الدفتر"
        Me.colSheetID.FieldName = "SheetID"
        Me.colSheetID.Name = "colSheetID"
        Me.colSheetID.Visible = True
        Me.colSheetID.VisibleIndex = 0
        '
        'colSheetName
        '
        Me.colSheetName.Caption = "الدفتر"
        Me.colSheetName.FieldName = "SheetName"
        Me.colSheetName.Name = "colSheetName"
        Me.colSheetName.Visible = True
        Me.colSheetName.VisibleIndex = 1
        '
        'colDocumentTypeName
        '
        Me.colDocumentTypeName.Caption = "نوع المستند"
        Me.colDocumentTypeName.FieldName = "DocumentTypeName"
        Me.colDocumentTypeName.Name = "colDocumentTypeName"
        Me.colDocumentTypeName.Visible = True
        Me.colDocumentTypeName.VisibleIndex = 2
        '
        'colDocumentTypeRank
        '
        Me.colDocumentTypeRank.FieldName = "DocumentTypeRank"
        Me.colDocumentTypeRank.Name = "colDocumentTypeRank"
        '
        'colNumberPrefix
        '
        Me.colNumberPrefix.FieldName = "NumberPrefix"
        Me.colNumberPrefix.Name = "colNumberPrefix"
        Me.colNumberPrefix.Visible = True
        Me.colNumberPrefix.VisibleIndex = 3
        '
        'colNextPreview
        '
        Me.colNextPreview.FieldName = "NextPreview"
        Me.colNextPreview.Name = "colNextPreview"
        Me.colNextPreview.Visible = True
        Me.colNextPreview.VisibleIndex = 4
        '
        'colBranchName
        '
        Me.colBranchName.Caption = "الفرع"
        Me.colBranchName.FieldName = "BranchName"
        Me.colBranchName.Name = "colBranchName"
        '
        'SheetSplit
        '
        Me.SheetSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetSplit.Name = "SheetSplit"
        Me.SheetSplit.Panel1.Controls.Add(Me.GridControl1)
        Me.SheetSplit.Panel2.Controls.Add(Me.XtraTabControlDetails)
        Me.SheetSplit.Panel2.Controls.Add(Me.NumberingGroup)
        Me.SheetSplit.Panel2.Controls.Add(Me.GroupControl1)
        Me.SheetSplit.Size = New System.Drawing.Size(1100, 560)
        Me.SheetSplit.SplitterPosition = 360
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Controls.Add(Me.LblDescription)
        Me.HeaderPanel.Controls.Add(Me.LblTitle)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Name = "HeaderPanel"
        '
        'LblTitle
        '
        Me.LblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Text = "الدفاتر المالية"
        '
        'LblDescription
        '
        Me.LblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblDescription.Name = "LblDescription"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.HeaderPanel)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(1100, 56)
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnOrderWorkflowSetup)
        Me.PanelControl1.Controls.Add(Me.BtnPrefixAll)
        Me.PanelControl1.Controls.Add(Me.BtnCopySheet)
        Me.PanelControl1.Controls.Add(Me.BtnMoveBooks)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1100, 45)
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(110, 41)
        Me.BtnSave.Text = "حفظ"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(110, 41)
        Me.BtnDelete.Text = "حذف (Delete)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.Text = "إنشاء"
        Me.BtnNew.Size = New System.Drawing.Size(110, 41)
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Size = New System.Drawing.Size(110, 41)
        Me.BtnPrint.Text = "طباعة"
        '
        'BtnMoveBooks
        '
        Me.BtnMoveBooks.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnMoveBooks.Name = "BtnMoveBooks"
        Me.BtnMoveBooks.Text = "نقل الدفاتر"
        Me.BtnMoveBooks.Size = New System.Drawing.Size(110, 41)
        '
        'BtnCopySheet
        '
        Me.BtnCopySheet.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnCopySheet.Name = "BtnCopySheet"
        Me.BtnCopySheet.Text = "نسخ الدفتر"
        Me.BtnCopySheet.Size = New System.Drawing.Size(110, 41)
        '
        'BtnPrefixAll
        '
        Me.BtnPrefixAll.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrefixAll.Name = "BtnPrefixAll"
        Me.BtnPrefixAll.Text = "بوادئ لكل الدفاتر"
        Me.BtnPrefixAll.Size = New System.Drawing.Size(110, 41)
        '
        'BtnOrderWorkflowSetup
        '
        Me.BtnOrderWorkflowSetup.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOrderWorkflowSetup.Name = "BtnOrderWorkflowSetup"
        Me.BtnOrderWorkflowSetup.Text = "تهيئة دورة الأوامر"
        Me.BtnOrderWorkflowSetup.Size = New System.Drawing.Size(110, 41)
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.TblNoName)
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.Visible = False
        '
        'Del
        '
        Me.Del.Name = "Del"
        '
        'SaveUser
        '
        Me.SaveUser.Name = "SaveUser"
        '
        'TblNoName
        '
        Me.TblNoName.Name = "TblNoName"
        '
        'SaveTime
        '
        Me.SaveTime.Name = "SaveTime"
        '
        'SaveDate
        '
        Me.SaveDate.Name = "SaveDate"
        '
        'SaveStatus
        '
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Name = "SaveStatus"
        '
        'FrmSheet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.Controls.Add(Me.SheetSplit)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.KeyPreview = True
        Me.Name = "FrmSheet"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Tag = "الدفاتر المالية"
        Me.Text = "الدفاتر المالية"
        Me.ResumeLayout(False)
    End Sub

End Class
