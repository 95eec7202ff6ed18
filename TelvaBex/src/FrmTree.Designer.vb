Partial Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTree))
        Me.RecordStatus = New TelvaBex.SilaSaveStatusBar()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnStorePrice = New TelvaBex.SilaStoreCommand(SilaStoreAction.AccountPrice, True) With {.Visible = False}
        Me.BtnExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMoveTreeHaraka = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.TreeLevel = New DevExpress.XtraEditors.TextEdit()
        Me.ShiftSettlementTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.TreeNumDoted = New DevExpress.XtraEditors.TextEdit()
        Me.TreeParentNum = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeParentLevel = New DevExpress.XtraEditors.TextEdit()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.TreeParentID = New DevExpress.XtraEditors.TextEdit()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenFixedAssetCard = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupShiftSettlement = New DevExpress.XtraEditors.GroupControl()
        Me.ShiftSettlementTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblShiftSettlementTreeName = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeIdType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeIdNumber = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeLocation = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeNat = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.MelsavelFirstMa = New DevExpress.XtraEditors.TextEdit()
        Me.MelsavelFirstDa = New DevExpress.XtraEditors.TextEdit()
        Me.LabelMa = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeAddress = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeDetails = New DevExpress.XtraEditors.MemoEdit()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.ChShowInAllTreeCost = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl36 = New DevExpress.XtraEditors.LabelControl()
        Me.IsMa = New DevExpress.XtraEditors.ToggleSwitch()
        Me.IsDa = New DevExpress.XtraEditors.ToggleSwitch()
        Me.BtnAddTreeCost = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl35 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.ShowAllTree = New DevExpress.XtraEditors.CheckEdit()
        Me.ShowSubLedgerParties = New DevExpress.XtraEditors.CheckEdit()
        Me.colSubLedgerBadge = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TreeCurrID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.HideTree = New DevExpress.XtraEditors.ToggleSwitch()
        Me.TreeCurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ContCode = New DevExpress.XtraEditors.SearchLookUpEdit()
        Me.SearchLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MobileNo = New DevExpress.XtraEditors.TextEdit()
        Me.lbl_mobile = New DevExpress.XtraEditors.LabelControl()
        Me.TreeNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblAccountClass = New DevExpress.XtraEditors.LabelControl()
        Me.AccountClassPicker = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.LblAccountClassState = New DevExpress.XtraEditors.LabelControl()
        Me.AccountClass = New DevExpress.XtraEditors.TextEdit()
        Me.AccountClassManual = New DevExpress.XtraEditors.CheckEdit()
        Me.XtraTabPageEmp = New DevExpress.XtraTab.XtraTabPage()
        Me.EmpNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl34 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpPayrollGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblEmpPayrollGroup = New DevExpress.XtraEditors.LabelControl()
        Me.EmpPayrollActive = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LblEmpPayrollActive = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl32 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpBioID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl30 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpBank = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EmpBankNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpNickName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EmpDepart = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EmpHouresPlusMoratab = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpHouresMoratab = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpHoures = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpMoratab = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.EmpDateStart = New DevExpress.XtraEditors.DateEdit()
        Me.EmpIdNo = New DevExpress.XtraEditors.TextEdit()
        Me.XtraTabPage_Service = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl31 = New DevExpress.XtraEditors.LabelControl()
        Me.CarEngine = New DevExpress.XtraEditors.TextEdit()
        Me.CarMoreInfo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl33 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.CarCountry = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.CarName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CarColor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl28 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl29 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.CarIDNo = New DevExpress.XtraEditors.TextEdit()
        Me.CarYearMade = New DevExpress.XtraEditors.DateEdit()
        Me.CarMeter = New DevExpress.XtraEditors.TextEdit()
        Me.ItemGearBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.BtnClearTreeFocusedRow = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRenumberTreeChildren = New DevExpress.XtraEditors.SimpleButton()
        Me.TreeNum = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblTreeParentNum = New DevExpress.XtraEditors.LabelControl()
        Me.TreeParentName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeList1 = New DevExpress.XtraTreeList.TreeList()
        Me.colTreeID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeParentID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeNum = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeNumDoted = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeType = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeGroup = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeLevel = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colMobileNo = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeNote = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeMelsavel = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colFirstTreeMelsavel = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeCostID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeCostName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeCity = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeAddress = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colSaveDate = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colEmpDepart = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarAddParentTree = New DevExpress.XtraBars.BarButtonItem()
        Me.BarAddTree = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.BarExpand = New DevExpress.XtraBars.BarButtonItem()
        Me.BarClose = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarChoseColumns = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        CType(Me.TreeLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShiftSettlementTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeNumDoted.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeParentNum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeParentLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeParentID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.GroupShiftSettlement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupShiftSettlement.SuspendLayout()
        CType(Me.ShiftSettlementTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeIdType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeIdNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeLocation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeNat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.MelsavelFirstMa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MelsavelFirstDa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeAddress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage1.SuspendLayout()
        CType(Me.ChShowInAllTreeCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IsMa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IsDa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowAllTree.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowSubLedgerParties.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCurrID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HideTree.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCurrName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MobileNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountClassPicker.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountClass.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountClassManual.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPageEmp.SuspendLayout()
        CType(Me.EmpNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpPayrollGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpPayrollActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpBioID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpBank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpBankNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpNickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpDepart.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpHouresPlusMoratab.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpHouresMoratab.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpHoures.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpMoratab.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpDateStart.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpDateStart.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmpIdNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage_Service.SuspendLayout()
        CType(Me.CarEngine.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarMoreInfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarCountry.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarIDNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarYearMade.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarYearMade.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarMeter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGearBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        CType(Me.TreeNum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeParentName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RecordStatus
        '
        Me.RecordStatus.Name = "RecordStatus"
        Me.RecordStatus.Dock = DockStyle.Bottom
        Me.RecordStatus.Height = 28
        Me.RecordStatus.RecordIdControlName = "TreeID"
        Me.RecordStatus.RecordNumberControlName = "TreeNum"
        Me.RecordStatus.RecordTitleControlName = "TreeName"
        Me.RecordStatus.TrackedInputControlNames = "TreeNum;TreeType;TreeParentID;TreeID;ShiftSettlementTreeID;SaveUser;SaveTime;SaveDate;" &
            "TreeNumDoted;TreeLevel;TreeNote;ContCode;MobileNo;HideTree;TreeAddress;TreeDetails;MelsavelFirstMa;MelsavelFirstDa;TreeCurrID;TreeLocation;TreeCity;TreeNat;TreeIdType;TreeIdNumber;CarEngine;CarMoreInfo;CarCountry;CarColor;CarIDNo;CarYearMade;CarMeter;CarName;TreeGroup;EmpMoratab;EmpHouresPlusMoratab;EmpHouresMoratab;EmpHoures;EmpBank;EmpBankNo;EmpNickName;EmpDepart;EmpBioID;EmpDateStart;EmpNote;EmpPayrollGroup;EmpPayrollActive;EmpIdNo;TreeCostID;IsMa;IsDa;ChShowInAllTreeCost"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.ClassificationEditor)
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.BtnStorePrice)
        Me.PanelControl1.Controls.Add(Me.BtnExcel)
        Me.PanelControl1.Controls.Add(Me.BtnMoveTreeHaraka)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnOpenFixedAssetCard)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 599)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(992, 45)
        Me.PanelControl1.TabIndex = 0
        '
        'ClassificationEditor
        '
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        Me.ClassificationEditor.TabIndex = 20
        '
        'BtnArsheef
        '
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(633, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 90
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        '
        'BtnExcel
        '
        Me.BtnExcel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnExcel.ImageOptions.SvgImage = CType(resources.GetObject("BtnExcel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnExcel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnExcel.Location = New System.Drawing.Point(684, 2)
        Me.BtnExcel.Name = "BtnExcel"
        Me.BtnExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExcel.Size = New System.Drawing.Size(51, 41)
        Me.BtnExcel.TabIndex = 89
        Me.BtnExcel.TabStop = False
        Me.BtnExcel.ToolTip = "جلب البيانات من ملف (Excel)"
        '
        'BtnMoveTreeHaraka
        '
        Me.BtnMoveTreeHaraka.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnMoveTreeHaraka.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnMoveTreeHaraka.ImageOptions.SvgImage = CType(resources.GetObject("BtnMoveTreeHaraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnMoveTreeHaraka.Location = New System.Drawing.Point(735, 2)
        Me.BtnMoveTreeHaraka.Name = "BtnMoveTreeHaraka"
        Me.BtnMoveTreeHaraka.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnMoveTreeHaraka.Size = New System.Drawing.Size(51, 41)
        Me.BtnMoveTreeHaraka.TabIndex = 5
        Me.BtnMoveTreeHaraka.TabStop = False
        Me.BtnMoveTreeHaraka.ToolTip = "نقل حركة حساب"
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.TreeLevel)
        Me.GroupInVisibleField.Controls.Add(Me.ShiftSettlementTreeID)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.TreeNumDoted)
        Me.GroupInVisibleField.Controls.Add(Me.TreeParentNum)
        Me.GroupInVisibleField.Controls.Add(Me.TreeID)
        Me.GroupInVisibleField.Controls.Add(Me.TreeParentLevel)
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Controls.Add(Me.TreeParentID)
        Me.GroupInVisibleField.Controls.Add(Me.AccountClass)
        Me.GroupInVisibleField.Controls.Add(Me.AccountClassManual)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(53, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(237, 41)
        Me.GroupInVisibleField.TabIndex = 4
        Me.GroupInVisibleField.Visible = False
        '
        'TreeLevel
        '
        Me.TreeLevel.EnterMoveNextControl = True
        Me.TreeLevel.Location = New System.Drawing.Point(385, 5)
        Me.TreeLevel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeLevel.Name = "TreeLevel"
        Me.TreeLevel.Properties.ReadOnly = True
        Me.TreeLevel.Size = New System.Drawing.Size(36, 22)
        Me.TreeLevel.TabIndex = 0
        Me.TreeLevel.TabStop = False
        Me.TreeLevel.Tag = ""
        Me.TreeLevel.ToolTip = "TreeLevel"
        '
        'ShiftSettlementTreeID
        '
        Me.ShiftSettlementTreeID.EnterMoveNextControl = True
        Me.ShiftSettlementTreeID.Location = New System.Drawing.Point(431, 5)
        Me.ShiftSettlementTreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShiftSettlementTreeID.Name = "ShiftSettlementTreeID"
        Me.ShiftSettlementTreeID.Properties.ReadOnly = True
        Me.ShiftSettlementTreeID.Size = New System.Drawing.Size(36, 22)
        Me.ShiftSettlementTreeID.TabIndex = 9
        Me.ShiftSettlementTreeID.TabStop = False
        Me.ShiftSettlementTreeID.Tag = "CLEAR"
        Me.ShiftSettlementTreeID.ToolTip = "ShiftSettlementTreeID"
        '
        'SaveUser
        '
        Me.SaveUser.Location = New System.Drawing.Point(31, 13)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 8
        Me.SaveUser.Text = "SaveUser"
        '
        'TreeNumDoted
        '
        Me.TreeNumDoted.EnterMoveNextControl = True
        Me.TreeNumDoted.Location = New System.Drawing.Point(312, 5)
        Me.TreeNumDoted.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeNumDoted.Name = "TreeNumDoted"
        Me.TreeNumDoted.Properties.ReadOnly = True
        Me.TreeNumDoted.Size = New System.Drawing.Size(36, 22)
        Me.TreeNumDoted.TabIndex = 2
        Me.TreeNumDoted.TabStop = False
        Me.TreeNumDoted.Tag = ""
        Me.TreeNumDoted.ToolTip = "TreeNumDoted"
        '
        'TreeParentNum
        '
        Me.TreeParentNum.EnterMoveNextControl = True
        Me.TreeParentNum.Location = New System.Drawing.Point(192, 5)
        Me.TreeParentNum.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeParentNum.Name = "TreeParentNum"
        Me.TreeParentNum.Properties.ReadOnly = True
        Me.TreeParentNum.Size = New System.Drawing.Size(36, 22)
        Me.TreeParentNum.TabIndex = 5
        Me.TreeParentNum.TabStop = False
        Me.TreeParentNum.Tag = "CLEAR"
        Me.TreeParentNum.ToolTip = "TreeParentNum"
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(348, 5)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(36, 22)
        Me.TreeID.TabIndex = 1
        Me.TreeID.TabStop = False
        Me.TreeID.Tag = ""
        Me.TreeID.ToolTip = "TreeID"
        '
        'TreeParentLevel
        '
        Me.TreeParentLevel.EnterMoveNextControl = True
        Me.TreeParentLevel.Location = New System.Drawing.Point(265, 5)
        Me.TreeParentLevel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeParentLevel.Name = "TreeParentLevel"
        Me.TreeParentLevel.Properties.ReadOnly = True
        Me.TreeParentLevel.Size = New System.Drawing.Size(36, 22)
        Me.TreeParentLevel.TabIndex = 3
        Me.TreeParentLevel.TabStop = False
        Me.TreeParentLevel.Tag = "CLEAR"
        Me.TreeParentLevel.ToolTip = "ParentTreeLevel"
        '
        'SaveTime
        '
        Me.SaveTime.Location = New System.Drawing.Point(134, 13)
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Size = New System.Drawing.Size(46, 13)
        Me.SaveTime.TabIndex = 6
        Me.SaveTime.Text = "SaveTime"
        '
        'SaveDate
        '
        Me.SaveDate.Location = New System.Drawing.Point(82, 13)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 7
        Me.SaveDate.Text = "SaveDate"
        '
        'TreeParentID
        '
        Me.TreeParentID.EnterMoveNextControl = True
        Me.TreeParentID.Location = New System.Drawing.Point(228, 5)
        Me.TreeParentID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeParentID.Name = "TreeParentID"
        Me.TreeParentID.Properties.ReadOnly = True
        Me.TreeParentID.Size = New System.Drawing.Size(36, 22)
        Me.TreeParentID.TabIndex = 4
        Me.TreeParentID.TabStop = False
        Me.TreeParentID.Tag = "CLEAR"
        Me.TreeParentID.ToolTip = "TreeParentID"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(786, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnOpenFixedAssetCard
        '
        Me.BtnOpenFixedAssetCard.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnOpenFixedAssetCard.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnOpenFixedAssetCard.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpenFixedAssetCard.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOpenFixedAssetCard.Location = New System.Drawing.Point(2, 2)
        Me.BtnOpenFixedAssetCard.Name = "BtnOpenFixedAssetCard"
        Me.BtnOpenFixedAssetCard.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenFixedAssetCard.Size = New System.Drawing.Size(51, 41)
        Me.BtnOpenFixedAssetCard.TabIndex = 91
        Me.BtnOpenFixedAssetCard.TabStop = False
        Me.BtnOpenFixedAssetCard.ToolTip = "فتح بطاقة أصل ثابت"
        Me.BtnOpenFixedAssetCard.Visible = False
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(837, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(888, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(939, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.XtraTabControl1)
        Me.GroupControl1.Controls.Add(Me.SidePanel1)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(992, 247)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الحسـاب"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(2, 51)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage2
        Me.XtraTabControl1.Size = New System.Drawing.Size(988, 194)
        Me.XtraTabControl1.TabIndex = 16
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2, Me.XtraTabPageEmp, Me.XtraTabPage_Service})
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.GroupShiftSettlement)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl14)
        Me.XtraTabPage2.Controls.Add(Me.TreeIdType)
        Me.XtraTabPage2.Controls.Add(Me.TreeIdNumber)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl13)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl12)
        Me.XtraTabPage2.Controls.Add(Me.TreeLocation)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl11)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl10)
        Me.XtraTabPage2.Controls.Add(Me.TreeCity)
        Me.XtraTabPage2.Controls.Add(Me.TreeNat)
        Me.XtraTabPage2.Controls.Add(Me.GroupControl2)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl5)
        Me.XtraTabPage2.Controls.Add(Me.TreeAddress)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl2)
        Me.XtraTabPage2.Controls.Add(Me.TreeDetails)
        Me.XtraTabPage2.ImageOptions.SvgImage = LoadSvg(resources, "TabExtraDataSvg")
        Me.XtraTabPage2.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(986, 140)
        Me.XtraTabPage2.Text = "بيانات الحسـاب الإضافية"
        '
        'GroupShiftSettlement
        '
        Me.GroupShiftSettlement.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Me.GroupShiftSettlement.Controls.Add(Me.ShiftSettlementTreeName)
        Me.GroupShiftSettlement.Controls.Add(Me.LblShiftSettlementTreeName)
        Me.GroupShiftSettlement.Location = New System.Drawing.Point(285, 76)
        Me.GroupShiftSettlement.Name = "GroupShiftSettlement"
        Me.GroupShiftSettlement.ShowCaption = False
        Me.GroupShiftSettlement.Size = New System.Drawing.Size(704, 64)
        Me.GroupShiftSettlement.TabIndex = 41
        Me.GroupShiftSettlement.Text = "بيانات تسوية الورديات"
        Me.GroupShiftSettlement.Visible = False
        '
        'ShiftSettlementTreeName
        '
        Me.ShiftSettlementTreeName.EnterMoveNextControl = True
        Me.ShiftSettlementTreeName.Location = New System.Drawing.Point(233, 4)
        Me.ShiftSettlementTreeName.Name = "ShiftSettlementTreeName"
        Me.ShiftSettlementTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.ShiftSettlementTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShiftSettlementTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShiftSettlementTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.ShiftSettlementTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ShiftSettlementTreeName.Size = New System.Drawing.Size(390, 22)
        Me.ShiftSettlementTreeName.TabIndex = 0
        Me.ShiftSettlementTreeName.Tag = "CLEAR"
        Me.ShiftSettlementTreeName.ToolTip = "حساب التسوية الافتراضي عند إقفال الوردية"
        '
        'LblShiftSettlementTreeName
        '
        Me.LblShiftSettlementTreeName.Appearance.Options.UseTextOptions = True
        Me.LblShiftSettlementTreeName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblShiftSettlementTreeName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblShiftSettlementTreeName.Location = New System.Drawing.Point(625, 7)
        Me.LblShiftSettlementTreeName.Name = "LblShiftSettlementTreeName"
        Me.LblShiftSettlementTreeName.Size = New System.Drawing.Size(74, 13)
        Me.LblShiftSettlementTreeName.TabIndex = 1
        Me.LblShiftSettlementTreeName.Text = "حساب التسوية :"
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(914, 117)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl14.TabIndex = 184
        Me.LabelControl14.Text = "نوع الهوية :"
        '
        'TreeIdType
        '
        Me.TreeIdType.Location = New System.Drawing.Point(791, 112)
        Me.TreeIdType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeIdType.Name = "TreeIdType"
        Me.TreeIdType.Properties.Appearance.Options.UseFont = True
        Me.TreeIdType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeIdType.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeIdType.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeIdType.Size = New System.Drawing.Size(117, 22)
        Me.TreeIdType.TabIndex = 185
        Me.TreeIdType.Tag = "نوع الهوية"
        Me.TreeIdType.ToolTip = " "
        '
        'TreeIdNumber
        '
        Me.TreeIdNumber.EnterMoveNextControl = True
        Me.TreeIdNumber.Location = New System.Drawing.Point(290, 112)
        Me.TreeIdNumber.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeIdNumber.Name = "TreeIdNumber"
        Me.TreeIdNumber.Properties.Appearance.Options.UseFont = True
        Me.TreeIdNumber.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeIdNumber.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeIdNumber.Size = New System.Drawing.Size(434, 22)
        Me.TreeIdNumber.TabIndex = 183
        Me.TreeIdNumber.Tag = "رقم الهوية"
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(730, 117)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl13.TabIndex = 182
        Me.LabelControl13.Text = "رقم الهوية :"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(513, 87)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl12.TabIndex = 180
        Me.LabelControl12.Text = "مكان الإقامة :"
        '
        'TreeLocation
        '
        Me.TreeLocation.Location = New System.Drawing.Point(290, 82)
        Me.TreeLocation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeLocation.Name = "TreeLocation"
        Me.TreeLocation.Properties.Appearance.Options.UseFont = True
        Me.TreeLocation.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeLocation.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeLocation.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeLocation.Size = New System.Drawing.Size(217, 22)
        Me.TreeLocation.TabIndex = 181
        Me.TreeLocation.Tag = "مكان الإقامة"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(730, 87)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl11.TabIndex = 176
        Me.LabelControl11.Text = "المدينة :"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(914, 87)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl10.TabIndex = 177
        Me.LabelControl10.Text = "الجنسية :"
        '
        'TreeCity
        '
        Me.TreeCity.Location = New System.Drawing.Point(581, 82)
        Me.TreeCity.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCity.Name = "TreeCity"
        Me.TreeCity.Properties.Appearance.Options.UseFont = True
        Me.TreeCity.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeCity.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeCity.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeCity.Size = New System.Drawing.Size(143, 22)
        Me.TreeCity.TabIndex = 178
        Me.TreeCity.Tag = "المدينة"
        '
        'TreeNat
        '
        Me.TreeNat.Location = New System.Drawing.Point(791, 82)
        Me.TreeNat.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeNat.Name = "TreeNat"
        Me.TreeNat.Properties.Appearance.Options.UseFont = True
        Me.TreeNat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeNat.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeNat.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeNat.Size = New System.Drawing.Size(117, 22)
        Me.TreeNat.TabIndex = 179
        Me.TreeNat.Tag = "الجنسية"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.MelsavelFirstMa)
        Me.GroupControl2.Controls.Add(Me.MelsavelFirstDa)
        Me.GroupControl2.Controls.Add(Me.LabelMa)
        Me.GroupControl2.Controls.Add(Me.LabelControl6)
        Me.GroupControl2.Location = New System.Drawing.Point(4, 80)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(280, 54)
        Me.GroupControl2.TabIndex = 172
        Me.GroupControl2.Text = "رصيد أول المدة"
        '
        'MelsavelFirstMa
        '
        Me.MelsavelFirstMa.EnterMoveNextControl = True
        Me.MelsavelFirstMa.Location = New System.Drawing.Point(142, 24)
        Me.MelsavelFirstMa.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.MelsavelFirstMa.Name = "MelsavelFirstMa"
        Me.MelsavelFirstMa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MelsavelFirstMa.Properties.Appearance.Options.UseFont = True
        Me.MelsavelFirstMa.Properties.Appearance.Options.UseTextOptions = True
        Me.MelsavelFirstMa.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MelsavelFirstMa.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MelsavelFirstMa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MelsavelFirstMa.Size = New System.Drawing.Size(89, 24)
        Me.MelsavelFirstMa.TabIndex = 169
        Me.MelsavelFirstMa.Tag = "SkipDirtyEvent"
        Me.MelsavelFirstMa.ToolTip = "رصيد أول المدة مدين/ عليه"
        '
        'MelsavelFirstDa
        '
        Me.MelsavelFirstDa.EnterMoveNextControl = True
        Me.MelsavelFirstDa.Location = New System.Drawing.Point(5, 24)
        Me.MelsavelFirstDa.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.MelsavelFirstDa.Name = "MelsavelFirstDa"
        Me.MelsavelFirstDa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MelsavelFirstDa.Properties.Appearance.Options.UseFont = True
        Me.MelsavelFirstDa.Properties.Appearance.Options.UseTextOptions = True
        Me.MelsavelFirstDa.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MelsavelFirstDa.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MelsavelFirstDa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MelsavelFirstDa.Size = New System.Drawing.Size(90, 24)
        Me.MelsavelFirstDa.TabIndex = 170
        Me.MelsavelFirstDa.Tag = "SkipDirtyEvent"
        Me.MelsavelFirstDa.ToolTip = "رصيد أول المدة دائن/ لـه"
        '
        'LabelMa
        '
        Me.LabelMa.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelMa.Appearance.Options.UseFont = True
        Me.LabelMa.Location = New System.Drawing.Point(237, 29)
        Me.LabelMa.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelMa.Name = "LabelMa"
        Me.LabelMa.Size = New System.Drawing.Size(35, 15)
        Me.LabelMa.TabIndex = 168
        Me.LabelMa.Text = "مديــن :"
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(98, 29)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(31, 15)
        Me.LabelControl6.TabIndex = 171
        Me.LabelControl6.Text = "دائــن :"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(910, 32)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl5.TabIndex = 13
        Me.LabelControl5.Text = "بيانات إضافية :"
        '
        'TreeAddress
        '
        Me.TreeAddress.EnterMoveNextControl = True
        Me.TreeAddress.Location = New System.Drawing.Point(4, 2)
        Me.TreeAddress.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeAddress.Name = "TreeAddress"
        Me.TreeAddress.Properties.Appearance.Options.UseFont = True
        Me.TreeAddress.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeAddress.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeAddress.Size = New System.Drawing.Size(904, 22)
        Me.TreeAddress.TabIndex = 12
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(910, 7)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl2.TabIndex = 11
        Me.LabelControl2.Text = "العنوان :"
        '
        'TreeDetails
        '
        Me.TreeDetails.Location = New System.Drawing.Point(4, 28)
        Me.TreeDetails.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeDetails.Name = "TreeDetails"
        Me.TreeDetails.Properties.Appearance.Options.UseFont = True
        Me.TreeDetails.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeDetails.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeDetails.Size = New System.Drawing.Size(904, 46)
        Me.TreeDetails.TabIndex = 14
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.ChShowInAllTreeCost)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl36)
        Me.XtraTabPage1.Controls.Add(Me.IsMa)
        Me.XtraTabPage1.Controls.Add(Me.IsDa)
        Me.XtraTabPage1.Controls.Add(Me.BtnAddTreeCost)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl35)
        Me.XtraTabPage1.Controls.Add(Me.TreeCostID)
        Me.XtraTabPage1.Controls.Add(Me.ShowAllTree)
        Me.XtraTabPage1.Controls.Add(Me.ShowSubLedgerParties)
        Me.XtraTabPage1.Controls.Add(Me.TreeGroup)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl15)
        Me.XtraTabPage1.Controls.Add(Me.GridControl1)
        Me.XtraTabPage1.Controls.Add(Me.TreeCurrID)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl3)
        Me.XtraTabPage1.Controls.Add(Me.HideTree)
        Me.XtraTabPage1.Controls.Add(Me.TreeCurrName)
        Me.XtraTabPage1.Controls.Add(Me.ContCode)
        Me.XtraTabPage1.Controls.Add(Me.MobileNo)
        Me.XtraTabPage1.Controls.Add(Me.lbl_mobile)
        Me.XtraTabPage1.Controls.Add(Me.TreeNote)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl4)
        Me.XtraTabPage1.Controls.Add(Me.TreeCostName)
        Me.XtraTabPage1.Controls.Add(Me.LblAccountClass)
        Me.XtraTabPage1.Controls.Add(Me.AccountClassPicker)
        Me.XtraTabPage1.Controls.Add(Me.LblAccountClassState)
        Me.XtraTabPage1.ImageOptions.SvgImage = LoadSvg(resources, "TabBasicDataSvg")
        Me.XtraTabPage1.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(986, 168)
        Me.XtraTabPage1.Text = "بيانات الحسـاب الأساسية"
        '
        'ChShowInAllTreeCost
        '
        Me.ChShowInAllTreeCost.Location = New System.Drawing.Point(661, 36)
        Me.ChShowInAllTreeCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ChShowInAllTreeCost.Name = "ChShowInAllTreeCost"
        Me.ChShowInAllTreeCost.Properties.AutoWidth = True
        Me.ChShowInAllTreeCost.Properties.Caption = ""
        Me.ChShowInAllTreeCost.Size = New System.Drawing.Size(20, 20)
        Me.ChShowInAllTreeCost.TabIndex = 38
        Me.ChShowInAllTreeCost.TabStop = False
        Me.ChShowInAllTreeCost.ToolTip = "عرض الحساب في جميع مراكز التكلفة"
        '
        'LabelControl36
        '
        Me.LabelControl36.Location = New System.Drawing.Point(198, 103)
        Me.LabelControl36.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl36.Name = "LabelControl36"
        Me.LabelControl36.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl36.TabIndex = 37
        Me.LabelControl36.Text = "طبيعة الحساب :"
        '
        'IsMa
        '
        Me.IsMa.Location = New System.Drawing.Point(105, 97)
        Me.IsMa.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.IsMa.Name = "IsMa"
        Me.IsMa.Properties.AutoWidth = True
        Me.IsMa.Properties.OffText = "مدين"
        Me.IsMa.Properties.OnText = "مدين"
        Me.IsMa.Size = New System.Drawing.Size(80, 24)
        Me.IsMa.TabIndex = 35
        Me.IsMa.TabStop = False
        '
        'IsDa
        '
        Me.IsDa.Location = New System.Drawing.Point(14, 97)
        Me.IsDa.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.IsDa.Name = "IsDa"
        Me.IsDa.Properties.AutoWidth = True
        Me.IsDa.Properties.OffText = "دائن"
        Me.IsDa.Properties.OnText = "دائن"
        Me.IsDa.Size = New System.Drawing.Size(77, 24)
        Me.IsDa.TabIndex = 36
        Me.IsDa.TabStop = False
        '
        'BtnAddTreeCost
        '
        Me.BtnAddTreeCost.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddTreeCost.Appearance.Options.UseFont = True
        Me.BtnAddTreeCost.ImageOptions.Image = CType(resources.GetObject("BtnAddTreeCost.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAddTreeCost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnAddTreeCost.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddTreeCost.Location = New System.Drawing.Point(686, 35)
        Me.BtnAddTreeCost.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddTreeCost.Name = "BtnAddTreeCost"
        Me.BtnAddTreeCost.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddTreeCost.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddTreeCost.Size = New System.Drawing.Size(22, 22)
        Me.BtnAddTreeCost.TabIndex = 34
        Me.BtnAddTreeCost.TabStop = False
        Me.BtnAddTreeCost.ToolTip = "إضافة مركز تكلفة"
        '
        'LabelControl35
        '
        Me.LabelControl35.Location = New System.Drawing.Point(908, 40)
        Me.LabelControl35.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl35.Name = "LabelControl35"
        Me.LabelControl35.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl35.TabIndex = 15
        Me.LabelControl35.Text = "مركز التكلفة :"
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(890, 35)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 16
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'ShowAllTree
        '
        Me.ShowAllTree.Location = New System.Drawing.Point(908, 95)
        Me.ShowAllTree.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShowAllTree.Name = "ShowAllTree"
        Me.ShowAllTree.Properties.AutoWidth = True
        Me.ShowAllTree.Properties.Caption = "عرض الكـل"
        Me.ShowAllTree.Size = New System.Drawing.Size(74, 20)
        Me.ShowAllTree.TabIndex = 22
        Me.ShowAllTree.TabStop = False
        Me.ShowAllTree.Tag = "CLEAR"
        Me.ShowAllTree.Visible = False
        '
        'ShowSubLedgerParties
        '
        Me.ShowSubLedgerParties.Location = New System.Drawing.Point(902, 95)
        Me.ShowSubLedgerParties.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShowSubLedgerParties.Name = "ShowSubLedgerParties"
        Me.ShowSubLedgerParties.Properties.AutoWidth = True
        Me.ShowSubLedgerParties.Properties.Caption = "عرض التحليلية"
        Me.ShowSubLedgerParties.Size = New System.Drawing.Size(80, 20)
        Me.ShowSubLedgerParties.TabIndex = 23
        Me.ShowSubLedgerParties.TabStop = False
        Me.ShowSubLedgerParties.ToolTip = "إظهار الحسابات التحليلية للأستاذ المساعد (العملاء والموردين...) تحت الحسابات الإج" &
    "مالية في شجرة الدليل"
        Me.ShowSubLedgerParties.Visible = False
        '
        'colSubLedgerBadge
        '
        Me.colSubLedgerBadge.AppearanceCell.Options.UseTextOptions = True
        Me.colSubLedgerBadge.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSubLedgerBadge.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSubLedgerBadge.AppearanceHeader.Options.UseTextOptions = True
        Me.colSubLedgerBadge.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSubLedgerBadge.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSubLedgerBadge.Caption = "الأستاذ المساعد"
        Me.colSubLedgerBadge.FieldName = "SubLedgerBadge"
        Me.colSubLedgerBadge.MinWidth = 150
        Me.colSubLedgerBadge.Name = "colSubLedgerBadge"
        Me.colSubLedgerBadge.OptionsColumn.AllowFocus = False
        Me.colSubLedgerBadge.OptionsColumn.ReadOnly = True
        Me.colSubLedgerBadge.OptionsColumn.ShowInCustomizationForm = False
        Me.colSubLedgerBadge.Width = 170
        '
        'TreeGroup
        '
        Me.TreeGroup.EnterMoveNextControl = True
        Me.TreeGroup.Location = New System.Drawing.Point(290, 35)
        Me.TreeGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeGroup.Name = "TreeGroup"
        Me.TreeGroup.Properties.Appearance.Options.UseFont = True
        Me.TreeGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeGroup.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeGroup.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreeGroup.Size = New System.Drawing.Size(219, 22)
        Me.TreeGroup.TabIndex = 20
        Me.TreeGroup.Tag = "المجموعة"
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(515, 40)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(49, 13)
        Me.LabelControl15.TabIndex = 19
        Me.LabelControl15.Text = "المجموعة :"
        '
        'GridControl1
        '
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(4, 3)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(280, 90)
        Me.GridControl1.TabIndex = 14
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCurrName, Me.colCurrMelsavel})
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colCurrName
        '
        Me.colCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.Caption = "الـعـمـلـة"
        Me.colCurrName.FieldName = "CurrName"
        Me.colCurrName.MinWidth = 16
        Me.colCurrName.Name = "colCurrName"
        Me.colCurrName.OptionsColumn.AllowEdit = False
        Me.colCurrName.OptionsColumn.AllowFocus = False
        Me.colCurrName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrName.OptionsColumn.AllowMove = False
        Me.colCurrName.OptionsColumn.AllowShowHide = False
        Me.colCurrName.OptionsColumn.ReadOnly = True
        Me.colCurrName.Visible = True
        Me.colCurrName.VisibleIndex = 0
        Me.colCurrName.Width = 64
        '
        'colCurrMelsavel
        '
        Me.colCurrMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrMelsavel.Caption = "رصيد فرع العمل"
        Me.colCurrMelsavel.DisplayFormat.FormatString = "n3"
        Me.colCurrMelsavel.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colCurrMelsavel.FieldName = "CurrMelsavel"
        Me.colCurrMelsavel.MinWidth = 16
        Me.colCurrMelsavel.Name = "colCurrMelsavel"
        Me.colCurrMelsavel.OptionsColumn.AllowEdit = False
        Me.colCurrMelsavel.OptionsColumn.AllowFocus = False
        Me.colCurrMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrMelsavel.OptionsColumn.AllowMove = False
        Me.colCurrMelsavel.OptionsColumn.AllowShowHide = False
        Me.colCurrMelsavel.OptionsColumn.ReadOnly = True
        Me.colCurrMelsavel.Visible = True
        Me.colCurrMelsavel.VisibleIndex = 1
        Me.colCurrMelsavel.Width = 109
        '
        'TreeCurrID
        '
        Me.TreeCurrID.EnterMoveNextControl = True
        Me.TreeCurrID.Location = New System.Drawing.Point(496, 9)
        Me.TreeCurrID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCurrID.Name = "TreeCurrID"
        Me.TreeCurrID.Properties.ReadOnly = True
        Me.TreeCurrID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCurrID.TabIndex = 12
        Me.TreeCurrID.TabStop = False
        Me.TreeCurrID.ToolTip = "رقم العملية"
        Me.TreeCurrID.Visible = False
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(591, 12)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl3.TabIndex = 10
        Me.LabelControl3.Text = "مفتاح الدولة :"
        '
        'HideTree
        '
        Me.HideTree.EnterMoveNextControl = True
        Me.HideTree.Location = New System.Drawing.Point(572, 34)
        Me.HideTree.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.HideTree.Name = "HideTree"
        Me.HideTree.Properties.AutoWidth = True
        Me.HideTree.Properties.OffText = "إخـفـاء"
        Me.HideTree.Properties.OnText = "إخـفـاء"
        Me.HideTree.Size = New System.Drawing.Size(84, 24)
        Me.HideTree.TabIndex = 18
        '
        'TreeCurrName
        '
        Me.TreeCurrName.EditValue = "الدينار"
        Me.TreeCurrName.EnterMoveNextControl = True
        Me.TreeCurrName.Location = New System.Drawing.Point(290, 8)
        Me.TreeCurrName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCurrName.Name = "TreeCurrName"
        Me.TreeCurrName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCurrName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeCurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeCurrName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCurrName.Size = New System.Drawing.Size(219, 22)
        Me.TreeCurrName.TabIndex = 13
        Me.TreeCurrName.Tag = "*"
        '
        'ContCode
        '
        Me.ContCode.EnterMoveNextControl = True
        Me.ContCode.Location = New System.Drawing.Point(513, 7)
        Me.ContCode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ContCode.Name = "ContCode"
        Me.ContCode.Properties.AllowFocused = False
        Me.ContCode.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.ContCode.Properties.Appearance.Options.UseBackColor = True
        Me.ContCode.Properties.AutoHeight = False
        Me.ContCode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ContCode.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Me.ContCode.Properties.NullText = ""
        Me.ContCode.Properties.PopupFormSize = New System.Drawing.Size(343, 487)
        Me.ContCode.Properties.PopupView = Me.SearchLookUpEdit1View
        Me.ContCode.Properties.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1})
        Me.ContCode.Properties.ShowFooter = False
        Me.ContCode.Size = New System.Drawing.Size(71, 22)
        Me.ContCode.TabIndex = 11
        '
        'SearchLookUpEdit1View
        '
        Me.SearchLookUpEdit1View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn5, Me.GridColumn6})
        Me.SearchLookUpEdit1View.DetailHeight = 284
        Me.SearchLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.SearchLookUpEdit1View.Name = "SearchLookUpEdit1View"
        Me.SearchLookUpEdit1View.OptionsEditForm.PopupEditFormWidth = 686
        Me.SearchLookUpEdit1View.OptionsFind.AlwaysVisible = True
        Me.SearchLookUpEdit1View.OptionsMenu.EnableColumnMenu = False
        Me.SearchLookUpEdit1View.OptionsMenu.EnableFooterMenu = False
        Me.SearchLookUpEdit1View.OptionsMenu.EnableGroupPanelMenu = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowAddNewSummaryItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.SearchLookUpEdit1View.OptionsMenu.ShowAutoFilterRowItem = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowConditionalFormattingItem = True
        Me.SearchLookUpEdit1View.OptionsMenu.ShowDateTimeGroupIntervalItems = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowGroupSortSummaryItems = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowSplitItem = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.SearchLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.SearchLookUpEdit1View.OptionsView.ShowColumnHeaders = False
        Me.SearchLookUpEdit1View.OptionsView.ShowGroupPanel = False
        Me.SearchLookUpEdit1View.OptionsView.ShowIndicator = False
        '
        'GridColumn5
        '
        Me.GridColumn5.AppearanceCell.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn5.AppearanceCell.Options.UseFont = True
        Me.GridColumn5.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn5.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn5.AppearanceCell.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn5.AppearanceCell.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn5.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn5.AppearanceHeader.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn5.AppearanceHeader.Options.UseFont = True
        Me.GridColumn5.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn5.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn5.AppearanceHeader.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn5.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn5.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn5.Caption = "Country"
        Me.GridColumn5.ColumnEdit = Me.RepositoryItemTextEdit1
        Me.GridColumn5.FieldName = "Country"
        Me.GridColumn5.MinWidth = 10
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.OptionsColumn.AllowEdit = False
        Me.GridColumn5.OptionsColumn.AllowFocus = False
        Me.GridColumn5.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn5.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn5.OptionsColumn.AllowMove = False
        Me.GridColumn5.OptionsColumn.AllowShowHide = False
        Me.GridColumn5.OptionsColumn.AllowSize = False
        Me.GridColumn5.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn5.OptionsColumn.FixedWidth = True
        Me.GridColumn5.OptionsColumn.ReadOnly = True
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 0
        Me.GridColumn5.Width = 26
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AllowFocused = False
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        Me.RepositoryItemTextEdit1.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'GridColumn6
        '
        Me.GridColumn6.AppearanceCell.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn6.AppearanceCell.Options.UseFont = True
        Me.GridColumn6.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn6.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn6.AppearanceCell.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn6.AppearanceCell.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn6.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn6.AppearanceHeader.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn6.AppearanceHeader.Options.UseFont = True
        Me.GridColumn6.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn6.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn6.AppearanceHeader.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn6.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn6.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn6.Caption = "Code"
        Me.GridColumn6.FieldName = "DialingCode"
        Me.GridColumn6.MinWidth = 10
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.OptionsColumn.AllowEdit = False
        Me.GridColumn6.OptionsColumn.AllowFocus = False
        Me.GridColumn6.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn6.OptionsColumn.AllowIncrementalSearch = False
        Me.GridColumn6.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn6.OptionsColumn.AllowMove = False
        Me.GridColumn6.OptionsColumn.AllowShowHide = False
        Me.GridColumn6.OptionsColumn.AllowSize = False
        Me.GridColumn6.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn6.OptionsColumn.FixedWidth = True
        Me.GridColumn6.OptionsColumn.ReadOnly = True
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 1
        Me.GridColumn6.Width = 9
        '
        'MobileNo
        '
        Me.MobileNo.EnterMoveNextControl = True
        Me.MobileNo.Location = New System.Drawing.Point(661, 7)
        Me.MobileNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MobileNo.Name = "MobileNo"
        Me.MobileNo.Properties.Appearance.Options.UseFont = True
        Me.MobileNo.Properties.Appearance.Options.UseTextOptions = True
        Me.MobileNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MobileNo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.MobileNo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.MobileNo.Properties.MaxLength = 11
        Me.MobileNo.Size = New System.Drawing.Size(241, 22)
        Me.MobileNo.TabIndex = 9
        '
        'lbl_mobile
        '
        Me.lbl_mobile.Location = New System.Drawing.Point(908, 12)
        Me.lbl_mobile.Name = "lbl_mobile"
        Me.lbl_mobile.Size = New System.Drawing.Size(67, 13)
        Me.lbl_mobile.TabIndex = 8
        Me.lbl_mobile.Text = "رقم الواتساب :"
        '
        'TreeNote
        '
        Me.TreeNote.Location = New System.Drawing.Point(290, 63)
        Me.TreeNote.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeNote.Name = "TreeNote"
        Me.TreeNote.Size = New System.Drawing.Size(612, 62)
        Me.TreeNote.TabIndex = 23
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(908, 69)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(49, 13)
        Me.LabelControl4.TabIndex = 21
        Me.LabelControl4.Text = "ملاحظـات :"
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(714, 35)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(188, 22)
        Me.TreeCostName.TabIndex = 17
        Me.TreeCostName.Tag = "*"
        '
        'LblAccountClass
        '
        Me.LblAccountClass.Location = New System.Drawing.Point(908, 136)
        Me.LblAccountClass.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LblAccountClass.Name = "LblAccountClass"
        Me.LblAccountClass.Size = New System.Drawing.Size(70, 13)
        Me.LblAccountClass.TabIndex = 40
        Me.LblAccountClass.Text = "تصنيف الحساب :"
        '
        'AccountClassPicker
        '
        Me.AccountClassPicker.EnterMoveNextControl = True
        Me.AccountClassPicker.Location = New System.Drawing.Point(714, 131)
        Me.AccountClassPicker.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AccountClassPicker.Name = "AccountClassPicker"
        Me.AccountClassPicker.Properties.Appearance.Options.UseTextOptions = True
        Me.AccountClassPicker.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccountClassPicker.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccountClassPicker.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AccountClassPicker.Properties.DropDownRows = 19
        Me.AccountClassPicker.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccountClassPicker.Size = New System.Drawing.Size(188, 22)
        Me.AccountClassPicker.TabIndex = 41
        Me.AccountClassPicker.ToolTip = "تصنيف الحساب على نمط Odoo؛ إلزام المشروع في القيود والإيصالات يسري على حسابات الإ" &
    "يرادات والتكلفة والمصروفات والإهلاك"
        '
        'LblAccountClassState
        '
        Me.LblAccountClassState.Appearance.Options.UseTextOptions = True
        Me.LblAccountClassState.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblAccountClassState.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.LblAccountClassState.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblAccountClassState.Location = New System.Drawing.Point(430, 136)
        Me.LblAccountClassState.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LblAccountClassState.Name = "LblAccountClassState"
        Me.LblAccountClassState.Size = New System.Drawing.Size(278, 13)
        Me.LblAccountClassState.TabIndex = 42
        '
        'AccountClass
        '
        Me.AccountClass.Location = New System.Drawing.Point(0, 0)
        Me.AccountClass.Name = "AccountClass"
        Me.AccountClass.Properties.ReadOnly = True
        Me.AccountClass.Size = New System.Drawing.Size(12, 22)
        Me.AccountClass.TabStop = False
        Me.AccountClass.Tag = "CLEAR"
        '
        'AccountClassManual
        '
        Me.AccountClassManual.Location = New System.Drawing.Point(0, 0)
        Me.AccountClassManual.Name = "AccountClassManual"
        Me.AccountClassManual.Size = New System.Drawing.Size(12, 20)
        Me.AccountClassManual.TabStop = False
        Me.AccountClassManual.Tag = "CLEAR"
        '
        'XtraTabPageEmp
        '
        Me.XtraTabPageEmp.Controls.Add(Me.EmpNote)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl34)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpPayrollGroup)
        Me.XtraTabPageEmp.Controls.Add(Me.LblEmpPayrollGroup)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpPayrollActive)
        Me.XtraTabPageEmp.Controls.Add(Me.LblEmpPayrollActive)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl32)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpBioID)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl30)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl19)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpBank)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpBankNo)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl20)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl21)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl22)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl23)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpNickName)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpDepart)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpHouresPlusMoratab)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl18)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpHouresMoratab)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl17)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpHoures)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl16)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpMoratab)
        Me.XtraTabPageEmp.Controls.Add(Me.LabelControl8)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpDateStart)
        Me.XtraTabPageEmp.Controls.Add(Me.EmpIdNo)
        Me.XtraTabPageEmp.ImageOptions.SvgImage = LoadSvg(resources, "TabEmployeeSvg")
        Me.XtraTabPageEmp.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPageEmp.Name = "XtraTabPageEmp"
        Me.XtraTabPageEmp.PageVisible = False
        Me.XtraTabPageEmp.Size = New System.Drawing.Size(986, 140)
        Me.XtraTabPageEmp.Text = "بيانات الموظف"
        '
        'EmpNote
        '
        Me.EmpNote.Location = New System.Drawing.Point(4, 106)
        Me.EmpNote.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpNote.Name = "EmpNote"
        Me.EmpNote.Size = New System.Drawing.Size(421, 27)
        Me.EmpNote.TabIndex = 201
        '
        'LabelControl34
        '
        Me.LabelControl34.Location = New System.Drawing.Point(431, 113)
        Me.LabelControl34.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl34.Name = "LabelControl34"
        Me.LabelControl34.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl34.TabIndex = 200
        Me.LabelControl34.Text = "ملاحظات :"
        '
        'EmpPayrollGroup
        '
        Me.EmpPayrollGroup.Location = New System.Drawing.Point(528, 106)
        Me.EmpPayrollGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpPayrollGroup.Name = "EmpPayrollGroup"
        Me.EmpPayrollGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.EmpPayrollGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmpPayrollGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmpPayrollGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmpPayrollGroup.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.EmpPayrollGroup.Size = New System.Drawing.Size(138, 22)
        Me.EmpPayrollGroup.TabIndex = 202
        Me.EmpPayrollGroup.Tag = "مجموعة المرتب"
        '
        'LblEmpPayrollGroup
        '
        Me.LblEmpPayrollGroup.Location = New System.Drawing.Point(669, 113)
        Me.LblEmpPayrollGroup.Name = "LblEmpPayrollGroup"
        Me.LblEmpPayrollGroup.Size = New System.Drawing.Size(76, 13)
        Me.LblEmpPayrollGroup.TabIndex = 203
        Me.LblEmpPayrollGroup.Text = "مجموعة المرتب :"
        '
        'EmpPayrollActive
        '
        Me.EmpPayrollActive.Location = New System.Drawing.Point(779, 104)
        Me.EmpPayrollActive.Name = "EmpPayrollActive"
        Me.EmpPayrollActive.Properties.Appearance.Options.UseTextOptions = True
        Me.EmpPayrollActive.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmpPayrollActive.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmpPayrollActive.Properties.OffText = "لا"
        Me.EmpPayrollActive.Properties.OnText = "نعم"
        Me.EmpPayrollActive.Size = New System.Drawing.Size(117, 24)
        Me.EmpPayrollActive.TabIndex = 204
        '
        'LblEmpPayrollActive
        '
        Me.LblEmpPayrollActive.Location = New System.Drawing.Point(902, 113)
        Me.LblEmpPayrollActive.Name = "LblEmpPayrollActive"
        Me.LblEmpPayrollActive.Size = New System.Drawing.Size(88, 13)
        Me.LblEmpPayrollActive.TabIndex = 205
        Me.LblEmpPayrollActive.Text = "يدخل في المرتبات :"
        '
        'LabelControl32
        '
        Me.LabelControl32.Location = New System.Drawing.Point(444, 22)
        Me.LabelControl32.Name = "LabelControl32"
        Me.LabelControl32.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl32.TabIndex = 198
        Me.LabelControl32.Text = "الرقم الوظيفي :"
        '
        'EmpBioID
        '
        Me.EmpBioID.EnterMoveNextControl = True
        Me.EmpBioID.Location = New System.Drawing.Point(4, 47)
        Me.EmpBioID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.EmpBioID.Name = "EmpBioID"
        Me.EmpBioID.Properties.Appearance.Options.UseTextOptions = True
        Me.EmpBioID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmpBioID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmpBioID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EmpBioID.Size = New System.Drawing.Size(131, 22)
        Me.EmpBioID.TabIndex = 197
        Me.EmpBioID.Tag = "SkipDirtyEvent"
        '
        'LabelControl30
        '
        Me.LabelControl30.Location = New System.Drawing.Point(140, 52)
        Me.LabelControl30.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl30.Name = "LabelControl30"
        Me.LabelControl30.Size = New System.Drawing.Size(82, 13)
        Me.LabelControl30.TabIndex = 196
        Me.LabelControl30.Text = "رقم جهاز البصمة :"
        '
        'LabelControl19
        '
        Me.LabelControl19.Location = New System.Drawing.Point(902, 52)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(65, 13)
        Me.LabelControl19.TabIndex = 194
        Me.LabelControl19.Text = "اسم المصرف :"
        '
        'EmpBank
        '
        Me.EmpBank.Location = New System.Drawing.Point(779, 47)
        Me.EmpBank.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpBank.Name = "EmpBank"
        Me.EmpBank.Properties.Appearance.Options.UseFont = True
        Me.EmpBank.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmpBank.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpBank.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpBank.Size = New System.Drawing.Size(117, 22)
        Me.EmpBank.TabIndex = 195
        Me.EmpBank.Tag = "اسم المصرف"
        Me.EmpBank.ToolTip = " "
        '
        'EmpBankNo
        '
        Me.EmpBankNo.EnterMoveNextControl = True
        Me.EmpBankNo.Location = New System.Drawing.Point(240, 47)
        Me.EmpBankNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpBankNo.Name = "EmpBankNo"
        Me.EmpBankNo.Properties.Appearance.Options.UseFont = True
        Me.EmpBankNo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpBankNo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpBankNo.Size = New System.Drawing.Size(426, 22)
        Me.EmpBankNo.TabIndex = 193
        Me.EmpBankNo.Tag = "رقم الهوية"
        '
        'LabelControl20
        '
        Me.LabelControl20.Location = New System.Drawing.Point(669, 52)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl20.TabIndex = 192
        Me.LabelControl20.Text = "رقم الحساب / IBAN :"
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(140, 22)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(92, 13)
        Me.LabelControl21.TabIndex = 190
        Me.LabelControl21.Text = "تاريخ مباشرة العمل :"
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(669, 22)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(87, 13)
        Me.LabelControl22.TabIndex = 186
        Me.LabelControl22.Text = "المسمى الوظيفي :"
        '
        'LabelControl23
        '
        Me.LabelControl23.Location = New System.Drawing.Point(902, 22)
        Me.LabelControl23.Name = "LabelControl23"
        Me.LabelControl23.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl23.TabIndex = 187
        Me.LabelControl23.Text = "القسم/ الفرع :"
        '
        'EmpNickName
        '
        Me.EmpNickName.Location = New System.Drawing.Point(528, 17)
        Me.EmpNickName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpNickName.Name = "EmpNickName"
        Me.EmpNickName.Properties.Appearance.Options.UseFont = True
        Me.EmpNickName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmpNickName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpNickName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpNickName.Size = New System.Drawing.Size(138, 22)
        Me.EmpNickName.TabIndex = 188
        Me.EmpNickName.Tag = "المسمى الوظيفي"
        '
        'EmpDepart
        '
        Me.EmpDepart.Location = New System.Drawing.Point(779, 17)
        Me.EmpDepart.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpDepart.Name = "EmpDepart"
        Me.EmpDepart.Properties.Appearance.Options.UseFont = True
        Me.EmpDepart.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmpDepart.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpDepart.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpDepart.Size = New System.Drawing.Size(117, 22)
        Me.EmpDepart.TabIndex = 189
        Me.EmpDepart.Tag = "القسم/ الفرع"
        '
        'EmpHouresPlusMoratab
        '
        Me.EmpHouresPlusMoratab.EnterMoveNextControl = True
        Me.EmpHouresPlusMoratab.Location = New System.Drawing.Point(4, 78)
        Me.EmpHouresPlusMoratab.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.EmpHouresPlusMoratab.Name = "EmpHouresPlusMoratab"
        Me.EmpHouresPlusMoratab.Properties.Appearance.Options.UseTextOptions = True
        Me.EmpHouresPlusMoratab.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmpHouresPlusMoratab.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmpHouresPlusMoratab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EmpHouresPlusMoratab.Size = New System.Drawing.Size(131, 22)
        Me.EmpHouresPlusMoratab.TabIndex = 7
        Me.EmpHouresPlusMoratab.Tag = "SkipDirtyEvent"
        '
        'LabelControl18
        '
        Me.LabelControl18.Location = New System.Drawing.Point(140, 83)
        Me.LabelControl18.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl18.TabIndex = 6
        Me.LabelControl18.Text = "قيمة الإضافي :"
        '
        'EmpHouresMoratab
        '
        Me.EmpHouresMoratab.EnterMoveNextControl = True
        Me.EmpHouresMoratab.Location = New System.Drawing.Point(240, 78)
        Me.EmpHouresMoratab.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.EmpHouresMoratab.Name = "EmpHouresMoratab"
        Me.EmpHouresMoratab.Properties.Appearance.Options.UseTextOptions = True
        Me.EmpHouresMoratab.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmpHouresMoratab.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmpHouresMoratab.Properties.ReadOnly = True
        Me.EmpHouresMoratab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EmpHouresMoratab.Size = New System.Drawing.Size(182, 22)
        Me.EmpHouresMoratab.TabIndex = 5
        Me.EmpHouresMoratab.Tag = "SkipDirtyEvent"
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(425, 83)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(100, 13)
        Me.LabelControl17.TabIndex = 4
        Me.LabelControl17.Text = "قيمة المرتب بالساعة :"
        '
        'EmpHoures
        '
        Me.EmpHoures.EnterMoveNextControl = True
        Me.EmpHoures.Location = New System.Drawing.Point(528, 78)
        Me.EmpHoures.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.EmpHoures.Name = "EmpHoures"
        Me.EmpHoures.Properties.Appearance.Options.UseTextOptions = True
        Me.EmpHoures.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmpHoures.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmpHoures.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EmpHoures.Size = New System.Drawing.Size(138, 22)
        Me.EmpHoures.TabIndex = 3
        Me.EmpHoures.Tag = "SkipDirtyEvent"
        Me.EmpHoures.ToolTip = "ساعات العمل اليومية × عدد أيام العمل في الاسبوع × ثابت: (4.333) = ساعات العمل الشهر" &
    "ية"
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(669, 83)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(107, 13)
        Me.LabelControl16.TabIndex = 2
        Me.LabelControl16.Text = "ساعات العمل الشهرية :"
        '
        'EmpMoratab
        '
        Me.EmpMoratab.EnterMoveNextControl = True
        Me.EmpMoratab.Location = New System.Drawing.Point(779, 78)
        Me.EmpMoratab.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.EmpMoratab.Name = "EmpMoratab"
        Me.EmpMoratab.Properties.Appearance.Options.UseTextOptions = True
        Me.EmpMoratab.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmpMoratab.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmpMoratab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EmpMoratab.Size = New System.Drawing.Size(117, 22)
        Me.EmpMoratab.TabIndex = 1
        Me.EmpMoratab.Tag = "SkipDirtyEvent"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(902, 83)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(74, 13)
        Me.LabelControl8.TabIndex = 0
        Me.LabelControl8.Text = "الراتب الأساسي :"
        '
        'EmpDateStart
        '
        Me.EmpDateStart.EditValue = Nothing
        Me.EmpDateStart.Location = New System.Drawing.Point(4, 17)
        Me.EmpDateStart.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpDateStart.Name = "EmpDateStart"
        Me.EmpDateStart.Properties.Appearance.Options.UseFont = True
        Me.EmpDateStart.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmpDateStart.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmpDateStart.Properties.DisplayFormat.FormatString = ""
        Me.EmpDateStart.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpDateStart.Properties.EditFormat.FormatString = ""
        Me.EmpDateStart.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpDateStart.Properties.MaskSettings.Set("mask", "")
        Me.EmpDateStart.Size = New System.Drawing.Size(131, 22)
        Me.EmpDateStart.TabIndex = 191
        Me.EmpDateStart.Tag = "مكان الإقامة"
        '
        'EmpIdNo
        '
        Me.EmpIdNo.Location = New System.Drawing.Point(240, 17)
        Me.EmpIdNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EmpIdNo.Name = "EmpIdNo"
        Me.EmpIdNo.Properties.Appearance.Options.UseFont = True
        Me.EmpIdNo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpIdNo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EmpIdNo.Size = New System.Drawing.Size(201, 22)
        Me.EmpIdNo.TabIndex = 199
        Me.EmpIdNo.Tag = "الرقم الوظيفي"
        '
        'XtraTabPage_Service
        '
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl31)
        Me.XtraTabPage_Service.Controls.Add(Me.CarEngine)
        Me.XtraTabPage_Service.Controls.Add(Me.CarMoreInfo)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl25)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl33)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl26)
        Me.XtraTabPage_Service.Controls.Add(Me.CarCountry)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl27)
        Me.XtraTabPage_Service.Controls.Add(Me.CarName)
        Me.XtraTabPage_Service.Controls.Add(Me.CarColor)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl9)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl28)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl29)
        Me.XtraTabPage_Service.Controls.Add(Me.LabelControl24)
        Me.XtraTabPage_Service.Controls.Add(Me.CarIDNo)
        Me.XtraTabPage_Service.Controls.Add(Me.CarYearMade)
        Me.XtraTabPage_Service.Controls.Add(Me.CarMeter)
        Me.XtraTabPage_Service.Controls.Add(Me.ItemGearBox)
        Me.XtraTabPage_Service.ImageOptions.SvgImage = LoadSvg(resources, "TabVehicleSvg")
        Me.XtraTabPage_Service.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage_Service.Name = "XtraTabPage_Service"
        Me.XtraTabPage_Service.PageVisible = False
        Me.XtraTabPage_Service.Size = New System.Drawing.Size(986, 140)
        Me.XtraTabPage_Service.Text = "بيانات المركبــة"
        '
        'LabelControl31
        '
        Me.LabelControl31.Location = New System.Drawing.Point(908, 88)
        Me.LabelControl31.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl31.Name = "LabelControl31"
        Me.LabelControl31.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl31.TabIndex = 26
        Me.LabelControl31.Text = "بيانات المحرك :"
        '
        'CarEngine
        '
        Me.CarEngine.EnterMoveNextControl = True
        Me.CarEngine.Location = New System.Drawing.Point(491, 83)
        Me.CarEngine.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarEngine.Name = "CarEngine"
        Me.CarEngine.Properties.Appearance.Options.UseTextOptions = True
        Me.CarEngine.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarEngine.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarEngine.Size = New System.Drawing.Size(412, 22)
        Me.CarEngine.TabIndex = 27
        Me.CarEngine.Tag = "قراءة العداد"
        '
        'CarMoreInfo
        '
        Me.CarMoreInfo.EditValue = ""
        Me.CarMoreInfo.EnterMoveNextControl = True
        Me.CarMoreInfo.Location = New System.Drawing.Point(9, 109)
        Me.CarMoreInfo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarMoreInfo.Name = "CarMoreInfo"
        Me.CarMoreInfo.Properties.Appearance.Options.UseTextOptions = True
        Me.CarMoreInfo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarMoreInfo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarMoreInfo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CarMoreInfo.Size = New System.Drawing.Size(894, 22)
        Me.CarMoreInfo.TabIndex = 31
        Me.CarMoreInfo.Tag = "بيانات إضافية"
        '
        'LabelControl25
        '
        Me.LabelControl25.Location = New System.Drawing.Point(908, 114)
        Me.LabelControl25.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl25.Name = "LabelControl25"
        Me.LabelControl25.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl25.TabIndex = 30
        Me.LabelControl25.Text = "بيانات إضافية :"
        '
        'LabelControl33
        '
        Me.LabelControl33.Location = New System.Drawing.Point(427, 88)
        Me.LabelControl33.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl33.Name = "LabelControl33"
        Me.LabelControl33.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl33.TabIndex = 28
        Me.LabelControl33.Text = "ناقل الحركة :"
        '
        'LabelControl26
        '
        Me.LabelControl26.Location = New System.Drawing.Point(427, 62)
        Me.LabelControl26.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl26.Name = "LabelControl26"
        Me.LabelControl26.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl26.TabIndex = 24
        Me.LabelControl26.Text = "سنة الصنع :"
        '
        'CarCountry
        '
        Me.CarCountry.EnterMoveNextControl = True
        Me.CarCountry.Location = New System.Drawing.Point(9, 31)
        Me.CarCountry.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarCountry.Name = "CarCountry"
        Me.CarCountry.Properties.Appearance.Options.UseTextOptions = True
        Me.CarCountry.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarCountry.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarCountry.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CarCountry.Size = New System.Drawing.Size(412, 22)
        Me.CarCountry.TabIndex = 21
        Me.CarCountry.Tag = "بلد الصنع"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(908, 62)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl27.TabIndex = 22
        Me.LabelControl27.Text = "قراءة العداد :"
        '
        'CarName
        '
        Me.CarName.EnterMoveNextControl = True
        Me.CarName.Location = New System.Drawing.Point(491, 5)
        Me.CarName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarName.Name = "CarName"
        Me.CarName.Properties.Appearance.Options.UseTextOptions = True
        Me.CarName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CarName.Size = New System.Drawing.Size(412, 22)
        Me.CarName.TabIndex = 19
        Me.CarName.Tag = "اسم المركبة"
        '
        'CarColor
        '
        Me.CarColor.EnterMoveNextControl = True
        Me.CarColor.Location = New System.Drawing.Point(491, 31)
        Me.CarColor.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarColor.Name = "CarColor"
        Me.CarColor.Properties.Appearance.Options.UseTextOptions = True
        Me.CarColor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarColor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CarColor.Size = New System.Drawing.Size(412, 22)
        Me.CarColor.TabIndex = 19
        Me.CarColor.Tag = "اللون"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(908, 10)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl9.TabIndex = 18
        Me.LabelControl9.Text = "اسم المركبة :"
        '
        'LabelControl28
        '
        Me.LabelControl28.Location = New System.Drawing.Point(427, 36)
        Me.LabelControl28.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl28.Name = "LabelControl28"
        Me.LabelControl28.Size = New System.Drawing.Size(51, 13)
        Me.LabelControl28.TabIndex = 20
        Me.LabelControl28.Text = "بلد الصنع :"
        '
        'LabelControl29
        '
        Me.LabelControl29.Location = New System.Drawing.Point(908, 36)
        Me.LabelControl29.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl29.Name = "LabelControl29"
        Me.LabelControl29.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl29.TabIndex = 18
        Me.LabelControl29.Text = "اللون :"
        '
        'LabelControl24
        '
        Me.LabelControl24.Location = New System.Drawing.Point(423, 10)
        Me.LabelControl24.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl24.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl24.TabIndex = 16
        Me.LabelControl24.Text = "رقم الهيكل :"
        '
        'CarIDNo
        '
        Me.CarIDNo.EnterMoveNextControl = True
        Me.CarIDNo.Location = New System.Drawing.Point(9, 5)
        Me.CarIDNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarIDNo.Name = "CarIDNo"
        Me.CarIDNo.Properties.Appearance.Options.UseTextOptions = True
        Me.CarIDNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarIDNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarIDNo.Size = New System.Drawing.Size(412, 22)
        Me.CarIDNo.TabIndex = 17
        Me.CarIDNo.Tag = "رقم الهيكل"
        '
        'CarYearMade
        '
        Me.CarYearMade.EditValue = Nothing
        Me.CarYearMade.EnterMoveNextControl = True
        Me.CarYearMade.Location = New System.Drawing.Point(9, 57)
        Me.CarYearMade.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarYearMade.Name = "CarYearMade"
        Me.CarYearMade.Properties.Appearance.Options.UseTextOptions = True
        Me.CarYearMade.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarYearMade.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarYearMade.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CarYearMade.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CarYearMade.Properties.CalendarView = DevExpress.XtraEditors.Repository.CalendarView.TouchUI
        Me.CarYearMade.Properties.DisplayFormat.FormatString = "yyyy-MM"
        Me.CarYearMade.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.CarYearMade.Properties.EditFormat.FormatString = "yyyy-MM"
        Me.CarYearMade.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.CarYearMade.Properties.MaskSettings.Set("mask", "yyyy-MM")
        Me.CarYearMade.Properties.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.DateTimeMaskManager))
        Me.CarYearMade.Properties.VistaDisplayMode = DevExpress.Utils.DefaultBoolean.[False]
        Me.CarYearMade.Size = New System.Drawing.Size(412, 22)
        Me.CarYearMade.TabIndex = 25
        Me.CarYearMade.Tag = "سنة الصنع"
        '
        'CarMeter
        '
        Me.CarMeter.EnterMoveNextControl = True
        Me.CarMeter.Location = New System.Drawing.Point(491, 57)
        Me.CarMeter.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CarMeter.Name = "CarMeter"
        Me.CarMeter.Properties.Appearance.Options.UseTextOptions = True
        Me.CarMeter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CarMeter.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CarMeter.Size = New System.Drawing.Size(412, 22)
        Me.CarMeter.TabIndex = 23
        Me.CarMeter.Tag = "قراءة العداد"
        '
        'ItemGearBox
        '
        Me.ItemGearBox.Location = New System.Drawing.Point(9, 83)
        Me.ItemGearBox.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemGearBox.Name = "ItemGearBox"
        Me.ItemGearBox.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGearBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGearBox.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGearBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.ItemGearBox.Properties.DisplayFormat.FormatString = "yyyy-MM"
        Me.ItemGearBox.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemGearBox.Properties.EditFormat.FormatString = "yyyy-MM"
        Me.ItemGearBox.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemGearBox.Properties.Items.AddRange(New Object() {"عــادي", "اوتوماتيك"})
        Me.ItemGearBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ItemGearBox.Size = New System.Drawing.Size(412, 22)
        Me.ItemGearBox.TabIndex = 29
        Me.ItemGearBox.Tag = "index"
        '
        'SidePanel1
        '
        Me.SidePanel1.Controls.Add(Me.BtnClearTreeFocusedRow)
        Me.SidePanel1.Controls.Add(Me.BtnRenumberTreeChildren)
        Me.SidePanel1.Controls.Add(Me.TreeNum)
        Me.SidePanel1.Controls.Add(Me.LabelControl7)
        Me.SidePanel1.Controls.Add(Me.TreeType)
        Me.SidePanel1.Controls.Add(Me.LabelControl1)
        Me.SidePanel1.Controls.Add(Me.TreeName)
        Me.SidePanel1.Controls.Add(Me.LblTreeParentNum)
        Me.SidePanel1.Controls.Add(Me.TreeParentName)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel1.Location = New System.Drawing.Point(2, 22)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(988, 29)
        Me.SidePanel1.TabIndex = 40
        Me.SidePanel1.Text = "SidePanel1"
        '
        'BtnClearTreeFocusedRow
        '
        Me.BtnClearTreeFocusedRow.ImageOptions.Image = CType(resources.GetObject("BtnClearTreeFocusedRow.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnClearTreeFocusedRow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnClearTreeFocusedRow.Location = New System.Drawing.Point(880, 4)
        Me.BtnClearTreeFocusedRow.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnClearTreeFocusedRow.Name = "BtnClearTreeFocusedRow"
        Me.BtnClearTreeFocusedRow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClearTreeFocusedRow.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnClearTreeFocusedRow.Size = New System.Drawing.Size(20, 20)
        Me.BtnClearTreeFocusedRow.TabIndex = 1
        Me.BtnClearTreeFocusedRow.ToolTip = "إضافة حسـاب رئيسي"
        Me.BtnClearTreeFocusedRow.Visible = False
        '
        'BtnRenumberTreeChildren
        '
        Me.BtnRenumberTreeChildren.ImageOptions.SvgImage = CType(resources.GetObject("BarTreeEdit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRenumberTreeChildren.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnRenumberTreeChildren.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnRenumberTreeChildren.Location = New System.Drawing.Point(485, 4)
        Me.BtnRenumberTreeChildren.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnRenumberTreeChildren.Name = "BtnRenumberTreeChildren"
        Me.BtnRenumberTreeChildren.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRenumberTreeChildren.Size = New System.Drawing.Size(20, 20)
        Me.BtnRenumberTreeChildren.TabIndex = 5
        Me.BtnRenumberTreeChildren.TabStop = False
        Me.BtnRenumberTreeChildren.ToolTip = "إعادة ترقيم الحسابات تحت الحساب الرئيسي المحدد"
        '
        'TreeNum
        '
        Me.TreeNum.EnterMoveNextControl = True
        Me.TreeNum.Location = New System.Drawing.Point(510, 3)
        Me.TreeNum.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeNum.Name = "TreeNum"
        Me.TreeNum.Size = New System.Drawing.Size(71, 22)
        Me.TreeNum.TabIndex = 4
        Me.TreeNum.TabStop = False
        Me.TreeNum.Tag = ""
        Me.TreeNum.ToolTip = "رقم العملية"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(101, 8)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl7.TabIndex = 6
        Me.LabelControl7.Text = "نوع الحسـاب :"
        '
        'TreeType
        '
        Me.TreeType.EditValue = ""
        Me.TreeType.EnterMoveNextControl = True
        Me.TreeType.Location = New System.Drawing.Point(5, 3)
        Me.TreeType.Margin = New System.Windows.Forms.Padding(10, 9, 10, 9)
        Me.TreeType.Name = "TreeType"
        Me.TreeType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeType.Size = New System.Drawing.Size(91, 22)
        Me.TreeType.TabIndex = 7
        Me.TreeType.Tag = "CLEAR"
        Me.TreeType.ToolTip = "* مفتاح ENTER لـحفظ بند جديد" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "* مفتاح DELETE لـحذف البند الحالي"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(588, 8)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl1.TabIndex = 3
        Me.LabelControl1.Text = "اسم الحساب :"
        '
        'TreeName
        '
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(174, 3)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName.Size = New System.Drawing.Size(306, 22)
        Me.TreeName.TabIndex = 5
        Me.TreeName.Tag = ""
        '
        'LblTreeParentNum
        '
        Me.LblTreeParentNum.Location = New System.Drawing.Point(906, 8)
        Me.LblTreeParentNum.Margin = New System.Windows.Forms.Padding(4)
        Me.LblTreeParentNum.Name = "LblTreeParentNum"
        Me.LblTreeParentNum.Size = New System.Drawing.Size(78, 13)
        Me.LblTreeParentNum.TabIndex = 0
        Me.LblTreeParentNum.Text = "الحساب الرئيسي :"
        '
        'TreeParentName
        '
        Me.TreeParentName.Location = New System.Drawing.Point(659, 3)
        Me.TreeParentName.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeParentName.Name = "TreeParentName"
        Me.TreeParentName.Properties.Appearance.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TreeParentName.Properties.Appearance.Options.UseBackColor = True
        Me.TreeParentName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeParentName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeParentName.Size = New System.Drawing.Size(241, 22)
        Me.TreeParentName.TabIndex = 2
        Me.TreeParentName.TabStop = False
        Me.TreeParentName.Tag = "CLEAR"
        Me.TreeParentName.ToolTip = "رقم العملية"
        '
        'TreeList1
        '
        Me.TreeList1.AppearancePrint.BandPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.BandPanel.Options.UseFont = True
        Me.TreeList1.AppearancePrint.Caption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.Caption.Options.UseFont = True
        Me.TreeList1.AppearancePrint.EvenRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.EvenRow.Options.UseFont = True
        Me.TreeList1.AppearancePrint.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.FooterPanel.Options.UseFont = True
        Me.TreeList1.AppearancePrint.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.GroupFooter.Options.UseFont = True
        Me.TreeList1.AppearancePrint.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.HeaderPanel.Options.UseFont = True
        Me.TreeList1.AppearancePrint.Lines.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.Lines.Options.UseFont = True
        Me.TreeList1.AppearancePrint.OddRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.OddRow.Options.UseFont = True
        Me.TreeList1.AppearancePrint.Preview.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.Preview.Options.UseFont = True
        Me.TreeList1.AppearancePrint.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeList1.AppearancePrint.Row.Options.UseFont = True
        Me.TreeList1.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colTreeID, Me.colTreeParentID, Me.colTreeNum, Me.colTreeNumDoted, Me.colTreeName, Me.colTreeType, Me.colTreeGroup, Me.colTreeLevel, Me.colMobileNo, Me.colTreeNote, Me.colTreeMelsavel, Me.colFirstTreeMelsavel, Me.colTreeCostID, Me.colTreeCostName, Me.colSubLedgerBadge, Me.colTreeCity, Me.colTreeAddress, Me.colSaveDate, Me.colEmpDepart})
        Me.TreeList1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeList1.Location = New System.Drawing.Point(0, 247)
        Me.TreeList1.Name = "TreeList1"
        Me.TreeList1.OptionsFind.AlwaysVisible = True
        Me.TreeList1.OptionsMenu.EnableColumnMenu = False
        Me.TreeList1.OptionsMenu.EnableFooterMenu = False
        Me.TreeList1.OptionsMenu.EnableNodeMenu = False
        Me.TreeList1.OptionsPrint.PrintFilledTreeIndent = True
        Me.TreeList1.OptionsPrint.PrintTreeButtons = False
        Me.TreeList1.OptionsPrint.UsePrintStyles = False
        Me.TreeList1.OptionsView.ShowAutoFilterRow = True
        Me.TreeList1.Size = New System.Drawing.Size(992, 380)
        Me.TreeList1.TabIndex = 0
        Me.TreeList1.TabStop = False
        '
        'colTreeID
        '
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowSort = False
        Me.colTreeID.OptionsColumn.ReadOnly = True
        Me.colTreeID.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeID.OptionsColumn.ShowInExpressionEditor = False
        '
        'colTreeParentID
        '
        Me.colTreeParentID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeParentID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeParentID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentID.FieldName = "TreeParentID"
        Me.colTreeParentID.Name = "colTreeParentID"
        Me.colTreeParentID.OptionsColumn.AllowFocus = False
        Me.colTreeParentID.OptionsColumn.AllowSort = False
        Me.colTreeParentID.OptionsColumn.ReadOnly = True
        Me.colTreeParentID.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeParentID.OptionsColumn.ShowInExpressionEditor = False
        '
        'colTreeNum
        '
        Me.colTreeNum.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.Caption = "رقـم الحـسـاب"
        Me.colTreeNum.FieldName = "TreeNum"
        Me.colTreeNum.MinWidth = 150
        Me.colTreeNum.Name = "colTreeNum"
        Me.colTreeNum.OptionsColumn.AllowFocus = False
        Me.colTreeNum.OptionsColumn.ReadOnly = True
        Me.colTreeNum.Visible = True
        Me.colTreeNum.VisibleIndex = 0
        Me.colTreeNum.Width = 150
        '
        'colTreeNumDoted
        '
        Me.colTreeNumDoted.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNumDoted.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNumDoted.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNumDoted.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNumDoted.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNumDoted.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNumDoted.FieldName = "TreeNumDoted"
        Me.colTreeNumDoted.Name = "colTreeNumDoted"
        Me.colTreeNumDoted.OptionsColumn.AllowFocus = False
        Me.colTreeNumDoted.OptionsColumn.AllowSort = False
        Me.colTreeNumDoted.OptionsColumn.ReadOnly = True
        Me.colTreeNumDoted.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeNumDoted.OptionsColumn.ShowInExpressionEditor = False
        Me.colTreeNumDoted.Width = 151
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسـم الحـسـاب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 250
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 1
        Me.colTreeName.Width = 266
        '
        'colTreeType
        '
        Me.colTreeType.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeType.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeType.Caption = "نـوع الحـسـاب"
        Me.colTreeType.FieldName = "TreeType"
        Me.colTreeType.MinWidth = 90
        Me.colTreeType.Name = "colTreeType"
        Me.colTreeType.OptionsColumn.AllowFocus = False
        Me.colTreeType.OptionsColumn.ReadOnly = True
        Me.colTreeType.Visible = True
        Me.colTreeType.VisibleIndex = 2
        Me.colTreeType.Width = 123
        '
        'colTreeGroup
        '
        Me.colTreeGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeGroup.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeGroup.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeGroup.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeGroup.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeGroup.Caption = "المجموعة"
        Me.colTreeGroup.FieldName = "TreeGroup"
        Me.colTreeGroup.MinWidth = 90
        Me.colTreeGroup.Name = "colTreeGroup"
        Me.colTreeGroup.OptionsColumn.AllowFocus = False
        Me.colTreeGroup.OptionsColumn.ReadOnly = True
        Me.colTreeGroup.Visible = True
        Me.colTreeGroup.VisibleIndex = 3
        Me.colTreeGroup.Width = 90
        '
        'colTreeLevel
        '
        Me.colTreeLevel.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeLevel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeLevel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeLevel.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeLevel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeLevel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeLevel.FieldName = "TreeLevel"
        Me.colTreeLevel.Name = "colTreeLevel"
        Me.colTreeLevel.OptionsColumn.AllowFocus = False
        Me.colTreeLevel.OptionsColumn.AllowSort = False
        Me.colTreeLevel.OptionsColumn.ReadOnly = True
        Me.colTreeLevel.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeLevel.OptionsColumn.ShowInExpressionEditor = False
        '
        'colMobileNo
        '
        Me.colMobileNo.AppearanceCell.Options.UseTextOptions = True
        Me.colMobileNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMobileNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMobileNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colMobileNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMobileNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMobileNo.Caption = "رقم الهاتف"
        Me.colMobileNo.FieldName = "MobileNo"
        Me.colMobileNo.MinWidth = 90
        Me.colMobileNo.Name = "colMobileNo"
        Me.colMobileNo.OptionsColumn.AllowFocus = False
        Me.colMobileNo.OptionsColumn.ReadOnly = True
        Me.colMobileNo.Visible = True
        Me.colMobileNo.VisibleIndex = 5
        Me.colMobileNo.Width = 94
        '
        'colTreeNote
        '
        Me.colTreeNote.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNote.Caption = "ملاحظات"
        Me.colTreeNote.FieldName = "TreeNote"
        Me.colTreeNote.MinWidth = 90
        Me.colTreeNote.Name = "colTreeNote"
        Me.colTreeNote.OptionsColumn.AllowFocus = False
        Me.colTreeNote.OptionsColumn.ReadOnly = True
        Me.colTreeNote.Visible = True
        Me.colTreeNote.VisibleIndex = 4
        Me.colTreeNote.Width = 96
        '
        'colTreeMelsavel
        '
        Me.colTreeMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeMelsavel.Caption = "رصيد فرع العمل"
        Me.colTreeMelsavel.FieldName = ChartBalanceField
        Me.colTreeMelsavel.Format.FormatString = "n3"
        Me.colTreeMelsavel.Format.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colTreeMelsavel.MinWidth = 90
        Me.colTreeMelsavel.Name = "colTreeMelsavel"
        Me.colTreeMelsavel.OptionsColumn.AllowFocus = False
        Me.colTreeMelsavel.OptionsColumn.ReadOnly = True
        Me.colTreeMelsavel.Visible = True
        Me.colTreeMelsavel.VisibleIndex = 6
        Me.colTreeMelsavel.Width = 90
        '
        'colFirstTreeMelsavel
        '
        Me.colFirstTreeMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colFirstTreeMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFirstTreeMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFirstTreeMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colFirstTreeMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFirstTreeMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFirstTreeMelsavel.Caption = "رصيد أول المدة"
        Me.colFirstTreeMelsavel.FieldName = "FirstTreeMelsavel"
        Me.colFirstTreeMelsavel.MinWidth = 90
        Me.colFirstTreeMelsavel.Name = "colFirstTreeMelsavel"
        Me.colFirstTreeMelsavel.OptionsColumn.AllowFocus = False
        Me.colFirstTreeMelsavel.OptionsColumn.ReadOnly = True
        Me.colFirstTreeMelsavel.Width = 93
        '
        'colTreeCostID
        '
        Me.colTreeCostID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostID.Caption = "TreeCostID"
        Me.colTreeCostID.FieldName = "TreeCostID"
        Me.colTreeCostID.Name = "colTreeCostID"
        Me.colTreeCostID.OptionsColumn.AllowFocus = False
        Me.colTreeCostID.OptionsColumn.AllowSort = False
        Me.colTreeCostID.OptionsColumn.ReadOnly = True
        Me.colTreeCostID.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeCostID.OptionsColumn.ShowInExpressionEditor = False
        '
        'colTreeCostName
        '
        Me.colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.Caption = "مركز التكلفة"
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.MinWidth = 90
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.OptionsColumn.AllowFocus = False
        Me.colTreeCostName.OptionsColumn.ReadOnly = True
        Me.colTreeCostName.Width = 90
        '
        'colTreeCity
        '
        Me.colTreeCity.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCity.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCity.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCity.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCity.Caption = "المدينة"
        Me.colTreeCity.FieldName = "TreeCity"
        Me.colTreeCity.MinWidth = 70
        Me.colTreeCity.Name = "colTreeCity"
        Me.colTreeCity.OptionsColumn.AllowFocus = False
        Me.colTreeCity.OptionsColumn.ReadOnly = True
        Me.colTreeCity.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeCity.Width = 100
        '
        'colTreeAddress
        '
        Me.colTreeAddress.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeAddress.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeAddress.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeAddress.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colTreeAddress.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeAddress.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeAddress.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeAddress.Caption = "العنوان"
        Me.colTreeAddress.FieldName = "TreeAddress"
        Me.colTreeAddress.MinWidth = 110
        Me.colTreeAddress.Name = "colTreeAddress"
        Me.colTreeAddress.OptionsColumn.AllowFocus = False
        Me.colTreeAddress.OptionsColumn.ReadOnly = True
        Me.colTreeAddress.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeAddress.Width = 220
        '
        'colSaveDate
        '
        Me.colSaveDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSaveDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSaveDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveDate.Caption = "تاريخ الإضافة"
        Me.colSaveDate.FieldName = "SaveDate"
        Me.colSaveDate.Format.FormatString = "yyyy-MM-dd"
        Me.colSaveDate.Format.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colSaveDate.MinWidth = 90
        Me.colSaveDate.Name = "colSaveDate"
        Me.colSaveDate.OptionsColumn.AllowFocus = False
        Me.colSaveDate.OptionsColumn.ReadOnly = True
        Me.colSaveDate.OptionsColumn.ShowInCustomizationForm = False
        Me.colSaveDate.Width = 100
        '
        'colEmpDepart
        '
        Me.colEmpDepart.AppearanceCell.Options.UseTextOptions = True
        Me.colEmpDepart.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEmpDepart.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEmpDepart.AppearanceHeader.Options.UseTextOptions = True
        Me.colEmpDepart.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEmpDepart.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEmpDepart.Caption = "القسم"
        Me.colEmpDepart.FieldName = "EmpDepart"
        Me.colEmpDepart.MinWidth = 80
        Me.colEmpDepart.Name = "colEmpDepart"
        Me.colEmpDepart.OptionsColumn.AllowFocus = False
        Me.colEmpDepart.OptionsColumn.ReadOnly = True
        Me.colEmpDepart.OptionsColumn.ShowInCustomizationForm = False
        Me.colEmpDepart.Width = 100
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(992, 247)
        Me.SidePanelTop.TabIndex = 8
        Me.SidePanelTop.TabStop = False
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarAddParentTree, Me.BarAddTree, Me.BarTreeEdit, Me.BarExpand, Me.BarClose, Me.BarTreeHaraka, Me.BarChoseColumns})
        Me.BarManager1.MaxItemId = 11
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlTop.Size = New System.Drawing.Size(992, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 644)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlBottom.Size = New System.Drawing.Size(992, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 644)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(992, 0)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 644)
        '
        'BarAddParentTree
        '
        Me.BarAddParentTree.Caption = "إضافة حساب في نفس المستوي"
        Me.BarAddParentTree.Id = 0
        Me.BarAddParentTree.ImageOptions.SvgImage = CType(resources.GetObject("BarAddParentTree.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarAddParentTree.Name = "BarAddParentTree"
        '
        'BarAddTree
        '
        Me.BarAddTree.Caption = "إضافة حساب فرعي"
        Me.BarAddTree.Id = 1
        Me.BarAddTree.ImageOptions.SvgImage = CType(resources.GetObject("BarAddTree.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarAddTree.Name = "BarAddTree"
        '
        'BarTreeEdit
        '
        Me.BarTreeEdit.Caption = "تعديل الحساب"
        Me.BarTreeEdit.Id = 6
        Me.BarTreeEdit.ImageOptions.SvgImage = CType(resources.GetObject("BarTreeEdit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarTreeEdit.Name = "BarTreeEdit"
        '
        'BarExpand
        '
        Me.BarExpand.Caption = "فتح كامل الدليل"
        Me.BarExpand.Id = 7
        Me.BarExpand.ImageOptions.SvgImage = CType(resources.GetObject("BarExpand.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarExpand.Name = "BarExpand"
        '
        'BarClose
        '
        Me.BarClose.Caption = "إغلاق كامل الدليل"
        Me.BarClose.Id = 8
        Me.BarClose.ImageOptions.SvgImage = CType(resources.GetObject("BarClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarClose.Name = "BarClose"
        '
        'BarTreeHaraka
        '
        Me.BarTreeHaraka.Caption = "تقرير حركة حساب"
        Me.BarTreeHaraka.Id = 9
        Me.BarTreeHaraka.ImageOptions.SvgImage = CType(resources.GetObject("BarTreeHaraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarTreeHaraka.Name = "BarTreeHaraka"
        '
        'BarChoseColumns
        '
        Me.BarChoseColumns.Caption = "إختيار الأعمدة"
        Me.BarChoseColumns.Id = 10
        Me.BarChoseColumns.ImageOptions.SvgImage = CType(resources.GetObject("BarChoseColumns.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarChoseColumns.Name = "BarChoseColumns"
        '
        'PopupMenu1
        '
        Me.PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarTreeEdit), New DevExpress.XtraBars.LinkPersistInfo(Me.BarAddTree), New DevExpress.XtraBars.LinkPersistInfo(Me.BarAddParentTree), New DevExpress.XtraBars.LinkPersistInfo(Me.BarTreeHaraka), New DevExpress.XtraBars.LinkPersistInfo(Me.BarExpand), New DevExpress.XtraBars.LinkPersistInfo(Me.BarClose), New DevExpress.XtraBars.LinkPersistInfo(Me.BarChoseColumns)})
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'FrmTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(992, 672)
        Me.Name = "FrmTree"
        Me.Controls.Add(Me.TreeList1)
        Me.Controls.Add(Me.RecordStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "المحاسبة المالية"
        Me.Text = "دليل الحسـابات"
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.TreeLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShiftSettlementTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeNumDoted.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeParentNum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeParentLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeParentID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        CType(Me.GroupShiftSettlement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupShiftSettlement.ResumeLayout(False)
        Me.GroupShiftSettlement.PerformLayout()
        CType(Me.ShiftSettlementTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeIdType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeIdNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeLocation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeNat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.MelsavelFirstMa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MelsavelFirstDa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeAddress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage1.PerformLayout()
        CType(Me.ChShowInAllTreeCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IsMa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IsDa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowAllTree.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowSubLedgerParties.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCurrID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HideTree.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCurrName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MobileNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountClassPicker.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountClass.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountClassManual.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPageEmp.ResumeLayout(False)
        Me.XtraTabPageEmp.PerformLayout()
        CType(Me.EmpNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpPayrollGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpPayrollActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpBioID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpBank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpBankNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpNickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpDepart.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpHouresPlusMoratab.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpHouresMoratab.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpHoures.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpMoratab.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpDateStart.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpDateStart.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmpIdNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage_Service.ResumeLayout(False)
        Me.XtraTabPage_Service.PerformLayout()
        CType(Me.CarEngine.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarMoreInfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarCountry.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarIDNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarYearMade.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarYearMade.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarMeter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGearBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        Me.SidePanel1.PerformLayout()
        CType(Me.TreeNum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeParentName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
