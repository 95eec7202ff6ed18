<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmShiftClose
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmShiftClose))
        Me.MainGroup = New DevExpress.XtraEditors.GroupControl()
        Me.GroupAccountClose = New DevExpress.XtraEditors.GroupControl()
        Me.GridAccountClose = New DevExpress.XtraGrid.GridControl()
        Me.GridViewAccountClose = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RepositoryItemSettlementTree = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.TxtShiftNo = New DevExpress.XtraEditors.TextEdit()
        Me.LblShiftNo = New DevExpress.XtraEditors.LabelControl()
        Me.TxtExpectedCash = New DevExpress.XtraEditors.TextEdit()
        Me.LblExpectedCash = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOpeningBank = New DevExpress.XtraEditors.TextEdit()
        Me.LblOpeningBank = New DevExpress.XtraEditors.LabelControl()
        Me.LblUser = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSettlementReceived = New DevExpress.XtraEditors.TextEdit()
        Me.TxtUser = New DevExpress.XtraEditors.TextEdit()
        Me.LblSettlementReceived = New DevExpress.XtraEditors.LabelControl()
        Me.LblKhazena = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSettlementDelivered = New DevExpress.XtraEditors.TextEdit()
        Me.TxtKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.LblSettlementDelivered = New DevExpress.XtraEditors.LabelControl()
        Me.LblCardKhazena = New DevExpress.XtraEditors.LabelControl()
        Me.TxtExpectedBeforeSettlement = New DevExpress.XtraEditors.TextEdit()
        Me.TxtCardKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.LblExpectedBeforeSettlement = New DevExpress.XtraEditors.LabelControl()
        Me.LblOpeningCash = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOperatingCredit = New DevExpress.XtraEditors.TextEdit()
        Me.TxtOpeningCash = New DevExpress.XtraEditors.TextEdit()
        Me.LblOperatingCredit = New DevExpress.XtraEditors.LabelControl()
        Me.LblOperatingDebit = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOperatingDebit = New DevExpress.XtraEditors.TextEdit()
        Me.BottomPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainGroup.SuspendLayout()
        CType(Me.GroupAccountClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupAccountClose.SuspendLayout()
        CType(Me.GridAccountClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewAccountClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSettlementTree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.TxtShiftNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtExpectedCash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpeningBank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSettlementReceived.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtUser.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSettlementDelivered.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtExpectedBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCardKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOperatingCredit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpeningCash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOperatingDebit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainGroup
        '
        Me.MainGroup.Controls.Add(Me.GroupAccountClose)
        Me.MainGroup.Controls.Add(Me.GroupControl1)
        Me.MainGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainGroup.Name = "MainGroup"
        Me.MainGroup.Size = New System.Drawing.Size(1021, 572)
        Me.MainGroup.TabIndex = 0
        Me.MainGroup.Text = "مطابقة الوردية"
        '
        'GroupAccountClose
        '
        Me.GroupAccountClose.Controls.Add(Me.GridAccountClose)
        Me.GroupAccountClose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupAccountClose.Location = New System.Drawing.Point(2, 154)
        Me.GroupAccountClose.Name = "GroupAccountClose"
        Me.GroupAccountClose.Size = New System.Drawing.Size(1017, 416)
        Me.GroupAccountClose.TabIndex = 44
        Me.GroupAccountClose.Text = "إقفال حسابات الخزائن والمصارف"
        '
        'GridAccountClose
        '
        Me.GridAccountClose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridAccountClose.Location = New System.Drawing.Point(2, 22)
        Me.GridAccountClose.MainView = Me.GridViewAccountClose
        Me.GridAccountClose.Name = "GridAccountClose"
        Me.GridAccountClose.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemSettlementTree})
        Me.GridAccountClose.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GridAccountClose.Size = New System.Drawing.Size(1013, 392)
        Me.GridAccountClose.TabIndex = 0
        Me.GridAccountClose.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewAccountClose})
        '
        'GridViewAccountClose
        '
        Me.GridViewAccountClose.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewAccountClose.Appearance.HeaderPanel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewAccountClose.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewAccountClose.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccountClose.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccountClose.Appearance.FooterPanel.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.GridViewAccountClose.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewAccountClose.Appearance.GroupRow.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewAccountClose.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewAccountClose.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewAccountClose.Appearance.Row.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.GridViewAccountClose.Appearance.Row.Options.UseFont = True
        Me.GridViewAccountClose.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccountClose.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccountClose.ColumnPanelRowHeight = 30
        Me.GridViewAccountClose.GridControl = Me.GridAccountClose
        Me.GridViewAccountClose.Name = "GridViewAccountClose"
        Me.GridViewAccountClose.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewAccountClose.OptionsView.ColumnAutoWidth = False
        Me.GridViewAccountClose.OptionsView.ShowAutoFilterRow = True
        Me.GridViewAccountClose.OptionsView.ShowFooter = True
        Me.GridViewAccountClose.OptionsView.ShowGroupPanel = False
        Me.GridViewAccountClose.RowHeight = 26
        '
        'RepositoryItemSettlementTree
        '
        Me.RepositoryItemSettlementTree.AutoHeight = False
        Me.RepositoryItemSettlementTree.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.RepositoryItemSettlementTree.Name = "RepositoryItemSettlementTree"
        Me.RepositoryItemSettlementTree.ReadOnly = True
        Me.RepositoryItemSettlementTree.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.TxtShiftNo)
        Me.GroupControl1.Controls.Add(Me.LblShiftNo)
        Me.GroupControl1.Controls.Add(Me.TxtExpectedCash)
        Me.GroupControl1.Controls.Add(Me.LblExpectedCash)
        Me.GroupControl1.Controls.Add(Me.TxtOpeningBank)
        Me.GroupControl1.Controls.Add(Me.LblOpeningBank)
        Me.GroupControl1.Controls.Add(Me.LblUser)
        Me.GroupControl1.Controls.Add(Me.TxtSettlementReceived)
        Me.GroupControl1.Controls.Add(Me.TxtUser)
        Me.GroupControl1.Controls.Add(Me.LblSettlementReceived)
        Me.GroupControl1.Controls.Add(Me.LblKhazena)
        Me.GroupControl1.Controls.Add(Me.TxtSettlementDelivered)
        Me.GroupControl1.Controls.Add(Me.TxtKhazena)
        Me.GroupControl1.Controls.Add(Me.LblSettlementDelivered)
        Me.GroupControl1.Controls.Add(Me.LblCardKhazena)
        Me.GroupControl1.Controls.Add(Me.TxtExpectedBeforeSettlement)
        Me.GroupControl1.Controls.Add(Me.TxtCardKhazena)
        Me.GroupControl1.Controls.Add(Me.LblExpectedBeforeSettlement)
        Me.GroupControl1.Controls.Add(Me.LblOpeningCash)
        Me.GroupControl1.Controls.Add(Me.TxtOperatingCredit)
        Me.GroupControl1.Controls.Add(Me.TxtOpeningCash)
        Me.GroupControl1.Controls.Add(Me.LblOperatingCredit)
        Me.GroupControl1.Controls.Add(Me.LblOperatingDebit)
        Me.GroupControl1.Controls.Add(Me.TxtOperatingDebit)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(2, 22)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1017, 132)
        Me.GroupControl1.TabIndex = 40
        Me.GroupControl1.Text = "بيانات الوردية"
        '
        'TxtShiftNo
        '
        Me.TxtShiftNo.Location = New System.Drawing.Point(772, 30)
        Me.TxtShiftNo.Name = "TxtShiftNo"
        Me.TxtShiftNo.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtShiftNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtShiftNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtShiftNo.Properties.ReadOnly = True
        Me.TxtShiftNo.Size = New System.Drawing.Size(160, 22)
        Me.TxtShiftNo.TabIndex = 1
        '
        'LblShiftNo
        '
        Me.LblShiftNo.Appearance.Options.UseTextOptions = True
        Me.LblShiftNo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblShiftNo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblShiftNo.Location = New System.Drawing.Point(938, 35)
        Me.LblShiftNo.Name = "LblShiftNo"
        Me.LblShiftNo.Size = New System.Drawing.Size(58, 13)
        Me.LblShiftNo.TabIndex = 0
        Me.LblShiftNo.Text = "رقم الوردية :"
        '
        'TxtExpectedCash
        '
        Me.TxtExpectedCash.Location = New System.Drawing.Point(15, 97)
        Me.TxtExpectedCash.Name = "TxtExpectedCash"
        Me.TxtExpectedCash.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtExpectedCash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtExpectedCash.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtExpectedCash.Properties.ReadOnly = True
        Me.TxtExpectedCash.Size = New System.Drawing.Size(160, 22)
        Me.TxtExpectedCash.TabIndex = 19
        '
        'LblExpectedCash
        '
        Me.LblExpectedCash.Appearance.Options.UseTextOptions = True
        Me.LblExpectedCash.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblExpectedCash.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblExpectedCash.Location = New System.Drawing.Point(181, 102)
        Me.LblExpectedCash.Name = "LblExpectedCash"
        Me.LblExpectedCash.Size = New System.Drawing.Size(103, 13)
        Me.LblExpectedCash.TabIndex = 18
        Me.LblExpectedCash.Text = "رصيد دفتري المصرف :"
        '
        'TxtOpeningBank
        '
        Me.TxtOpeningBank.Location = New System.Drawing.Point(772, 97)
        Me.TxtOpeningBank.Name = "TxtOpeningBank"
        Me.TxtOpeningBank.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpeningBank.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpeningBank.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpeningBank.Properties.ReadOnly = True
        Me.TxtOpeningBank.Size = New System.Drawing.Size(160, 22)
        Me.TxtOpeningBank.TabIndex = 45
        '
        'LblOpeningBank
        '
        Me.LblOpeningBank.Appearance.Options.UseTextOptions = True
        Me.LblOpeningBank.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningBank.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningBank.Location = New System.Drawing.Point(938, 102)
        Me.LblOpeningBank.Name = "LblOpeningBank"
        Me.LblOpeningBank.Size = New System.Drawing.Size(73, 13)
        Me.LblOpeningBank.TabIndex = 44
        Me.LblOpeningBank.Text = "افتتاح المصرف :"
        '
        'LblUser
        '
        Me.LblUser.Appearance.Options.UseTextOptions = True
        Me.LblUser.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblUser.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblUser.Location = New System.Drawing.Point(700, 35)
        Me.LblUser.Name = "LblUser"
        Me.LblUser.Size = New System.Drawing.Size(50, 13)
        Me.LblUser.TabIndex = 2
        Me.LblUser.Text = "المستخدم :"
        '
        'TxtSettlementReceived
        '
        Me.TxtSettlementReceived.Location = New System.Drawing.Point(290, 97)
        Me.TxtSettlementReceived.Name = "TxtSettlementReceived"
        Me.TxtSettlementReceived.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSettlementReceived.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSettlementReceived.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSettlementReceived.Properties.ReadOnly = True
        Me.TxtSettlementReceived.Size = New System.Drawing.Size(160, 22)
        Me.TxtSettlementReceived.TabIndex = 17
        '
        'TxtUser
        '
        Me.TxtUser.Location = New System.Drawing.Point(534, 30)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtUser.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtUser.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtUser.Properties.ReadOnly = True
        Me.TxtUser.Size = New System.Drawing.Size(160, 22)
        Me.TxtUser.TabIndex = 3
        '
        'LblSettlementReceived
        '
        Me.LblSettlementReceived.Appearance.Options.UseTextOptions = True
        Me.LblSettlementReceived.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSettlementReceived.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSettlementReceived.Location = New System.Drawing.Point(456, 102)
        Me.LblSettlementReceived.Name = "LblSettlementReceived"
        Me.LblSettlementReceived.Size = New System.Drawing.Size(72, 13)
        Me.LblSettlementReceived.TabIndex = 16
        Me.LblSettlementReceived.Text = "صادر المصرف :"
        '
        'LblKhazena
        '
        Me.LblKhazena.Appearance.Options.UseTextOptions = True
        Me.LblKhazena.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblKhazena.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblKhazena.Location = New System.Drawing.Point(456, 35)
        Me.LblKhazena.Name = "LblKhazena"
        Me.LblKhazena.Size = New System.Drawing.Size(39, 13)
        Me.LblKhazena.TabIndex = 4
        Me.LblKhazena.Text = "الخزينة :"
        '
        'TxtSettlementDelivered
        '
        Me.TxtSettlementDelivered.Location = New System.Drawing.Point(534, 97)
        Me.TxtSettlementDelivered.Name = "TxtSettlementDelivered"
        Me.TxtSettlementDelivered.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSettlementDelivered.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSettlementDelivered.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSettlementDelivered.Properties.ReadOnly = True
        Me.TxtSettlementDelivered.Size = New System.Drawing.Size(160, 22)
        Me.TxtSettlementDelivered.TabIndex = 15
        '
        'TxtKhazena
        '
        Me.TxtKhazena.Location = New System.Drawing.Point(290, 30)
        Me.TxtKhazena.Name = "TxtKhazena"
        Me.TxtKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtKhazena.Properties.ReadOnly = True
        Me.TxtKhazena.Size = New System.Drawing.Size(160, 22)
        Me.TxtKhazena.TabIndex = 5
        '
        'LblSettlementDelivered
        '
        Me.LblSettlementDelivered.Appearance.Options.UseTextOptions = True
        Me.LblSettlementDelivered.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSettlementDelivered.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSettlementDelivered.Location = New System.Drawing.Point(700, 102)
        Me.LblSettlementDelivered.Name = "LblSettlementDelivered"
        Me.LblSettlementDelivered.Size = New System.Drawing.Size(66, 13)
        Me.LblSettlementDelivered.TabIndex = 14
        Me.LblSettlementDelivered.Text = "وارد المصرف :"
        '
        'LblCardKhazena
        '
        Me.LblCardKhazena.Appearance.Options.UseTextOptions = True
        Me.LblCardKhazena.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblCardKhazena.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCardKhazena.Location = New System.Drawing.Point(181, 35)
        Me.LblCardKhazena.Name = "LblCardKhazena"
        Me.LblCardKhazena.Size = New System.Drawing.Size(83, 13)
        Me.LblCardKhazena.TabIndex = 30
        Me.LblCardKhazena.Text = "المصرف/البطاقة :"
        '
        'TxtExpectedBeforeSettlement
        '
        Me.TxtExpectedBeforeSettlement.Location = New System.Drawing.Point(15, 69)
        Me.TxtExpectedBeforeSettlement.Name = "TxtExpectedBeforeSettlement"
        Me.TxtExpectedBeforeSettlement.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtExpectedBeforeSettlement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtExpectedBeforeSettlement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtExpectedBeforeSettlement.Properties.ReadOnly = True
        Me.TxtExpectedBeforeSettlement.Size = New System.Drawing.Size(160, 22)
        Me.TxtExpectedBeforeSettlement.TabIndex = 13
        '
        'TxtCardKhazena
        '
        Me.TxtCardKhazena.Location = New System.Drawing.Point(15, 30)
        Me.TxtCardKhazena.Name = "TxtCardKhazena"
        Me.TxtCardKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtCardKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtCardKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtCardKhazena.Properties.ReadOnly = True
        Me.TxtCardKhazena.Size = New System.Drawing.Size(160, 22)
        Me.TxtCardKhazena.TabIndex = 31
        '
        'LblExpectedBeforeSettlement
        '
        Me.LblExpectedBeforeSettlement.Appearance.Options.UseTextOptions = True
        Me.LblExpectedBeforeSettlement.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblExpectedBeforeSettlement.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblExpectedBeforeSettlement.Location = New System.Drawing.Point(181, 74)
        Me.LblExpectedBeforeSettlement.Name = "LblExpectedBeforeSettlement"
        Me.LblExpectedBeforeSettlement.Size = New System.Drawing.Size(98, 13)
        Me.LblExpectedBeforeSettlement.TabIndex = 12
        Me.LblExpectedBeforeSettlement.Text = "رصيد دفتري الخزينة :"
        '
        'LblOpeningCash
        '
        Me.LblOpeningCash.Appearance.Options.UseTextOptions = True
        Me.LblOpeningCash.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningCash.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningCash.Location = New System.Drawing.Point(938, 74)
        Me.LblOpeningCash.Name = "LblOpeningCash"
        Me.LblOpeningCash.Size = New System.Drawing.Size(68, 13)
        Me.LblOpeningCash.TabIndex = 6
        Me.LblOpeningCash.Text = "افتتاح الخزينة :"
        '
        'TxtOperatingCredit
        '
        Me.TxtOperatingCredit.Location = New System.Drawing.Point(290, 69)
        Me.TxtOperatingCredit.Name = "TxtOperatingCredit"
        Me.TxtOperatingCredit.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOperatingCredit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOperatingCredit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOperatingCredit.Properties.ReadOnly = True
        Me.TxtOperatingCredit.Size = New System.Drawing.Size(160, 22)
        Me.TxtOperatingCredit.TabIndex = 11
        '
        'TxtOpeningCash
        '
        Me.TxtOpeningCash.Location = New System.Drawing.Point(772, 69)
        Me.TxtOpeningCash.Name = "TxtOpeningCash"
        Me.TxtOpeningCash.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpeningCash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpeningCash.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpeningCash.Properties.ReadOnly = True
        Me.TxtOpeningCash.Size = New System.Drawing.Size(160, 22)
        Me.TxtOpeningCash.TabIndex = 7
        '
        'LblOperatingCredit
        '
        Me.LblOperatingCredit.Appearance.Options.UseTextOptions = True
        Me.LblOperatingCredit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOperatingCredit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOperatingCredit.Location = New System.Drawing.Point(456, 74)
        Me.LblOperatingCredit.Name = "LblOperatingCredit"
        Me.LblOperatingCredit.Size = New System.Drawing.Size(67, 13)
        Me.LblOperatingCredit.TabIndex = 10
        Me.LblOperatingCredit.Text = "صادر الخزينة :"
        '
        'LblOperatingDebit
        '
        Me.LblOperatingDebit.Appearance.Options.UseTextOptions = True
        Me.LblOperatingDebit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOperatingDebit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOperatingDebit.Location = New System.Drawing.Point(700, 74)
        Me.LblOperatingDebit.Name = "LblOperatingDebit"
        Me.LblOperatingDebit.Size = New System.Drawing.Size(61, 13)
        Me.LblOperatingDebit.TabIndex = 8
        Me.LblOperatingDebit.Text = "وارد الخزينة :"
        '
        'TxtOperatingDebit
        '
        Me.TxtOperatingDebit.Location = New System.Drawing.Point(534, 69)
        Me.TxtOperatingDebit.Name = "TxtOperatingDebit"
        Me.TxtOperatingDebit.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOperatingDebit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOperatingDebit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOperatingDebit.Properties.ReadOnly = True
        Me.TxtOperatingDebit.Size = New System.Drawing.Size(160, 22)
        Me.TxtOperatingDebit.TabIndex = 9
        '
        'BottomPanel
        '
        Me.BottomPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BottomPanel.Controls.Add(Me.BtnSave)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 572)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(1021, 48)
        Me.BottomPanel.TabIndex = 1
        '
        'BtnSave
        '
        Me.BtnSave.Appearance.Options.UseTextOptions = True
        Me.BtnSave.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnSave.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(961, 0)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(60, 48)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "ينشئ تسوية الخزينة والمصرف تلقائياً ثم يقفل الوردية."
        '
        'FrmShiftClose
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(1021, 620)
        Me.Controls.Add(Me.MainGroup)
        Me.Controls.Add(Me.BottomPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmShiftClose"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إقفال وردية"
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainGroup.ResumeLayout(False)
        CType(Me.GroupAccountClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupAccountClose.ResumeLayout(False)
        CType(Me.GridAccountClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewAccountClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSettlementTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.TxtShiftNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtExpectedCash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpeningBank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSettlementReceived.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtUser.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSettlementDelivered.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtExpectedBeforeSettlement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCardKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOperatingCredit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpeningCash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOperatingDebit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblShiftNo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtShiftNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtUser As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblKhazena As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtKhazena As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCardKhazena As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtCardKhazena As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOpeningCash As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtOpeningCash As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOpeningBank As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtOpeningBank As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOperatingDebit As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtOperatingDebit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOperatingCredit As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtOperatingCredit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblExpectedBeforeSettlement As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtExpectedBeforeSettlement As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblSettlementDelivered As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtSettlementDelivered As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblSettlementReceived As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtSettlementReceived As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblExpectedCash As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtExpectedCash As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BottomPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupAccountClose As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridAccountClose As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewAccountClose As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RepositoryItemSettlementTree As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
End Class
