Partial Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSearchTree))
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel2 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel3 = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom2 = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop2 = New DevExpress.XtraEditors.SidePanel()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNumDoted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeLevel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOtherBalances = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCurrID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarShowAllTree = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.BtnMoreResults = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAllAccounts = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelSearchStatus = New DevExpress.XtraEditors.LabelControl()
        Me.SearchStatusGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.LinkSubLedgerSetup = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.SearchFooterGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnAddTreeName = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSearch = New DevExpress.XtraEditors.TextEdit()
        Me.SideSubLedger = New DevExpress.XtraEditors.SidePanel()
        Me.LabelSubLedger = New DevExpress.XtraEditors.LabelControl()
        Me.SubLedgerControl = New DevExpress.XtraEditors.LookUpEdit()
        Me.SubLedgerHint = New DevExpress.XtraEditors.LabelControl()
        Me.SubLedgerGrid = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        Me.SearchFooterGrid.SuspendLayout()
        CType(Me.TxtSearch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideSubLedger.SuspendLayout()
        Me.SubLedgerGrid.SuspendLayout()
        CType(Me.SubLedgerControl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SidePanel1
        '
        Me.SidePanel1.AllowResize = False
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel1.Location = New System.Drawing.Point(640, 2)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(8, 396)
        Me.SidePanel1.TabIndex = 67
        '
        'SidePanel2
        '
        Me.SidePanel2.AllowResize = False
        Me.SidePanel2.BorderThickness = 0
        Me.SidePanel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanel2.Location = New System.Drawing.Point(0, 2)
        Me.SidePanel2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel2.Name = "SidePanel2"
        Me.SidePanel2.Size = New System.Drawing.Size(8, 396)
        Me.SidePanel2.TabIndex = 66
        '
        'SidePanel3
        '
        Me.SidePanel3.AllowResize = False
        Me.SidePanel3.BorderThickness = 0
        Me.SidePanel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel3.Location = New System.Drawing.Point(3, 396)
        Me.SidePanel3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel3.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SidePanel3.Name = "SidePanel3"
        Me.SidePanel3.Size = New System.Drawing.Size(637, 2)
        Me.SidePanel3.TabIndex = 65
        '
        'SideBottom2
        '
        Me.SideBottom2.AllowResize = False
        Me.SideBottom2.BorderThickness = 0
        Me.SideBottom2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom2.Location = New System.Drawing.Point(0, 398)
        Me.SideBottom2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom2.Name = "SideBottom2"
        Me.SideBottom2.Size = New System.Drawing.Size(643, 2)
        Me.SideBottom2.TabIndex = 69
        '
        'SideTop2
        '
        Me.SideTop2.AllowResize = False
        Me.SideTop2.BorderThickness = 0
        Me.SideTop2.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop2.Location = New System.Drawing.Point(0, 0)
        Me.SideTop2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop2.Name = "SideTop2"
        Me.SideTop2.Size = New System.Drawing.Size(643, 2)
        Me.SideTop2.TabIndex = 70
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colTreeID, Me.colTreeParentID, Me.colTreeNum, Me.colTreeNumDoted, Me.colTreeName, Me.colTreeType, Me.colTreeLevel, Me.colTreeMelsavel, Me.colOtherBalances, Me.colTreeParentName, Me.colTreeCurrID})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupFormat = "[#image]{1} {2}"
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsFind.FindNullPrompt = "أدخل رقـم أو اسـم الـحسـاب للـبـحـث..."
        Me.GridView1.ColumnPanelRowHeight = 28
        Me.GridView1.RowHeight = 25
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colTreeID
        '
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.MinWidth = 16
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeID.OptionsColumn.AllowMove = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.OptionsColumn.ReadOnly = True
        Me.colTreeID.Width = 64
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
        Me.colTreeParentID.MinWidth = 16
        Me.colTreeParentID.Name = "colTreeParentID"
        Me.colTreeParentID.OptionsColumn.AllowFocus = False
        Me.colTreeParentID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeParentID.OptionsColumn.AllowMove = False
        Me.colTreeParentID.OptionsColumn.AllowShowHide = False
        Me.colTreeParentID.OptionsColumn.ReadOnly = True
        Me.colTreeParentID.Width = 37
        '
        'colTreeNum
        '
        Me.colTreeNum.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.Caption = "رقـم الـحسـاب"
        Me.colTreeNum.FieldName = "TreeNum"
        Me.colTreeNum.MaxWidth = 80
        Me.colTreeNum.MinWidth = 80
        Me.colTreeNum.Name = "colTreeNum"
        Me.colTreeNum.OptionsColumn.AllowFocus = False
        Me.colTreeNum.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeNum.OptionsColumn.AllowMove = False
        Me.colTreeNum.OptionsColumn.AllowShowHide = False
        Me.colTreeNum.OptionsColumn.ReadOnly = True
        Me.colTreeNum.Width = 80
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
        Me.colTreeNumDoted.MinWidth = 17
        Me.colTreeNumDoted.Name = "colTreeNumDoted"
        Me.colTreeNumDoted.OptionsColumn.AllowFocus = False
        Me.colTreeNumDoted.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeNumDoted.OptionsColumn.AllowMove = False
        Me.colTreeNumDoted.OptionsColumn.AllowShowHide = False
        Me.colTreeNumDoted.OptionsColumn.ReadOnly = True
        Me.colTreeNumDoted.Width = 81
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسـم الـحسـاب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 16
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeName.OptionsColumn.AllowMove = False
        Me.colTreeName.OptionsColumn.AllowShowHide = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 2
        Me.colTreeName.Width = 308
        '
        'colTreeType
        '
        Me.colTreeType.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeType.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeType.Caption = "نـوع الـحسـاب"
        Me.colTreeType.FieldName = "TreeType"
        Me.colTreeType.MinWidth = 80
        Me.colTreeType.Name = "colTreeType"
        Me.colTreeType.OptionsColumn.AllowFocus = False
        Me.colTreeType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeType.OptionsColumn.AllowMove = False
        Me.colTreeType.OptionsColumn.AllowShowHide = False
        Me.colTreeType.OptionsColumn.ReadOnly = True
        Me.colTreeType.Visible = True
        Me.colTreeType.VisibleIndex = 0
        Me.colTreeType.Width = 80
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
        Me.colTreeLevel.MinWidth = 17
        Me.colTreeLevel.Name = "colTreeLevel"
        Me.colTreeLevel.OptionsColumn.AllowFocus = False
        Me.colTreeLevel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeLevel.OptionsColumn.AllowMove = False
        Me.colTreeLevel.OptionsColumn.AllowShowHide = False
        Me.colTreeLevel.OptionsColumn.ReadOnly = True
        Me.colTreeLevel.Width = 64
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
        Me.colTreeMelsavel.FieldName = ScopedBalanceColumn
        Me.colTreeMelsavel.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colTreeMelsavel.DisplayFormat.FormatString = "n3"
        Me.colTreeMelsavel.MinWidth = 110
        Me.colTreeMelsavel.Name = "colTreeMelsavel"
        Me.colTreeMelsavel.OptionsColumn.AllowFocus = False
        Me.colTreeMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeMelsavel.OptionsColumn.AllowMove = False
        Me.colTreeMelsavel.OptionsColumn.AllowShowHide = False
        Me.colTreeMelsavel.OptionsColumn.ReadOnly = True
        Me.colTreeMelsavel.Visible = True
        Me.colTreeMelsavel.VisibleIndex = 3
        Me.colTreeMelsavel.Width = 110
        '
        'colOtherBalances
        '
        Me.colOtherBalances.AppearanceCell.ForeColor = System.Drawing.SystemColors.GrayText
        Me.colOtherBalances.AppearanceCell.Options.UseForeColor = True
        Me.colOtherBalances.AppearanceCell.Options.UseTextOptions = True
        Me.colOtherBalances.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOtherBalances.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colOtherBalances.AppearanceHeader.Options.UseTextOptions = True
        Me.colOtherBalances.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOtherBalances.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colOtherBalances.Caption = "أرصدة أخرى"
        Me.colOtherBalances.FieldName = OtherBalancesColumn
        Me.colOtherBalances.MinWidth = 90
        Me.colOtherBalances.Name = "colOtherBalances"
        Me.colOtherBalances.OptionsColumn.AllowFocus = False
        Me.colOtherBalances.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colOtherBalances.OptionsColumn.AllowMove = False
        Me.colOtherBalances.OptionsColumn.AllowShowHide = False
        Me.colOtherBalances.OptionsColumn.ReadOnly = True
        Me.colOtherBalances.ToolTip = "لهذا الحساب رصيد آخر خارج المعروض: فرع آخر أو عملة أخرى أو مشروع أو مركز تكلفة"
        Me.colOtherBalances.Width = 110
        '
        'colTreeParentName
        '
        Me.colTreeParentName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.Caption = "الحساب الرئيسي"
        Me.colTreeParentName.FieldName = "TreeParentName"
        Me.colTreeParentName.MinWidth = 110
        Me.colTreeParentName.Name = "colTreeParentName"
        Me.colTreeParentName.OptionsColumn.AllowFocus = False
        Me.colTreeParentName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeParentName.OptionsColumn.AllowMove = False
        Me.colTreeParentName.OptionsColumn.AllowShowHide = False
        Me.colTreeParentName.OptionsColumn.ReadOnly = True
        Me.colTreeParentName.Visible = True
        Me.colTreeParentName.VisibleIndex = 1
        Me.colTreeParentName.Width = 110
        '
        'colTreeCurrID
        '
        Me.colTreeCurrID.Caption = "TreeCurrID"
        Me.colTreeCurrID.FieldName = "TreeCurrID"
        Me.colTreeCurrID.Name = "colTreeCurrID"
        Me.colTreeCurrID.OptionsColumn.AllowFocus = False
        Me.colTreeCurrID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeCurrID.OptionsColumn.AllowMove = False
        Me.colTreeCurrID.OptionsColumn.AllowShowHide = False
        Me.colTreeCurrID.OptionsColumn.ReadOnly = True
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(3, 2)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(637, 394)
        Me.GridControl1.TabIndex = 68
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'btn_cancel
        '
        Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_cancel.Location = New System.Drawing.Point(315, LargeSearchGridRowAutoHeightLimit)
        Me.btn_cancel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(64, 18)
        Me.btn_cancel.TabIndex = 71
        Me.btn_cancel.Text = "btn_cancel"
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarShowAllTree, Me.BarTreeMelsavel})
        Me.BarManager1.MaxItemId = 9
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.barDockControlTop.Size = New System.Drawing.Size(643, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 435)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.barDockControlBottom.Size = New System.Drawing.Size(643, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 435)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(643, 0)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 435)
        '
        'BarShowAllTree
        '
        Me.BarShowAllTree.Caption = "عرض كـل الحسـابات"
        Me.BarShowAllTree.Id = 7
        Me.BarShowAllTree.ImageOptions.SvgImage = CType(resources.GetObject("BarShowAllTree.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarShowAllTree.Name = "BarShowAllTree"
        '
        'BarTreeMelsavel
        '
        Me.BarTreeMelsavel.Caption = "عرض رصيد الحساب"
        Me.BarTreeMelsavel.Id = 8
        Me.BarTreeMelsavel.ImageOptions.SvgImage = CType(resources.GetObject("BarTreeMelsavel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarTreeMelsavel.Name = "BarTreeMelsavel"
        '
        'PopupMenu1
        '
        Me.PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarTreeMelsavel)})
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'SideBottom
        '
        Me.SideBottom.Controls.Add(Me.SearchFooterGrid)
        Me.SideBottom.AllowResize = False
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 400)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(643, 76)
        Me.SideBottom.TabIndex = 72
        '
        'BtnMoreResults
        '
        Me.BtnMoreResults.MinimumSize = New System.Drawing.Size(110, 0)
        Me.BtnMoreResults.Name = "BtnMoreResults"
        Me.BtnMoreResults.Text = "عرض المزيد"
        Me.BtnMoreResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnMoreResults.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BtnMoreResults.Visible = True
        Me.BtnMoreResults.Enabled = False
        Me.BtnMoreResults.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnMoreResults.ImageOptions.SvgImage = CType(resources.GetObject("BtnMoreResults.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnMoreResults.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnMoreResults.ToolTip = "تحميل نتائج إضافية ضمن نطاق البحث الحالي"
        Me.BtnMoreResults.TabIndex = 171
        '
        'BtnAllAccounts
        '
        Me.BtnAllAccounts.Name = "BtnAllAccounts"
        Me.BtnAllAccounts.Text = "كل الحسابات"
        Me.BtnAllAccounts.AutoSize = True
        Me.BtnAllAccounts.MinimumSize = New System.Drawing.Size(126, 0)
        Me.BtnAllAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAllAccounts.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.BtnAllAccounts.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAllAccounts.ImageOptions.SvgImage = CType(resources.GetObject("BtnAllAccounts.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAllAccounts.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnAllAccounts.ToolTip = "عرض كل الحسابات المسموح بها ضمن قيود هذا المستند"
        Me.BtnAllAccounts.Visible = False
        '
        'LabelSearchStatus
        '
        Me.LabelSearchStatus.Name = "LabelSearchStatus"
        Me.LabelSearchStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSearchStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelSearchStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSearchStatus.Appearance.Options.UseTextOptions = True
        Me.LabelSearchStatus.Text = "النتائج المعروضة: 0"
        '
        'SearchStatusGrid (moved into SearchFooterGrid row 1)
        '
        Me.SearchStatusGrid.Name = "SearchStatusGrid"
        Me.SearchStatusGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchStatusGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchStatusGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchStatusGrid.ColumnCount = 3
        Me.SearchStatusGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchStatusGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SearchStatusGrid.RowCount = 1
        Me.SearchStatusGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchStatusGrid.Controls.Add(Me.LabelSearchStatus, 0, 0)
        Me.SearchStatusGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SearchStatusGrid.Controls.Add(Me.LinkSubLedgerSetup, 1, 0)
        '
        'LinkSubLedgerSetup
        '
        Me.LinkSubLedgerSetup.Name = "LinkSubLedgerSetup"
        Me.LinkSubLedgerSetup.Text = "إعداد الأستاذ المساعد"
        Me.LinkSubLedgerSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkSubLedgerSetup.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.LinkSubLedgerSetup.Visible = False
        '
        'SearchFooterGrid
        '
        Me.SearchFooterGrid.ColumnCount = 4
        Me.SearchFooterGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.SearchFooterGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchFooterGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.SearchFooterGrid.Controls.Add(Me.LabelControl12, 0, 0)
        Me.SearchFooterGrid.Controls.Add(Me.TxtSearch, 1, 0)
        Me.SearchFooterGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 122.0!))
        Me.SearchFooterGrid.Controls.Add(Me.BtnAddTreeName, 2, 0)
        Me.SearchFooterGrid.Controls.Add(Me.BtnMoreResults, 3, 0)
        Me.SearchFooterGrid.Controls.Add(Me.SearchStatusGrid, 0, 1)
        Me.SearchFooterGrid.SetColumnSpan(Me.SearchStatusGrid, 4)
        Me.SearchFooterGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchFooterGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchFooterGrid.Name = "SearchFooterGrid"
        Me.SearchFooterGrid.Padding = New System.Windows.Forms.Padding(8, 6, 8, 6)
        Me.SearchFooterGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchFooterGrid.RowCount = 2
        Me.SearchFooterGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.SearchFooterGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchFooterGrid.TabIndex = 0
        '
        'BtnAddTreeName
        '
        Me.BtnAddTreeName.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddTreeName.Appearance.Options.UseFont = True
        Me.BtnAddTreeName.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnAddTreeName.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddTreeName.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddTreeName.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddTreeName.Location = New System.Drawing.Point(113, 6)
        Me.BtnAddTreeName.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddTreeName.Name = "BtnAddTreeName"
        Me.BtnAddTreeName.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddTreeName.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddTreeName.Size = New System.Drawing.Size(32, 32)
        Me.BtnAddTreeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAddTreeName.TabIndex = 170
        Me.BtnAddTreeName.TabStop = False
        Me.BtnAddTreeName.ToolTip = "إضافة حسـاب (F2)"
        '
        'LabelControl12
        '
        Me.LabelControl12.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl12.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl12.Appearance.Options.UseFont = True
        Me.LabelControl12.Appearance.Options.UseTextOptions = True
        Me.LabelControl12.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl12.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl12.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelControl12.Location = New System.Drawing.Point(518, 8)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(114, 19)
        Me.LabelControl12.TabIndex = 168
        Me.LabelControl12.Text = "بـحـث :"
        '
        'TxtSearch
        '
        Me.TxtSearch.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TxtSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSearch.EditValue = ""
        Me.TxtSearch.Properties.AutoHeight = False
        Me.TxtSearch.Location = New System.Drawing.Point(111, 5)
        Me.TxtSearch.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TxtSearch.Name = "TxtSearch"
        Me.TxtSearch.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TxtSearch.Properties.Appearance.Options.UseFont = True
        Me.TxtSearch.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSearch.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.TxtSearch.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSearch.Size = New System.Drawing.Size(401, 24)
        Me.TxtSearch.TabIndex = 167
        Me.TxtSearch.TabStop = True
        '
        'SideSubLedger
        '
        Me.SideSubLedger.Controls.Add(Me.SubLedgerGrid)
        Me.SideSubLedger.AllowResize = False
        Me.SideSubLedger.BorderThickness = 0
        Me.SideSubLedger.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideSubLedger.Location = New System.Drawing.Point(0, 2)
        Me.SideSubLedger.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideSubLedger.Name = "SideSubLedger"
        Me.SideSubLedger.Size = New System.Drawing.Size(643, 60)
        Me.SideSubLedger.TabIndex = 73
        Me.SideSubLedger.Visible = False
        '
        'SubLedgerGrid
        '
        Me.SubLedgerGrid.ColumnCount = 3
        Me.SubLedgerGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.SubLedgerGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SubLedgerGrid.Controls.Add(Me.LabelSubLedger, 0, 0)
        Me.SubLedgerGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SubLedgerGrid.Controls.Add(Me.SubLedgerControl, 1, 0)
        Me.SubLedgerGrid.Controls.Add(Me.BtnAllAccounts, 2, 0)
        Me.SubLedgerGrid.Controls.Add(Me.SubLedgerHint, 0, 1)
        Me.SubLedgerGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubLedgerGrid.Location = New System.Drawing.Point(0, 0)
        Me.SubLedgerGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.SubLedgerGrid.Name = "SubLedgerGrid"
        Me.SubLedgerGrid.Padding = New System.Windows.Forms.Padding(8, 6, 8, 6)
        Me.SubLedgerGrid.RowCount = 2
        Me.SubLedgerGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.SubLedgerGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.SubLedgerGrid.Size = New System.Drawing.Size(643, 60)
        Me.SubLedgerGrid.TabIndex = 174
        Me.SubLedgerGrid.SetColumnSpan(Me.SubLedgerHint, 3)
        '
        'LabelSubLedger
        '
        Me.LabelSubLedger.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelSubLedger.Appearance.Options.UseFont = True
        Me.LabelSubLedger.Appearance.Options.UseTextOptions = True
        Me.LabelSubLedger.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelSubLedger.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSubLedger.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelSubLedger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSubLedger.Location = New System.Drawing.Point(518, 4)
        Me.LabelSubLedger.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.LabelSubLedger.Name = "LabelSubLedger"
        Me.LabelSubLedger.Size = New System.Drawing.Size(114, 30)
        Me.LabelSubLedger.TabIndex = 171
        Me.LabelSubLedger.Text = "الحساب الإجمالي :"
        '
        'SubLedgerControl
        '
        Me.SubLedgerControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubLedgerControl.Location = New System.Drawing.Point(111, 8)
        Me.SubLedgerControl.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SubLedgerControl.Name = "SubLedgerControl"
        Me.SubLedgerControl.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SubLedgerControl.Properties.Appearance.Options.UseFont = True
        Me.SubLedgerControl.Properties.Appearance.Options.UseTextOptions = True
        Me.SubLedgerControl.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SubLedgerControl.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SubLedgerControl.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TypeCaption", "النوع", 90), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AccountName", "الحساب / المجموعة", 270)})
        Me.SubLedgerControl.Properties.DisplayMember = "DisplayName"
        Me.SubLedgerControl.Properties.DropDownRows = 10
        Me.SubLedgerControl.Properties.NullText = "اختر نطاق البحث"
        Me.SubLedgerControl.Properties.PopupFormMinSize = New System.Drawing.Size(380, 0)
        Me.SubLedgerControl.Properties.ShowFooter = False
        Me.SubLedgerControl.Properties.ShowHeader = True
        Me.SubLedgerControl.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SubLedgerControl.Properties.ValueMember = "TreeID"
        Me.SubLedgerControl.Size = New System.Drawing.Size(401, 22)
        Me.SubLedgerControl.TabIndex = 172
        Me.SubLedgerControl.TabStop = True
        Me.SubLedgerControl.ToolTip = "تصفية البحث ضمن الحسابات المسموحة لك (F1)"
        '
        'SubLedgerHint
        '
        Me.SubLedgerHint.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SubLedgerHint.Appearance.Options.UseFont = True
        Me.SubLedgerHint.Appearance.Options.UseTextOptions = True
        Me.SubLedgerHint.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.SubLedgerHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SubLedgerHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.SubLedgerHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubLedgerHint.Location = New System.Drawing.Point(11, 38)
        Me.SubLedgerHint.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.SubLedgerHint.Name = "SubLedgerHint"
        Me.SubLedgerHint.Size = New System.Drawing.Size(621, 22)
        Me.SubLedgerHint.TabIndex = 173
        '
        'FrmSearchTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn_cancel
        Me.ClientSize = New System.Drawing.Size(800, 540)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanel3)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.SidePanel2)
        Me.Controls.Add(Me.SideBottom2)
        Me.Controls.Add(Me.SideSubLedger)
        Me.Controls.Add(Me.SideTop2)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.SideBottom)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.IconOptions.SvgImage = CType(resources.GetObject("FrmSearchTree.IconOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FormBorderEffect = DevExpress.XtraEditors.FormBorderEffect.Shadow
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MinimumSize = New System.Drawing.Size(640, 430)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSearchTree"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الـبـحـث عن حـسـاب"
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SearchFooterGrid.ResumeLayout(False)
        Me.SideBottom.ResumeLayout(False)
        Me.SideBottom.PerformLayout()
        CType(Me.TxtSearch.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubLedgerControl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SubLedgerGrid.ResumeLayout(False)
        Me.SideSubLedger.ResumeLayout(False)
        Me.SideSubLedger.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
