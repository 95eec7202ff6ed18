Partial Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmShiftAnalysis))
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.PrintMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.TopGroup = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.TxtOpeningCash = New DevExpress.XtraEditors.TextEdit()
        Me.TxtSettlementRemaining = New DevExpress.XtraEditors.TextEdit()
        Me.LblSettlementRemaining = New DevExpress.XtraEditors.LabelControl()
        Me.TxtDifference = New DevExpress.XtraEditors.TextEdit()
        Me.LblDifference = New DevExpress.XtraEditors.LabelControl()
        Me.TxtActualCash = New DevExpress.XtraEditors.TextEdit()
        Me.LblActualCash = New DevExpress.XtraEditors.LabelControl()
        Me.TxtDifferenceBeforeSettlement = New DevExpress.XtraEditors.TextEdit()
        Me.LblDifferenceBeforeSettlement = New DevExpress.XtraEditors.LabelControl()
        Me.TxtActualBeforeSettlement = New DevExpress.XtraEditors.TextEdit()
        Me.LblActualBeforeSettlement = New DevExpress.XtraEditors.LabelControl()
        Me.TxtExpectedCash = New DevExpress.XtraEditors.TextEdit()
        Me.LblExpectedCash = New DevExpress.XtraEditors.LabelControl()
        Me.LblOpeningBank = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOpeningBank = New DevExpress.XtraEditors.TextEdit()
        Me.LblOpeningCash = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSettlementReceived = New DevExpress.XtraEditors.TextEdit()
        Me.LblSettlementReceived = New DevExpress.XtraEditors.LabelControl()
        Me.LblOperatingDebit = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSettlementDelivered = New DevExpress.XtraEditors.TextEdit()
        Me.TxtOperatingDebit = New DevExpress.XtraEditors.TextEdit()
        Me.LblSettlementDelivered = New DevExpress.XtraEditors.LabelControl()
        Me.LblOperatingCredit = New DevExpress.XtraEditors.LabelControl()
        Me.TxtBankBookBalance = New DevExpress.XtraEditors.TextEdit()
        Me.LblBankBookBalance = New DevExpress.XtraEditors.LabelControl()
        Me.TxtExpectedBeforeSettlement = New DevExpress.XtraEditors.TextEdit()
        Me.TxtOperatingCredit = New DevExpress.XtraEditors.TextEdit()
        Me.LblExpectedBeforeSettlement = New DevExpress.XtraEditors.LabelControl()
        Me.LblShiftNo = New DevExpress.XtraEditors.LabelControl()
        Me.TxtShiftNo = New DevExpress.XtraEditors.TextEdit()
        Me.LblUser = New DevExpress.XtraEditors.LabelControl()
        Me.TxtUser = New DevExpress.XtraEditors.TextEdit()
        Me.LblKhazena = New DevExpress.XtraEditors.LabelControl()
        Me.TxtKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.LblOpenDate = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOpenDate = New DevExpress.XtraEditors.TextEdit()
        Me.LblCloseDate = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCloseDate = New DevExpress.XtraEditors.TextEdit()
        Me.LblCardKhazena = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCardKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.LblOpenNote = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOpenNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblCloseNote = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCloseNote = New DevExpress.XtraEditors.MemoEdit()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.BottomPanel = New DevExpress.XtraEditors.PanelControl()
        Me.PanelRight = New DevExpress.XtraEditors.PanelControl()
        Me.LblPaper = New DevExpress.XtraEditors.LabelControl()
        Me.PrintPaperCombo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShiftToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LblToDate = New DevExpress.XtraEditors.LabelControl()
        Me.LblShiftSelector = New DevExpress.XtraEditors.LabelControl()
        Me.ShiftFromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ShiftSelector = New DevExpress.XtraEditors.CheckedComboBoxEdit()
        Me.LblFromDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.DropDownButton()
        Me.BtnUnlock = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.TabSummary = New DevExpress.XtraTab.XtraTabPage()
        Me.GridSummary = New DevExpress.XtraGrid.GridControl()
        Me.GridViewSummary = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabFatora = New DevExpress.XtraTab.XtraTabPage()
        Me.GridFatora = New DevExpress.XtraGrid.GridControl()
        Me.GridViewFatora = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelFatoraAudit = New DevExpress.XtraEditors.PanelControl()
        Me.BtnFatoraPending = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFatoraDeleted = New DevExpress.XtraEditors.SimpleButton()
        Me.TabEsalReceipt = New DevExpress.XtraTab.XtraTabPage()
        Me.GridEsalReceipt = New DevExpress.XtraGrid.GridControl()
        Me.GridViewEsalReceipt = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelEsalAudit = New DevExpress.XtraEditors.PanelControl()
        Me.BtnEsalPending = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEsalDeleted = New DevExpress.XtraEditors.SimpleButton()
        Me.TabEsalPayment = New DevExpress.XtraTab.XtraTabPage()
        Me.GridEsalPayment = New DevExpress.XtraGrid.GridControl()
        Me.GridViewEsalPayment = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabEsalSettlement = New DevExpress.XtraTab.XtraTabPage()
        Me.GridEsalSettlement = New DevExpress.XtraGrid.GridControl()
        Me.GridViewEsalSettlement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabSettlement = New DevExpress.XtraTab.XtraTabPage()
        Me.GridSettlement = New DevExpress.XtraGrid.GridControl()
        Me.GridViewSettlement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabKhazena = New DevExpress.XtraTab.XtraTabPage()
        Me.GridKhazena = New DevExpress.XtraGrid.GridControl()
        Me.GridViewKhazena = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabBankMovement = New DevExpress.XtraTab.XtraTabPage()
        Me.GridBankMovement = New DevExpress.XtraGrid.GridControl()
        Me.GridViewBankMovement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabAccountMovement = New DevExpress.XtraTab.XtraTabPage()
        Me.GridAccountMovement = New DevExpress.XtraGrid.GridControl()
        Me.GridViewAccountMovement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabJournalGroup = New DevExpress.XtraTab.XtraTabPage()
        Me.GridJournalGroup = New DevExpress.XtraGrid.GridControl()
        Me.GridViewJournalGroup = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabStockGroup = New DevExpress.XtraTab.XtraTabPage()
        Me.GridStockGroup = New DevExpress.XtraGrid.GridControl()
        Me.GridViewStockGroup = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabItemJard = New DevExpress.XtraTab.XtraTabPage()
        Me.GridItemJard = New DevExpress.XtraGrid.GridControl()
        Me.GridViewItemJard = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabHospitalMovement = New DevExpress.XtraTab.XtraTabPage()
        Me.GridHospitalMovement = New DevExpress.XtraGrid.GridControl()
        Me.GridViewHospitalMovement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelTop = New DevExpress.XtraEditors.PanelControl()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrintMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TopGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TopGroup.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.TxtOpeningCash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSettlementRemaining.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtDifference.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtActualCash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtDifferenceBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtActualBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtExpectedCash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpeningBank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSettlementReceived.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSettlementDelivered.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOperatingDebit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtBankBookBalance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtExpectedBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOperatingCredit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtShiftNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtUser.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpenDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCloseDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCardKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpenNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCloseNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        CType(Me.PanelRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRight.SuspendLayout()
        CType(Me.PrintPaperCombo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShiftToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShiftToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShiftFromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShiftFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShiftSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.TabSummary.SuspendLayout()
        CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabFatora.SuspendLayout()
        CType(Me.GridFatora, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewFatora, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelFatoraAudit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelFatoraAudit.SuspendLayout()
        Me.TabEsalReceipt.SuspendLayout()
        CType(Me.GridEsalReceipt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewEsalReceipt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelEsalAudit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEsalAudit.SuspendLayout()
        Me.TabEsalPayment.SuspendLayout()
        CType(Me.GridEsalPayment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewEsalPayment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabEsalSettlement.SuspendLayout()
        CType(Me.GridEsalSettlement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewEsalSettlement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabSettlement.SuspendLayout()
        CType(Me.GridSettlement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewSettlement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabKhazena.SuspendLayout()
        CType(Me.GridKhazena, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewKhazena, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabBankMovement.SuspendLayout()
        CType(Me.GridBankMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewBankMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabAccountMovement.SuspendLayout()
        CType(Me.GridAccountMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewAccountMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabJournalGroup.SuspendLayout()
        CType(Me.GridJournalGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewJournalGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStockGroup.SuspendLayout()
        CType(Me.GridStockGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewStockGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabItemJard.SuspendLayout()
        CType(Me.GridItemJard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewItemJard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabHospitalMovement.SuspendLayout()
        CType(Me.GridHospitalMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewHospitalMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Size = New System.Drawing.Size(1152, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 871)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(1152, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 871)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1152, 0)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 871)
        '
        'PrintMenu
        '
        Me.PrintMenu.Manager = Me.BarManager1
        Me.PrintMenu.Name = "PrintMenu"
        '
        'TopGroup
        '
        Me.TopGroup.Controls.Add(Me.GroupControl1)
        Me.TopGroup.Controls.Add(Me.LblShiftNo)
        Me.TopGroup.Controls.Add(Me.TxtShiftNo)
        Me.TopGroup.Controls.Add(Me.LblUser)
        Me.TopGroup.Controls.Add(Me.TxtUser)
        Me.TopGroup.Controls.Add(Me.LblKhazena)
        Me.TopGroup.Controls.Add(Me.TxtKhazena)
        Me.TopGroup.Controls.Add(Me.LblOpenDate)
        Me.TopGroup.Controls.Add(Me.TxtOpenDate)
        Me.TopGroup.Controls.Add(Me.LblCloseDate)
        Me.TopGroup.Controls.Add(Me.TxtCloseDate)
        Me.TopGroup.Controls.Add(Me.LblCardKhazena)
        Me.TopGroup.Controls.Add(Me.TxtCardKhazena)
        Me.TopGroup.Controls.Add(Me.LblOpenNote)
        Me.TopGroup.Controls.Add(Me.TxtOpenNote)
        Me.TopGroup.Controls.Add(Me.LblCloseNote)
        Me.TopGroup.Controls.Add(Me.TxtCloseNote)
        Me.TopGroup.Dock = System.Windows.Forms.DockStyle.Right
        Me.TopGroup.Location = New System.Drawing.Point(-1, 0)
        Me.TopGroup.Name = "TopGroup"
        Me.TopGroup.Size = New System.Drawing.Size(1153, 227)
        Me.TopGroup.TabIndex = 0
        Me.TopGroup.Text = "ملخص الوردية"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.TxtOpeningCash)
        Me.GroupControl1.Controls.Add(Me.TxtSettlementRemaining)
        Me.GroupControl1.Controls.Add(Me.LblSettlementRemaining)
        Me.GroupControl1.Controls.Add(Me.TxtDifference)
        Me.GroupControl1.Controls.Add(Me.LblDifference)
        Me.GroupControl1.Controls.Add(Me.TxtActualCash)
        Me.GroupControl1.Controls.Add(Me.LblActualCash)
        Me.GroupControl1.Controls.Add(Me.TxtDifferenceBeforeSettlement)
        Me.GroupControl1.Controls.Add(Me.LblDifferenceBeforeSettlement)
        Me.GroupControl1.Controls.Add(Me.TxtActualBeforeSettlement)
        Me.GroupControl1.Controls.Add(Me.LblActualBeforeSettlement)
        Me.GroupControl1.Controls.Add(Me.TxtExpectedCash)
        Me.GroupControl1.Controls.Add(Me.LblExpectedCash)
        Me.GroupControl1.Controls.Add(Me.LblOpeningBank)
        Me.GroupControl1.Controls.Add(Me.TxtOpeningBank)
        Me.GroupControl1.Controls.Add(Me.LblOpeningCash)
        Me.GroupControl1.Controls.Add(Me.TxtSettlementReceived)
        Me.GroupControl1.Controls.Add(Me.LblSettlementReceived)
        Me.GroupControl1.Controls.Add(Me.LblOperatingDebit)
        Me.GroupControl1.Controls.Add(Me.TxtSettlementDelivered)
        Me.GroupControl1.Controls.Add(Me.TxtOperatingDebit)
        Me.GroupControl1.Controls.Add(Me.LblSettlementDelivered)
        Me.GroupControl1.Controls.Add(Me.LblOperatingCredit)
        Me.GroupControl1.Controls.Add(Me.TxtBankBookBalance)
        Me.GroupControl1.Controls.Add(Me.LblBankBookBalance)
        Me.GroupControl1.Controls.Add(Me.TxtExpectedBeforeSettlement)
        Me.GroupControl1.Controls.Add(Me.TxtOperatingCredit)
        Me.GroupControl1.Controls.Add(Me.LblExpectedBeforeSettlement)
        Me.GroupControl1.Location = New System.Drawing.Point(2, 66)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1151, 105)
        Me.GroupControl1.TabIndex = 41
        Me.GroupControl1.Text = "إحصائيات الوردية"
        '
        'TxtOpeningCash
        '
        Me.TxtOpeningCash.Location = New System.Drawing.Point(991, 26)
        Me.TxtOpeningCash.Name = "TxtOpeningCash"
        Me.TxtOpeningCash.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpeningCash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpeningCash.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpeningCash.Properties.ReadOnly = True
        Me.TxtOpeningCash.Size = New System.Drawing.Size(83, 22)
        Me.TxtOpeningCash.TabIndex = 14
        '
        'TxtSettlementRemaining
        '
        Me.TxtSettlementRemaining.Location = New System.Drawing.Point(10, 64)
        Me.TxtSettlementRemaining.Name = "TxtSettlementRemaining"
        Me.TxtSettlementRemaining.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSettlementRemaining.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSettlementRemaining.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSettlementRemaining.Properties.ReadOnly = True
        Me.TxtSettlementRemaining.Size = New System.Drawing.Size(91, 22)
        Me.TxtSettlementRemaining.TabIndex = 36
        '
        'LblSettlementRemaining
        '
        Me.LblSettlementRemaining.Appearance.Options.UseTextOptions = True
        Me.LblSettlementRemaining.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSettlementRemaining.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSettlementRemaining.Location = New System.Drawing.Point(103, 69)
        Me.LblSettlementRemaining.Name = "LblSettlementRemaining"
        Me.LblSettlementRemaining.Size = New System.Drawing.Size(69, 13)
        Me.LblSettlementRemaining.TabIndex = 35
        Me.LblSettlementRemaining.Text = "باقي المصرف :"
        '
        'TxtDifference
        '
        Me.TxtDifference.Location = New System.Drawing.Point(179, 64)
        Me.TxtDifference.Name = "TxtDifference"
        Me.TxtDifference.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtDifference.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtDifference.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtDifference.Properties.ReadOnly = True
        Me.TxtDifference.Size = New System.Drawing.Size(83, 22)
        Me.TxtDifference.TabIndex = 34
        '
        'LblDifference
        '
        Me.LblDifference.Appearance.Options.UseTextOptions = True
        Me.LblDifference.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblDifference.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblDifference.Location = New System.Drawing.Point(265, 69)
        Me.LblDifference.Name = "LblDifference"
        Me.LblDifference.Size = New System.Drawing.Size(66, 13)
        Me.LblDifference.TabIndex = 33
        Me.LblDifference.Text = "فرق المصرف :"
        '
        'TxtActualCash
        '
        Me.TxtActualCash.Location = New System.Drawing.Point(10, 26)
        Me.TxtActualCash.Name = "TxtActualCash"
        Me.TxtActualCash.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtActualCash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtActualCash.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtActualCash.Properties.ReadOnly = True
        Me.TxtActualCash.Size = New System.Drawing.Size(91, 22)
        Me.TxtActualCash.TabIndex = 32
        '
        'LblActualCash
        '
        Me.LblActualCash.Appearance.Options.UseTextOptions = True
        Me.LblActualCash.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblActualCash.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblActualCash.Location = New System.Drawing.Point(103, 31)
        Me.LblActualCash.Name = "LblActualCash"
        Me.LblActualCash.Size = New System.Drawing.Size(64, 13)
        Me.LblActualCash.TabIndex = 31
        Me.LblActualCash.Text = "باقي الخزينة :"
        '
        'TxtDifferenceBeforeSettlement
        '
        Me.TxtDifferenceBeforeSettlement.Location = New System.Drawing.Point(179, 26)
        Me.TxtDifferenceBeforeSettlement.Name = "TxtDifferenceBeforeSettlement"
        Me.TxtDifferenceBeforeSettlement.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtDifferenceBeforeSettlement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtDifferenceBeforeSettlement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtDifferenceBeforeSettlement.Properties.ReadOnly = True
        Me.TxtDifferenceBeforeSettlement.Size = New System.Drawing.Size(83, 22)
        Me.TxtDifferenceBeforeSettlement.TabIndex = 30
        '
        'LblDifferenceBeforeSettlement
        '
        Me.LblDifferenceBeforeSettlement.Appearance.Options.UseTextOptions = True
        Me.LblDifferenceBeforeSettlement.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblDifferenceBeforeSettlement.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblDifferenceBeforeSettlement.Location = New System.Drawing.Point(265, 31)
        Me.LblDifferenceBeforeSettlement.Name = "LblDifferenceBeforeSettlement"
        Me.LblDifferenceBeforeSettlement.Size = New System.Drawing.Size(61, 13)
        Me.LblDifferenceBeforeSettlement.TabIndex = 29
        Me.LblDifferenceBeforeSettlement.Text = "فرق الخزينة :"
        '
        'TxtActualBeforeSettlement
        '
        Me.TxtActualBeforeSettlement.Location = New System.Drawing.Point(338, 26)
        Me.TxtActualBeforeSettlement.Name = "TxtActualBeforeSettlement"
        Me.TxtActualBeforeSettlement.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtActualBeforeSettlement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtActualBeforeSettlement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtActualBeforeSettlement.Properties.ReadOnly = True
        Me.TxtActualBeforeSettlement.Size = New System.Drawing.Size(83, 22)
        Me.TxtActualBeforeSettlement.TabIndex = 28
        '
        'LblActualBeforeSettlement
        '
        Me.LblActualBeforeSettlement.Appearance.Options.UseTextOptions = True
        Me.LblActualBeforeSettlement.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblActualBeforeSettlement.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblActualBeforeSettlement.Location = New System.Drawing.Point(425, 31)
        Me.LblActualBeforeSettlement.Name = "LblActualBeforeSettlement"
        Me.LblActualBeforeSettlement.Size = New System.Drawing.Size(67, 13)
        Me.LblActualBeforeSettlement.TabIndex = 27
        Me.LblActualBeforeSettlement.Text = "فعلي الخزينة :"
        '
        'TxtExpectedCash
        '
        Me.TxtExpectedCash.Location = New System.Drawing.Point(338, 64)
        Me.TxtExpectedCash.Name = "TxtExpectedCash"
        Me.TxtExpectedCash.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtExpectedCash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtExpectedCash.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtExpectedCash.Properties.ReadOnly = True
        Me.TxtExpectedCash.Size = New System.Drawing.Size(83, 22)
        Me.TxtExpectedCash.TabIndex = 26
        '
        'LblExpectedCash
        '
        Me.LblExpectedCash.Appearance.Options.UseTextOptions = True
        Me.LblExpectedCash.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblExpectedCash.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblExpectedCash.Location = New System.Drawing.Point(425, 69)
        Me.LblExpectedCash.Name = "LblExpectedCash"
        Me.LblExpectedCash.Size = New System.Drawing.Size(72, 13)
        Me.LblExpectedCash.TabIndex = 25
        Me.LblExpectedCash.Text = "فعلي المصرف :"
        '
        'LblOpeningBank
        '
        Me.LblOpeningBank.Appearance.Options.UseTextOptions = True
        Me.LblOpeningBank.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningBank.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningBank.Location = New System.Drawing.Point(1077, 69)
        Me.LblOpeningBank.Name = "LblOpeningBank"
        Me.LblOpeningBank.Size = New System.Drawing.Size(73, 13)
        Me.LblOpeningBank.TabIndex = 42
        Me.LblOpeningBank.Text = "افتتاح المصرف :"
        '
        'TxtOpeningBank
        '
        Me.TxtOpeningBank.Location = New System.Drawing.Point(991, 64)
        Me.TxtOpeningBank.Name = "TxtOpeningBank"
        Me.TxtOpeningBank.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpeningBank.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpeningBank.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpeningBank.Properties.ReadOnly = True
        Me.TxtOpeningBank.Size = New System.Drawing.Size(83, 22)
        Me.TxtOpeningBank.TabIndex = 43
        '
        'LblOpeningCash
        '
        Me.LblOpeningCash.Appearance.Options.UseTextOptions = True
        Me.LblOpeningCash.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningCash.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningCash.Location = New System.Drawing.Point(1077, 31)
        Me.LblOpeningCash.Name = "LblOpeningCash"
        Me.LblOpeningCash.Size = New System.Drawing.Size(61, 13)
        Me.LblOpeningCash.TabIndex = 13
        Me.LblOpeningCash.Text = "افتتاح خزينة :"
        '
        'TxtSettlementReceived
        '
        Me.TxtSettlementReceived.Location = New System.Drawing.Point(665, 64)
        Me.TxtSettlementReceived.Name = "TxtSettlementReceived"
        Me.TxtSettlementReceived.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSettlementReceived.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSettlementReceived.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSettlementReceived.Properties.ReadOnly = True
        Me.TxtSettlementReceived.Size = New System.Drawing.Size(83, 22)
        Me.TxtSettlementReceived.TabIndex = 24
        '
        'LblSettlementReceived
        '
        Me.LblSettlementReceived.Appearance.Options.UseTextOptions = True
        Me.LblSettlementReceived.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSettlementReceived.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSettlementReceived.Location = New System.Drawing.Point(752, 69)
        Me.LblSettlementReceived.Name = "LblSettlementReceived"
        Me.LblSettlementReceived.Size = New System.Drawing.Size(72, 13)
        Me.LblSettlementReceived.TabIndex = 23
        Me.LblSettlementReceived.Text = "صادر المصرف :"
        '
        'LblOperatingDebit
        '
        Me.LblOperatingDebit.Appearance.Options.UseTextOptions = True
        Me.LblOperatingDebit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOperatingDebit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOperatingDebit.Location = New System.Drawing.Point(918, 31)
        Me.LblOperatingDebit.Name = "LblOperatingDebit"
        Me.LblOperatingDebit.Size = New System.Drawing.Size(61, 13)
        Me.LblOperatingDebit.TabIndex = 15
        Me.LblOperatingDebit.Text = "وارد الخزينة :"
        '
        'TxtSettlementDelivered
        '
        Me.TxtSettlementDelivered.Location = New System.Drawing.Point(831, 64)
        Me.TxtSettlementDelivered.Name = "TxtSettlementDelivered"
        Me.TxtSettlementDelivered.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSettlementDelivered.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSettlementDelivered.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSettlementDelivered.Properties.ReadOnly = True
        Me.TxtSettlementDelivered.Size = New System.Drawing.Size(83, 22)
        Me.TxtSettlementDelivered.TabIndex = 22
        '
        'TxtOperatingDebit
        '
        Me.TxtOperatingDebit.Location = New System.Drawing.Point(831, 26)
        Me.TxtOperatingDebit.Name = "TxtOperatingDebit"
        Me.TxtOperatingDebit.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOperatingDebit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOperatingDebit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOperatingDebit.Properties.ReadOnly = True
        Me.TxtOperatingDebit.Size = New System.Drawing.Size(83, 22)
        Me.TxtOperatingDebit.TabIndex = 16
        '
        'LblSettlementDelivered
        '
        Me.LblSettlementDelivered.Appearance.Options.UseTextOptions = True
        Me.LblSettlementDelivered.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSettlementDelivered.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSettlementDelivered.Location = New System.Drawing.Point(918, 69)
        Me.LblSettlementDelivered.Name = "LblSettlementDelivered"
        Me.LblSettlementDelivered.Size = New System.Drawing.Size(66, 13)
        Me.LblSettlementDelivered.TabIndex = 21
        Me.LblSettlementDelivered.Text = "وارد المصرف :"
        '
        'LblOperatingCredit
        '
        Me.LblOperatingCredit.Appearance.Options.UseTextOptions = True
        Me.LblOperatingCredit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOperatingCredit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOperatingCredit.Location = New System.Drawing.Point(752, 31)
        Me.LblOperatingCredit.Name = "LblOperatingCredit"
        Me.LblOperatingCredit.Size = New System.Drawing.Size(67, 13)
        Me.LblOperatingCredit.TabIndex = 17
        Me.LblOperatingCredit.Text = "صادر الخزينة :"
        '
        'TxtBankBookBalance
        '
        Me.TxtBankBookBalance.Location = New System.Drawing.Point(500, 64)
        Me.TxtBankBookBalance.Name = "TxtBankBookBalance"
        Me.TxtBankBookBalance.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtBankBookBalance.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtBankBookBalance.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtBankBookBalance.Properties.ReadOnly = True
        Me.TxtBankBookBalance.Size = New System.Drawing.Size(83, 22)
        Me.TxtBankBookBalance.TabIndex = 44
        '
        'LblBankBookBalance
        '
        Me.LblBankBookBalance.Appearance.Options.UseTextOptions = True
        Me.LblBankBookBalance.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblBankBookBalance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblBankBookBalance.Location = New System.Drawing.Point(586, 69)
        Me.LblBankBookBalance.Name = "LblBankBookBalance"
        Me.LblBankBookBalance.Size = New System.Drawing.Size(75, 13)
        Me.LblBankBookBalance.TabIndex = 45
        Me.LblBankBookBalance.Text = "دفتري المصرف :"
        '
        'TxtExpectedBeforeSettlement
        '
        Me.TxtExpectedBeforeSettlement.Location = New System.Drawing.Point(500, 26)
        Me.TxtExpectedBeforeSettlement.Name = "TxtExpectedBeforeSettlement"
        Me.TxtExpectedBeforeSettlement.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtExpectedBeforeSettlement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtExpectedBeforeSettlement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtExpectedBeforeSettlement.Properties.ReadOnly = True
        Me.TxtExpectedBeforeSettlement.Size = New System.Drawing.Size(83, 22)
        Me.TxtExpectedBeforeSettlement.TabIndex = 20
        '
        'TxtOperatingCredit
        '
        Me.TxtOperatingCredit.Location = New System.Drawing.Point(665, 26)
        Me.TxtOperatingCredit.Name = "TxtOperatingCredit"
        Me.TxtOperatingCredit.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOperatingCredit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOperatingCredit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOperatingCredit.Properties.ReadOnly = True
        Me.TxtOperatingCredit.Size = New System.Drawing.Size(83, 22)
        Me.TxtOperatingCredit.TabIndex = 18
        '
        'LblExpectedBeforeSettlement
        '
        Me.LblExpectedBeforeSettlement.Appearance.Options.UseTextOptions = True
        Me.LblExpectedBeforeSettlement.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblExpectedBeforeSettlement.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblExpectedBeforeSettlement.Location = New System.Drawing.Point(586, 31)
        Me.LblExpectedBeforeSettlement.Name = "LblExpectedBeforeSettlement"
        Me.LblExpectedBeforeSettlement.Size = New System.Drawing.Size(70, 13)
        Me.LblExpectedBeforeSettlement.TabIndex = 19
        Me.LblExpectedBeforeSettlement.Text = "دفتري الخزينة :"
        '
        'LblShiftNo
        '
        Me.LblShiftNo.Appearance.Options.UseTextOptions = True
        Me.LblShiftNo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblShiftNo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblShiftNo.Location = New System.Drawing.Point(1081, 39)
        Me.LblShiftNo.Name = "LblShiftNo"
        Me.LblShiftNo.Size = New System.Drawing.Size(58, 13)
        Me.LblShiftNo.TabIndex = 1
        Me.LblShiftNo.Text = "رقم الوردية :"
        '
        'TxtShiftNo
        '
        Me.TxtShiftNo.Location = New System.Drawing.Point(993, 34)
        Me.TxtShiftNo.Name = "TxtShiftNo"
        Me.TxtShiftNo.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtShiftNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtShiftNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtShiftNo.Properties.ReadOnly = True
        Me.TxtShiftNo.Size = New System.Drawing.Size(84, 22)
        Me.TxtShiftNo.TabIndex = 2
        '
        'LblUser
        '
        Me.LblUser.Appearance.Options.UseTextOptions = True
        Me.LblUser.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblUser.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblUser.Location = New System.Drawing.Point(916, 39)
        Me.LblUser.Name = "LblUser"
        Me.LblUser.Size = New System.Drawing.Size(71, 13)
        Me.LblUser.TabIndex = 3
        Me.LblUser.Text = "اسم المستخدم :"
        '
        'TxtUser
        '
        Me.TxtUser.Location = New System.Drawing.Point(761, 34)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtUser.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtUser.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtUser.Properties.ReadOnly = True
        Me.TxtUser.Size = New System.Drawing.Size(149, 22)
        Me.TxtUser.TabIndex = 4
        '
        'LblKhazena
        '
        Me.LblKhazena.Appearance.Options.UseTextOptions = True
        Me.LblKhazena.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblKhazena.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblKhazena.Location = New System.Drawing.Point(717, 39)
        Me.LblKhazena.Name = "LblKhazena"
        Me.LblKhazena.Size = New System.Drawing.Size(39, 13)
        Me.LblKhazena.TabIndex = 5
        Me.LblKhazena.Text = "الخزينة :"
        '
        'TxtKhazena
        '
        Me.TxtKhazena.Location = New System.Drawing.Point(576, 34)
        Me.TxtKhazena.Name = "TxtKhazena"
        Me.TxtKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtKhazena.Properties.ReadOnly = True
        Me.TxtKhazena.Size = New System.Drawing.Size(135, 22)
        Me.TxtKhazena.TabIndex = 6
        '
        'LblOpenDate
        '
        Me.LblOpenDate.Appearance.Options.UseTextOptions = True
        Me.LblOpenDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpenDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpenDate.Location = New System.Drawing.Point(308, 39)
        Me.LblOpenDate.Name = "LblOpenDate"
        Me.LblOpenDate.Size = New System.Drawing.Size(62, 13)
        Me.LblOpenDate.TabIndex = 7
        Me.LblOpenDate.Text = "توقيت الفتح :"
        '
        'TxtOpenDate
        '
        Me.TxtOpenDate.Location = New System.Drawing.Point(199, 34)
        Me.TxtOpenDate.Name = "TxtOpenDate"
        Me.TxtOpenDate.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpenDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpenDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpenDate.Properties.ReadOnly = True
        Me.TxtOpenDate.Size = New System.Drawing.Size(104, 22)
        Me.TxtOpenDate.TabIndex = 8
        '
        'LblCloseDate
        '
        Me.LblCloseDate.Appearance.Options.UseTextOptions = True
        Me.LblCloseDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblCloseDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCloseDate.Location = New System.Drawing.Point(122, 39)
        Me.LblCloseDate.Name = "LblCloseDate"
        Me.LblCloseDate.Size = New System.Drawing.Size(71, 13)
        Me.LblCloseDate.TabIndex = 9
        Me.LblCloseDate.Text = "توقيت الإقفال :"
        '
        'TxtCloseDate
        '
        Me.TxtCloseDate.Location = New System.Drawing.Point(12, 34)
        Me.TxtCloseDate.Name = "TxtCloseDate"
        Me.TxtCloseDate.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtCloseDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtCloseDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtCloseDate.Properties.ReadOnly = True
        Me.TxtCloseDate.Size = New System.Drawing.Size(104, 22)
        Me.TxtCloseDate.TabIndex = 10
        '
        'LblCardKhazena
        '
        Me.LblCardKhazena.Appearance.Options.UseTextOptions = True
        Me.LblCardKhazena.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblCardKhazena.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCardKhazena.Location = New System.Drawing.Point(526, 39)
        Me.LblCardKhazena.Name = "LblCardKhazena"
        Me.LblCardKhazena.Size = New System.Drawing.Size(44, 13)
        Me.LblCardKhazena.TabIndex = 11
        Me.LblCardKhazena.Text = "المصرف :"
        '
        'TxtCardKhazena
        '
        Me.TxtCardKhazena.Location = New System.Drawing.Point(376, 34)
        Me.TxtCardKhazena.Name = "TxtCardKhazena"
        Me.TxtCardKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtCardKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtCardKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtCardKhazena.Properties.ReadOnly = True
        Me.TxtCardKhazena.Size = New System.Drawing.Size(144, 22)
        Me.TxtCardKhazena.TabIndex = 12
        '
        'LblOpenNote
        '
        Me.LblOpenNote.Appearance.Options.UseTextOptions = True
        Me.LblOpenNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpenNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpenNote.Location = New System.Drawing.Point(1083, 194)
        Me.LblOpenNote.Name = "LblOpenNote"
        Me.LblOpenNote.Size = New System.Drawing.Size(66, 13)
        Me.LblOpenNote.TabIndex = 37
        Me.LblOpenNote.Text = "ملاحظة الفتح :"
        '
        'TxtOpenNote
        '
        Me.TxtOpenNote.Location = New System.Drawing.Point(607, 182)
        Me.TxtOpenNote.Name = "TxtOpenNote"
        Me.TxtOpenNote.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpenNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpenNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpenNote.Properties.ReadOnly = True
        Me.TxtOpenNote.Size = New System.Drawing.Size(470, 36)
        Me.TxtOpenNote.TabIndex = 38
        '
        'LblCloseNote
        '
        Me.LblCloseNote.Appearance.Options.UseTextOptions = True
        Me.LblCloseNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblCloseNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCloseNote.Location = New System.Drawing.Point(524, 194)
        Me.LblCloseNote.Name = "LblCloseNote"
        Me.LblCloseNote.Size = New System.Drawing.Size(75, 13)
        Me.LblCloseNote.TabIndex = 39
        Me.LblCloseNote.Text = "ملاحظة الإقفال :"
        '
        'TxtCloseNote
        '
        Me.TxtCloseNote.Location = New System.Drawing.Point(20, 182)
        Me.TxtCloseNote.Name = "TxtCloseNote"
        Me.TxtCloseNote.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtCloseNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtCloseNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtCloseNote.Properties.ReadOnly = True
        Me.TxtCloseNote.Size = New System.Drawing.Size(498, 36)
        Me.TxtCloseNote.TabIndex = 40
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.ShiftID)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(0, 0)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(59, 48)
        Me.GroupInVisibleField.TabIndex = 0
        Me.GroupInVisibleField.Visible = False
        '
        'ShiftID
        '
        Me.ShiftID.Location = New System.Drawing.Point(10, 10)
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Size = New System.Drawing.Size(35, 13)
        Me.ShiftID.TabIndex = 0
        Me.ShiftID.Text = "ShiftID"
        '
        'BottomPanel
        '
        Me.BottomPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BottomPanel.Controls.Add(Me.PanelRight)
        Me.BottomPanel.Controls.Add(Me.GroupInVisibleField)
        Me.BottomPanel.Controls.Add(Me.BtnPrint)
        Me.BottomPanel.Controls.Add(Me.BtnUnlock)
        Me.BottomPanel.Controls.Add(Me.BtnRefresh)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 823)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(1152, 48)
        Me.BottomPanel.TabIndex = 2
        '
        'PanelRight
        '
        Me.PanelRight.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelRight.Controls.Add(Me.LblPaper)
        Me.PanelRight.Controls.Add(Me.PrintPaperCombo)
        Me.PanelRight.Controls.Add(Me.ShiftToDate)
        Me.PanelRight.Controls.Add(Me.LblToDate)
        Me.PanelRight.Controls.Add(Me.LblShiftSelector)
        Me.PanelRight.Controls.Add(Me.ShiftFromDate)
        Me.PanelRight.Controls.Add(Me.ShiftSelector)
        Me.PanelRight.Controls.Add(Me.LblFromDate)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelRight.Location = New System.Drawing.Point(86, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(853, 48)
        Me.PanelRight.TabIndex = 13
        '
        'LblPaper
        '
        Me.LblPaper.Appearance.Options.UseTextOptions = True
        Me.LblPaper.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPaper.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblPaper.Location = New System.Drawing.Point(815, 17)
        Me.LblPaper.Name = "LblPaper"
        Me.LblPaper.Size = New System.Drawing.Size(32, 13)
        Me.LblPaper.TabIndex = 10
        Me.LblPaper.Text = "الورق :"
        '
        'PrintPaperCombo
        '
        Me.PrintPaperCombo.Location = New System.Drawing.Point(709, 12)
        Me.PrintPaperCombo.Name = "PrintPaperCombo"
        Me.PrintPaperCombo.Properties.Appearance.Options.UseTextOptions = True
        Me.PrintPaperCombo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PrintPaperCombo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PrintPaperCombo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PrintPaperCombo.Properties.Items.AddRange(New Object() {"A4", "A5", "80*80"})
        Me.PrintPaperCombo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PrintPaperCombo.Size = New System.Drawing.Size(100, 22)
        Me.PrintPaperCombo.TabIndex = 11
        '
        'ShiftToDate
        '
        Me.ShiftToDate.EditValue = New Date(2026, 6, 19, 0, 0, 0, 0)
        Me.ShiftToDate.Location = New System.Drawing.Point(11, 12)
        Me.ShiftToDate.Name = "ShiftToDate"
        Me.ShiftToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ShiftToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShiftToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShiftToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ShiftToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ShiftToDate.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.ShiftToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ShiftToDate.Properties.EditFormat.FormatString = "yyyy/MM/dd"
        Me.ShiftToDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ShiftToDate.Properties.Mask.EditMask = "yyyy/MM/dd"
        Me.ShiftToDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ShiftToDate.Size = New System.Drawing.Size(95, 22)
        Me.ShiftToDate.TabIndex = 9
        '
        'LblToDate
        '
        Me.LblToDate.Appearance.Options.UseTextOptions = True
        Me.LblToDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblToDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblToDate.Location = New System.Drawing.Point(111, 17)
        Me.LblToDate.Name = "LblToDate"
        Me.LblToDate.Size = New System.Drawing.Size(22, 13)
        Me.LblToDate.TabIndex = 8
        Me.LblToDate.Text = "إلى :"
        '
        'LblShiftSelector
        '
        Me.LblShiftSelector.Appearance.Options.UseTextOptions = True
        Me.LblShiftSelector.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblShiftSelector.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblShiftSelector.Location = New System.Drawing.Point(626, 17)
        Me.LblShiftSelector.Name = "LblShiftSelector"
        Me.LblShiftSelector.Size = New System.Drawing.Size(46, 13)
        Me.LblShiftSelector.TabIndex = 4
        Me.LblShiftSelector.Text = "الورديات :"
        '
        'ShiftFromDate
        '
        Me.ShiftFromDate.EditValue = New Date(2026, 6, 19, 0, 0, 0, 0)
        Me.ShiftFromDate.Location = New System.Drawing.Point(139, 12)
        Me.ShiftFromDate.Name = "ShiftFromDate"
        Me.ShiftFromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ShiftFromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShiftFromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShiftFromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ShiftFromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ShiftFromDate.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.ShiftFromDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ShiftFromDate.Properties.EditFormat.FormatString = "yyyy/MM/dd"
        Me.ShiftFromDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ShiftFromDate.Properties.Mask.EditMask = "yyyy/MM/dd"
        Me.ShiftFromDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ShiftFromDate.Size = New System.Drawing.Size(95, 22)
        Me.ShiftFromDate.TabIndex = 7
        '
        'ShiftSelector
        '
        Me.ShiftSelector.EditValue = ""
        Me.ShiftSelector.Location = New System.Drawing.Point(240, 12)
        Me.ShiftSelector.Name = "ShiftSelector"
        Me.ShiftSelector.Properties.Appearance.Options.UseTextOptions = True
        Me.ShiftSelector.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShiftSelector.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShiftSelector.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ShiftSelector.Properties.SelectAllItemVisible = False
        Me.ShiftSelector.Properties.SeparatorChar = Global.Microsoft.VisualBasic.ChrW(59)
        Me.ShiftSelector.Size = New System.Drawing.Size(380, 22)
        Me.ShiftSelector.TabIndex = 5
        '
        'LblFromDate
        '
        Me.LblFromDate.Appearance.Options.UseTextOptions = True
        Me.LblFromDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblFromDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblFromDate.Location = New System.Drawing.Point(298, 11)
        Me.LblFromDate.Name = "LblFromDate"
        Me.LblFromDate.Size = New System.Drawing.Size(19, 13)
        Me.LblFromDate.TabIndex = 6
        Me.LblFromDate.Text = "من :"
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Options.UseTextOptions = True
        Me.BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(939, 0)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Size = New System.Drawing.Size(93, 48)
        Me.BtnPrint.TabIndex = 12
        Me.BtnPrint.ToolTip = "طباعة"
        '
        'BtnUnlock
        '
        Me.BtnUnlock.Appearance.Options.UseTextOptions = True
        Me.BtnUnlock.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnUnlock.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnUnlock.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnUnlock.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnUnlock.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnUnlock.Location = New System.Drawing.Point(1032, 0)
        Me.BtnUnlock.Name = "BtnUnlock"
        Me.BtnUnlock.Size = New System.Drawing.Size(60, 48)
        Me.BtnUnlock.TabIndex = 13
        Me.BtnUnlock.ToolTip = "إلغاء قفل وردية"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(1092, 0)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.Size = New System.Drawing.Size(60, 48)
        Me.BtnRefresh.TabIndex = 1
        Me.BtnRefresh.ToolTip = "تحديث التقرير"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 227)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.XtraTabControl1.SelectedTabPage = Me.TabSummary
        Me.XtraTabControl1.Size = New System.Drawing.Size(1152, 596)
        Me.XtraTabControl1.TabIndex = 1
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabSummary, Me.TabFatora, Me.TabEsalReceipt, Me.TabHospitalMovement, Me.TabEsalPayment, Me.TabEsalSettlement, Me.TabSettlement, Me.TabKhazena, Me.TabBankMovement, Me.TabAccountMovement, Me.TabJournalGroup, Me.TabStockGroup, Me.TabItemJard})
        '
        'TabSummary
        '
        Me.TabSummary.Controls.Add(Me.GridSummary)
        Me.TabSummary.ImageOptions.SvgImage = LoadSvg(resources, "TabSummarySvg")
        Me.TabSummary.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabSummary.Name = "TabSummary"
        Me.TabSummary.Size = New System.Drawing.Size(1150, 570)
        Me.TabSummary.Text = "الملخص المالي"
        '
        'GridSummary
        '
        Me.GridSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSummary.Location = New System.Drawing.Point(0, 0)
        Me.GridSummary.MainView = Me.GridViewSummary
        Me.GridSummary.Name = "GridSummary"
        Me.GridSummary.Size = New System.Drawing.Size(1150, 570)
        Me.GridSummary.TabIndex = 0
        Me.GridSummary.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewSummary})
        '
        'GridViewSummary
        '
        Me.GridViewSummary.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewSummary.GridControl = Me.GridSummary
        Me.GridViewSummary.Name = "GridViewSummary"
        Me.GridViewSummary.OptionsBehavior.Editable = False
        Me.GridViewSummary.OptionsBehavior.ReadOnly = True
        Me.GridViewSummary.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewSummary.OptionsView.ShowAutoFilterRow = True
        Me.GridViewSummary.OptionsView.ShowFooter = True
        '
        'TabFatora
        '
        Me.TabFatora.Controls.Add(Me.GridFatora)
        Me.TabFatora.Controls.Add(Me.PanelFatoraAudit)
        Me.TabFatora.ImageOptions.SvgImage = LoadSvg(resources, "TabInvoicesSvg")
        Me.TabFatora.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabFatora.Name = "TabFatora"
        Me.TabFatora.Size = New System.Drawing.Size(1150, 570)
        Me.TabFatora.Text = "حركة الفواتير"
        '
        'GridFatora
        '
        Me.GridFatora.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridFatora.Location = New System.Drawing.Point(0, 28)
        Me.GridFatora.MainView = Me.GridViewFatora
        Me.GridFatora.Name = "GridFatora"
        Me.GridFatora.Size = New System.Drawing.Size(1150, 542)
        Me.GridFatora.TabIndex = 0
        Me.GridFatora.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewFatora})
        '
        'GridViewFatora
        '
        Me.GridViewFatora.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewFatora.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewFatora.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewFatora.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewFatora.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewFatora.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewFatora.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewFatora.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewFatora.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewFatora.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewFatora.GridControl = Me.GridFatora
        Me.GridViewFatora.Name = "GridViewFatora"
        Me.GridViewFatora.OptionsBehavior.Editable = False
        Me.GridViewFatora.OptionsBehavior.ReadOnly = True
        Me.GridViewFatora.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewFatora.OptionsView.ShowAutoFilterRow = True
        Me.GridViewFatora.OptionsView.ShowFooter = True
        '
        'PanelFatoraAudit
        '
        Me.PanelFatoraAudit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelFatoraAudit.Controls.Add(Me.BtnFatoraPending)
        Me.PanelFatoraAudit.Controls.Add(Me.BtnFatoraDeleted)
        Me.PanelFatoraAudit.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFatoraAudit.Location = New System.Drawing.Point(0, 0)
        Me.PanelFatoraAudit.Name = "PanelFatoraAudit"
        Me.PanelFatoraAudit.Size = New System.Drawing.Size(1150, 28)
        Me.PanelFatoraAudit.TabIndex = 1
        '
        'BtnFatoraPending
        '
        Me.BtnFatoraPending.Appearance.Options.UseTextOptions = True
        Me.BtnFatoraPending.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnFatoraPending.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnFatoraPending.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnFatoraPending.ImageOptions.Image = CType(resources.GetObject("BtnFatoraPending.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFatoraPending.Location = New System.Drawing.Point(922, 0)
        Me.BtnFatoraPending.Name = "BtnFatoraPending"
        Me.BtnFatoraPending.Size = New System.Drawing.Size(114, 28)
        Me.BtnFatoraPending.TabIndex = 1
        Me.BtnFatoraPending.Text = "الحركات المعلقة"
        '
        'BtnFatoraDeleted
        '
        Me.BtnFatoraDeleted.Appearance.Options.UseTextOptions = True
        Me.BtnFatoraDeleted.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnFatoraDeleted.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnFatoraDeleted.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnFatoraDeleted.ImageOptions.Image = CType(resources.GetObject("BtnFatoraDeleted.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFatoraDeleted.Location = New System.Drawing.Point(1036, 0)
        Me.BtnFatoraDeleted.Name = "BtnFatoraDeleted"
        Me.BtnFatoraDeleted.Size = New System.Drawing.Size(114, 28)
        Me.BtnFatoraDeleted.TabIndex = 0
        Me.BtnFatoraDeleted.Text = "الحركات المحذوفة"
        '
        'TabEsalReceipt
        '
        Me.TabEsalReceipt.Controls.Add(Me.GridEsalReceipt)
        Me.TabEsalReceipt.Controls.Add(Me.PanelEsalAudit)
        Me.TabEsalReceipt.ImageOptions.SvgImage = LoadSvg(resources, "TabReceiptsSvg")
        Me.TabEsalReceipt.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabEsalReceipt.Name = "TabEsalReceipt"
        Me.TabEsalReceipt.Size = New System.Drawing.Size(1150, 570)
        Me.TabEsalReceipt.Text = "حركة الإيصالات"
        '
        'GridEsalReceipt
        '
        Me.GridEsalReceipt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridEsalReceipt.Location = New System.Drawing.Point(0, 28)
        Me.GridEsalReceipt.MainView = Me.GridViewEsalReceipt
        Me.GridEsalReceipt.Name = "GridEsalReceipt"
        Me.GridEsalReceipt.Size = New System.Drawing.Size(1150, 542)
        Me.GridEsalReceipt.TabIndex = 0
        Me.GridEsalReceipt.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewEsalReceipt})
        '
        'GridViewEsalReceipt
        '
        Me.GridViewEsalReceipt.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewEsalReceipt.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalReceipt.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalReceipt.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewEsalReceipt.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalReceipt.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalReceipt.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewEsalReceipt.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalReceipt.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalReceipt.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewEsalReceipt.GridControl = Me.GridEsalReceipt
        Me.GridViewEsalReceipt.Name = "GridViewEsalReceipt"
        Me.GridViewEsalReceipt.OptionsBehavior.Editable = False
        Me.GridViewEsalReceipt.OptionsBehavior.ReadOnly = True
        Me.GridViewEsalReceipt.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewEsalReceipt.OptionsView.ShowAutoFilterRow = True
        Me.GridViewEsalReceipt.OptionsView.ShowFooter = True
        '
        'PanelEsalAudit
        '
        Me.PanelEsalAudit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelEsalAudit.Controls.Add(Me.BtnEsalPending)
        Me.PanelEsalAudit.Controls.Add(Me.BtnEsalDeleted)
        Me.PanelEsalAudit.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEsalAudit.Location = New System.Drawing.Point(0, 0)
        Me.PanelEsalAudit.Name = "PanelEsalAudit"
        Me.PanelEsalAudit.Size = New System.Drawing.Size(1150, 28)
        Me.PanelEsalAudit.TabIndex = 1
        '
        'BtnEsalPending
        '
        Me.BtnEsalPending.Appearance.Options.UseTextOptions = True
        Me.BtnEsalPending.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnEsalPending.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnEsalPending.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnEsalPending.ImageOptions.Image = CType(resources.GetObject("BtnEsalPending.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnEsalPending.Location = New System.Drawing.Point(922, 0)
        Me.BtnEsalPending.Name = "BtnEsalPending"
        Me.BtnEsalPending.Size = New System.Drawing.Size(114, 28)
        Me.BtnEsalPending.TabIndex = 1
        Me.BtnEsalPending.Text = "الحركات المعلقة"
        '
        'BtnEsalDeleted
        '
        Me.BtnEsalDeleted.Appearance.Options.UseTextOptions = True
        Me.BtnEsalDeleted.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnEsalDeleted.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnEsalDeleted.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnEsalDeleted.ImageOptions.Image = CType(resources.GetObject("BtnEsalDeleted.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnEsalDeleted.Location = New System.Drawing.Point(1036, 0)
        Me.BtnEsalDeleted.Name = "BtnEsalDeleted"
        Me.BtnEsalDeleted.Size = New System.Drawing.Size(114, 28)
        Me.BtnEsalDeleted.TabIndex = 0
        Me.BtnEsalDeleted.Text = "الحركات المحذوفة"
        '
        'TabEsalPayment
        '
        Me.TabEsalPayment.Controls.Add(Me.GridEsalPayment)
        Me.TabEsalPayment.ImageOptions.SvgImage = LoadSvg(resources, "TabUsersSvg")
        Me.TabEsalPayment.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabEsalPayment.Name = "TabEsalPayment"
        Me.TabEsalPayment.PageVisible = False
        Me.TabEsalPayment.Size = New System.Drawing.Size(1150, 570)
        Me.TabEsalPayment.Text = "حركة المستخدمين"
        '
        'GridEsalPayment
        '
        Me.GridEsalPayment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridEsalPayment.Location = New System.Drawing.Point(0, 0)
        Me.GridEsalPayment.MainView = Me.GridViewEsalPayment
        Me.GridEsalPayment.Name = "GridEsalPayment"
        Me.GridEsalPayment.Size = New System.Drawing.Size(1150, 570)
        Me.GridEsalPayment.TabIndex = 0
        Me.GridEsalPayment.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewEsalPayment})
        '
        'GridViewEsalPayment
        '
        Me.GridViewEsalPayment.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewEsalPayment.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalPayment.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalPayment.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewEsalPayment.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalPayment.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalPayment.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewEsalPayment.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalPayment.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalPayment.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewEsalPayment.GridControl = Me.GridEsalPayment
        Me.GridViewEsalPayment.Name = "GridViewEsalPayment"
        Me.GridViewEsalPayment.OptionsBehavior.Editable = False
        Me.GridViewEsalPayment.OptionsBehavior.ReadOnly = True
        Me.GridViewEsalPayment.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewEsalPayment.OptionsView.ShowAutoFilterRow = True
        Me.GridViewEsalPayment.OptionsView.ShowFooter = True
        '
        'TabEsalSettlement
        '
        Me.TabEsalSettlement.Controls.Add(Me.GridEsalSettlement)
        Me.TabEsalSettlement.ImageOptions.SvgImage = LoadSvg(resources, "TabIncomeSummarySvg")
        Me.TabEsalSettlement.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabEsalSettlement.Name = "TabEsalSettlement"
        Me.TabEsalSettlement.PageVisible = False
        Me.TabEsalSettlement.Size = New System.Drawing.Size(1150, 570)
        Me.TabEsalSettlement.Text = "ملخص الدخل"
        '
        'GridEsalSettlement
        '
        Me.GridEsalSettlement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridEsalSettlement.Location = New System.Drawing.Point(0, 0)
        Me.GridEsalSettlement.MainView = Me.GridViewEsalSettlement
        Me.GridEsalSettlement.Name = "GridEsalSettlement"
        Me.GridEsalSettlement.Size = New System.Drawing.Size(1150, 570)
        Me.GridEsalSettlement.TabIndex = 0
        Me.GridEsalSettlement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewEsalSettlement})
        '
        'GridViewEsalSettlement
        '
        Me.GridViewEsalSettlement.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewEsalSettlement.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalSettlement.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalSettlement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewEsalSettlement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalSettlement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalSettlement.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewEsalSettlement.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewEsalSettlement.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewEsalSettlement.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewEsalSettlement.GridControl = Me.GridEsalSettlement
        Me.GridViewEsalSettlement.Name = "GridViewEsalSettlement"
        Me.GridViewEsalSettlement.OptionsBehavior.Editable = False
        Me.GridViewEsalSettlement.OptionsBehavior.ReadOnly = True
        Me.GridViewEsalSettlement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewEsalSettlement.OptionsView.ShowAutoFilterRow = True
        Me.GridViewEsalSettlement.OptionsView.ShowFooter = True
        '
        'TabSettlement
        '
        Me.TabSettlement.Controls.Add(Me.GridSettlement)
        Me.TabSettlement.ImageOptions.SvgImage = LoadSvg(resources, "TabSettlementSvg")
        Me.TabSettlement.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabSettlement.Name = "TabSettlement"
        Me.TabSettlement.Size = New System.Drawing.Size(1150, 570)
        Me.TabSettlement.Text = "تحليل تسوية الخزينة"
        '
        'GridSettlement
        '
        Me.GridSettlement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSettlement.Location = New System.Drawing.Point(0, 0)
        Me.GridSettlement.MainView = Me.GridViewSettlement
        Me.GridSettlement.Name = "GridSettlement"
        Me.GridSettlement.Size = New System.Drawing.Size(1150, 570)
        Me.GridSettlement.TabIndex = 0
        Me.GridSettlement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewSettlement})
        '
        'GridViewSettlement
        '
        Me.GridViewSettlement.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewSettlement.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSettlement.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSettlement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewSettlement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSettlement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSettlement.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewSettlement.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSettlement.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSettlement.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewSettlement.GridControl = Me.GridSettlement
        Me.GridViewSettlement.Name = "GridViewSettlement"
        Me.GridViewSettlement.OptionsBehavior.Editable = False
        Me.GridViewSettlement.OptionsBehavior.ReadOnly = True
        Me.GridViewSettlement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewSettlement.OptionsView.ShowAutoFilterRow = True
        Me.GridViewSettlement.OptionsView.ShowFooter = True
        '
        'TabKhazena
        '
        Me.TabKhazena.Controls.Add(Me.GridKhazena)
        Me.TabKhazena.ImageOptions.SvgImage = LoadSvg(resources, "TabCashboxSvg")
        Me.TabKhazena.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabKhazena.Name = "TabKhazena"
        Me.TabKhazena.Size = New System.Drawing.Size(1150, 570)
        Me.TabKhazena.Text = "حركة الخزينة"
        '
        'GridKhazena
        '
        Me.GridKhazena.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridKhazena.Location = New System.Drawing.Point(0, 0)
        Me.GridKhazena.MainView = Me.GridViewKhazena
        Me.GridKhazena.Name = "GridKhazena"
        Me.GridKhazena.Size = New System.Drawing.Size(1150, 570)
        Me.GridKhazena.TabIndex = 0
        Me.GridKhazena.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewKhazena})
        '
        'GridViewKhazena
        '
        Me.GridViewKhazena.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewKhazena.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewKhazena.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewKhazena.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewKhazena.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewKhazena.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewKhazena.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewKhazena.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewKhazena.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewKhazena.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewKhazena.GridControl = Me.GridKhazena
        Me.GridViewKhazena.Name = "GridViewKhazena"
        Me.GridViewKhazena.OptionsBehavior.Editable = False
        Me.GridViewKhazena.OptionsBehavior.ReadOnly = True
        Me.GridViewKhazena.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewKhazena.OptionsView.ShowAutoFilterRow = True
        Me.GridViewKhazena.OptionsView.ShowFooter = True
        '
        'TabBankMovement
        '
        Me.TabBankMovement.Controls.Add(Me.GridBankMovement)
        Me.TabBankMovement.ImageOptions.SvgImage = LoadSvg(resources, "TabBankSvg")
        Me.TabBankMovement.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabBankMovement.Name = "TabBankMovement"
        Me.TabBankMovement.Size = New System.Drawing.Size(1150, 570)
        Me.TabBankMovement.Text = "حركة المصرف"
        '
        'GridBankMovement
        '
        Me.GridBankMovement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridBankMovement.Location = New System.Drawing.Point(0, 0)
        Me.GridBankMovement.MainView = Me.GridViewBankMovement
        Me.GridBankMovement.Name = "GridBankMovement"
        Me.GridBankMovement.Size = New System.Drawing.Size(1150, 570)
        Me.GridBankMovement.TabIndex = 0
        Me.GridBankMovement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewBankMovement})
        '
        'GridViewBankMovement
        '
        Me.GridViewBankMovement.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewBankMovement.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewBankMovement.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewBankMovement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewBankMovement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewBankMovement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewBankMovement.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewBankMovement.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewBankMovement.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewBankMovement.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewBankMovement.GridControl = Me.GridBankMovement
        Me.GridViewBankMovement.Name = "GridViewBankMovement"
        Me.GridViewBankMovement.OptionsBehavior.Editable = False
        Me.GridViewBankMovement.OptionsBehavior.ReadOnly = True
        Me.GridViewBankMovement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewBankMovement.OptionsView.ShowAutoFilterRow = True
        Me.GridViewBankMovement.OptionsView.ShowFooter = True
        '
        'TabAccountMovement
        '
        Me.TabAccountMovement.Controls.Add(Me.GridAccountMovement)
        Me.TabAccountMovement.ImageOptions.SvgImage = LoadSvg(resources, "TabAccountMovementSvg")
        Me.TabAccountMovement.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabAccountMovement.Name = "TabAccountMovement"
        Me.TabAccountMovement.Size = New System.Drawing.Size(1150, 570)
        Me.TabAccountMovement.Text = "حركة الحسابات"
        '
        'GridAccountMovement
        '
        Me.GridAccountMovement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridAccountMovement.Location = New System.Drawing.Point(0, 0)
        Me.GridAccountMovement.MainView = Me.GridViewAccountMovement
        Me.GridAccountMovement.Name = "GridAccountMovement"
        Me.GridAccountMovement.Size = New System.Drawing.Size(1150, 570)
        Me.GridAccountMovement.TabIndex = 0
        Me.GridAccountMovement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewAccountMovement})
        '
        'GridViewAccountMovement
        '
        Me.GridViewAccountMovement.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewAccountMovement.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccountMovement.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccountMovement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewAccountMovement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccountMovement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccountMovement.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewAccountMovement.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccountMovement.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccountMovement.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewAccountMovement.GridControl = Me.GridAccountMovement
        Me.GridViewAccountMovement.Name = "GridViewAccountMovement"
        Me.GridViewAccountMovement.OptionsBehavior.Editable = False
        Me.GridViewAccountMovement.OptionsBehavior.ReadOnly = True
        Me.GridViewAccountMovement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewAccountMovement.OptionsView.ShowAutoFilterRow = True
        Me.GridViewAccountMovement.OptionsView.ShowFooter = True
        '
        'TabJournalGroup
        '
        Me.TabJournalGroup.Controls.Add(Me.GridJournalGroup)
        Me.TabJournalGroup.ImageOptions.SvgImage = LoadSvg(resources, "TabJournalSvg")
        Me.TabJournalGroup.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabJournalGroup.Name = "TabJournalGroup"
        Me.TabJournalGroup.Size = New System.Drawing.Size(1150, 570)
        Me.TabJournalGroup.Text = "الحركة اليومية المجمعة"
        '
        'GridJournalGroup
        '
        Me.GridJournalGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridJournalGroup.Location = New System.Drawing.Point(0, 0)
        Me.GridJournalGroup.MainView = Me.GridViewJournalGroup
        Me.GridJournalGroup.Name = "GridJournalGroup"
        Me.GridJournalGroup.Size = New System.Drawing.Size(1150, 570)
        Me.GridJournalGroup.TabIndex = 0
        Me.GridJournalGroup.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewJournalGroup})
        '
        'GridViewJournalGroup
        '
        Me.GridViewJournalGroup.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewJournalGroup.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewJournalGroup.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewJournalGroup.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewJournalGroup.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewJournalGroup.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewJournalGroup.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewJournalGroup.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewJournalGroup.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewJournalGroup.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewJournalGroup.GridControl = Me.GridJournalGroup
        Me.GridViewJournalGroup.Name = "GridViewJournalGroup"
        Me.GridViewJournalGroup.OptionsBehavior.Editable = False
        Me.GridViewJournalGroup.OptionsBehavior.ReadOnly = True
        Me.GridViewJournalGroup.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewJournalGroup.OptionsView.ShowAutoFilterRow = True
        Me.GridViewJournalGroup.OptionsView.ShowFooter = True
        '
        'TabStockGroup
        '
        Me.TabStockGroup.Controls.Add(Me.GridStockGroup)
        Me.TabStockGroup.ImageOptions.SvgImage = LoadSvg(resources, "TabInventorySvg")
        Me.TabStockGroup.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabStockGroup.Name = "TabStockGroup"
        Me.TabStockGroup.Size = New System.Drawing.Size(1150, 570)
        Me.TabStockGroup.Text = "حركة المخزون المجمعة"
        '
        'GridStockGroup
        '
        Me.GridStockGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridStockGroup.Location = New System.Drawing.Point(0, 0)
        Me.GridStockGroup.MainView = Me.GridViewStockGroup
        Me.GridStockGroup.Name = "GridStockGroup"
        Me.GridStockGroup.Size = New System.Drawing.Size(1150, 570)
        Me.GridStockGroup.TabIndex = 0
        Me.GridStockGroup.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewStockGroup})
        '
        'GridViewStockGroup
        '
        Me.GridViewStockGroup.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewStockGroup.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStockGroup.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStockGroup.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewStockGroup.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStockGroup.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStockGroup.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewStockGroup.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStockGroup.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStockGroup.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewStockGroup.GridControl = Me.GridStockGroup
        Me.GridViewStockGroup.Name = "GridViewStockGroup"
        Me.GridViewStockGroup.OptionsBehavior.Editable = False
        Me.GridViewStockGroup.OptionsBehavior.ReadOnly = True
        Me.GridViewStockGroup.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewStockGroup.OptionsView.ShowAutoFilterRow = True
        Me.GridViewStockGroup.OptionsView.ShowFooter = True
        '
        'TabItemJard
        '
        Me.TabItemJard.Controls.Add(Me.GridItemJard)
        Me.TabItemJard.ImageOptions.SvgImage = LoadSvg(resources, "TabStocktakingSvg")
        Me.TabItemJard.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabItemJard.Name = "TabItemJard"
        Me.TabItemJard.Size = New System.Drawing.Size(1150, 570)
        Me.TabItemJard.Text = "تسويات جردية"
        '
        'GridItemJard
        '
        Me.GridItemJard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridItemJard.Location = New System.Drawing.Point(0, 0)
        Me.GridItemJard.MainView = Me.GridViewItemJard
        Me.GridItemJard.Name = "GridItemJard"
        Me.GridItemJard.Size = New System.Drawing.Size(1150, 570)
        Me.GridItemJard.TabIndex = 0
        Me.GridItemJard.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewItemJard})
        '
        'GridViewItemJard
        '
        Me.GridViewItemJard.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewItemJard.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewItemJard.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewItemJard.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewItemJard.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewItemJard.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewItemJard.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewItemJard.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewItemJard.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewItemJard.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewItemJard.GridControl = Me.GridItemJard
        Me.GridViewItemJard.Name = "GridViewItemJard"
        Me.GridViewItemJard.OptionsBehavior.Editable = False
        Me.GridViewItemJard.OptionsBehavior.ReadOnly = True
        Me.GridViewItemJard.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewItemJard.OptionsView.ShowAutoFilterRow = True
        Me.GridViewItemJard.OptionsView.ShowFooter = True
        '
        'TabHospitalMovement
        '
        Me.TabHospitalMovement.Controls.Add(Me.GridHospitalMovement)
        Me.TabHospitalMovement.ImageOptions.SvgImage = LoadSvg(resources, "TabHospitalSvg")
        Me.TabHospitalMovement.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabHospitalMovement.Name = "TabHospitalMovement"
        Me.TabHospitalMovement.Size = New System.Drawing.Size(1150, 570)
        Me.TabHospitalMovement.Text = "حركة المستشفى"
        '
        'GridHospitalMovement
        '
        Me.GridHospitalMovement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridHospitalMovement.Location = New System.Drawing.Point(0, 0)
        Me.GridHospitalMovement.MainView = Me.GridViewHospitalMovement
        Me.GridHospitalMovement.Name = "GridHospitalMovement"
        Me.GridHospitalMovement.Size = New System.Drawing.Size(1150, 570)
        Me.GridHospitalMovement.TabIndex = 0
        Me.GridHospitalMovement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewHospitalMovement})
        '
        'GridViewHospitalMovement
        '
        Me.GridViewHospitalMovement.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewHospitalMovement.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewHospitalMovement.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewHospitalMovement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewHospitalMovement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewHospitalMovement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewHospitalMovement.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewHospitalMovement.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewHospitalMovement.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewHospitalMovement.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewHospitalMovement.GridControl = Me.GridHospitalMovement
        Me.GridViewHospitalMovement.Name = "GridViewHospitalMovement"
        Me.GridViewHospitalMovement.OptionsBehavior.Editable = False
        Me.GridViewHospitalMovement.OptionsBehavior.ReadOnly = True
        Me.GridViewHospitalMovement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewHospitalMovement.OptionsView.ShowAutoFilterRow = True
        Me.GridViewHospitalMovement.OptionsView.ShowFooter = True
        '
        'PanelTop
        '
        Me.PanelTop.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelTop.Controls.Add(Me.TopGroup)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(1152, 227)
        Me.PanelTop.TabIndex = 10
        '
        'FrmShiftAnalysis
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1152, 871)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.Name = "FrmShiftAnalysis"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تحليل وردية"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrintMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TopGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TopGroup.ResumeLayout(False)
        Me.TopGroup.PerformLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.TxtOpeningCash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSettlementRemaining.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtDifference.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtActualCash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtDifferenceBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtActualBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtExpectedCash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpeningBank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSettlementReceived.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSettlementDelivered.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOperatingDebit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtBankBookBalance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtExpectedBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOperatingCredit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtShiftNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtUser.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpenDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCloseDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCardKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpenNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCloseNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        CType(Me.PanelRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRight.ResumeLayout(False)
        Me.PanelRight.PerformLayout()
        CType(Me.PrintPaperCombo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShiftToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShiftToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShiftFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShiftFromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShiftSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.TabSummary.ResumeLayout(False)
        CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabFatora.ResumeLayout(False)
        CType(Me.GridFatora, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewFatora, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelFatoraAudit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelFatoraAudit.ResumeLayout(False)
        Me.TabEsalReceipt.ResumeLayout(False)
        CType(Me.GridEsalReceipt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewEsalReceipt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelEsalAudit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEsalAudit.ResumeLayout(False)
        Me.TabEsalPayment.ResumeLayout(False)
        CType(Me.GridEsalPayment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewEsalPayment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabEsalSettlement.ResumeLayout(False)
        CType(Me.GridEsalSettlement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewEsalSettlement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabSettlement.ResumeLayout(False)
        CType(Me.GridSettlement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewSettlement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabKhazena.ResumeLayout(False)
        CType(Me.GridKhazena, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewKhazena, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabBankMovement.ResumeLayout(False)
        CType(Me.GridBankMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewBankMovement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabAccountMovement.ResumeLayout(False)
        CType(Me.GridAccountMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewAccountMovement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabJournalGroup.ResumeLayout(False)
        CType(Me.GridJournalGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewJournalGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStockGroup.ResumeLayout(False)
        CType(Me.GridStockGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewStockGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabItemJard.ResumeLayout(False)
        CType(Me.GridItemJard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewItemJard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabHospitalMovement.ResumeLayout(False)
        CType(Me.GridHospitalMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewHospitalMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
