Partial Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ClassificationEditor = New VelratoDocumentClassificationEditor()
        Me.BtnServiceArchive = New DevExpress.XtraEditors.SimpleButton()
        Me.SourceEncounterID = New DevExpress.XtraEditors.TextEdit()
        Me.components = New System.ComponentModel.Container()
        Me.DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.StateVerifiedLock = New DevExpress.XtraEditors.SimpleButton()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSickFatora))
        Me.RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_i = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_exam_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_kmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_TxtEdit = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.G_ItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_sum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_khedma_date = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_DateTimeOffsetEdit = New DevExpress.XtraEditors.Repository.RepositoryItemDateTimeOffsetEdit()
        Me.G_almadfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_sum_almadfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ch_doc_call = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl38 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidID = New DevExpress.XtraEditors.TextEdit()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.HospitalCashAmount = New DevExpress.XtraEditors.TextEdit()
        Me.HospitalCardAmount = New DevExpress.XtraEditors.TextEdit()
        Me.HospitalCardTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.EnterNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl49 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl48 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl44 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraID = New DevExpress.XtraEditors.TextEdit()
        Me.SideFill2 = New DevExpress.XtraEditors.SidePanel()
        Me.visit_type = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.all_mostatmer_sar = New System.Windows.Forms.Label()
        Me.all_eiada_sar = New System.Windows.Forms.Label()
        Me.all_doc_sar = New System.Windows.Forms.Label()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ComboBoxEdit1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.alkhasm_nisba = New DevExpress.XtraEditors.TextEdit()
        Me.Group_2 = New DevExpress.XtraEditors.GroupControl()
        Me.ch_private = New DevExpress.XtraEditors.CheckEdit()
        Me.ch_company = New DevExpress.XtraEditors.CheckEdit()
        Me.alsafy = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl43 = New DevExpress.XtraEditors.LabelControl()
        Me.alkhasm_type = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl39 = New DevExpress.XtraEditors.LabelControl()
        Me.alkhasm = New DevExpress.XtraEditors.TextEdit()
        Me.total_almadfo = New DevExpress.XtraEditors.TextEdit()
        Me.total = New DevExpress.XtraEditors.TextEdit()
        Me.lbl_doc_total_almadfo = New DevExpress.XtraEditors.LabelControl()
        Me.lbl_doc_total = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.PayMethod = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ChAjel = New DevExpress.XtraEditors.CheckEdit()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.btn_copy_fat = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint_lab_result = New DevExpress.XtraEditors.SimpleButton()
        Me.GrpopFeild = New DevExpress.XtraEditors.GroupControl()
        Me.esal_don = New DevExpress.XtraEditors.LabelControl()
        Me.visit_no = New DevExpress.XtraEditors.LabelControl()
        Me.IDNumber = New DevExpress.XtraEditors.LabelControl()
        Me.HajezNo = New DevExpress.XtraEditors.LabelControl()
        Me.EditTime = New System.Windows.Forms.Label()
        Me.EditDate = New System.Windows.Forms.Label()
        Me.SaveTime = New System.Windows.Forms.Label()
        Me.EditUser = New System.Windows.Forms.Label()
        Me.SaveUser = New System.Windows.Forms.Label()
        Me.fat_info = New System.Windows.Forms.Label()
        Me.del = New System.Windows.Forms.Label()
        Me.kashf_exam_no = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID = New DevExpress.XtraEditors.LabelControl()
        Me.sick_barcode = New DevExpress.XtraEditors.LabelControl()
        Me.btn_tmp_fat = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_search = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.DropDownButton()
        Me.DonDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.InvoicePrintMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.PrintSummaryCommand = New DevExpress.XtraBars.BarButtonItem()
        Me.PreviewInvoiceCommand = New DevExpress.XtraBars.BarButtonItem()
        Me.PreviewSummaryCommand = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnBack = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_clear = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_esal_qabd = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_search_item = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_search_khedma = New DevExpress.XtraEditors.SimpleButton()
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraNote = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ch_hide_melsavel = New DevExpress.XtraEditors.CheckEdit()
        Me.melsavel = New DevExpress.XtraEditors.TextEdit()
        Me.btn_hajez_mabdaie = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_morajaa = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_kashf = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl69 = New DevExpress.XtraEditors.LabelControl()
        Me.esal_no = New DevExpress.XtraEditors.TextEdit()
        Me.btn_prev = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_next = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_visit_doc_count = New DevExpress.XtraEditors.SimpleButton()
        Me.ComNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl50 = New DevExpress.XtraEditors.LabelControl()
        Me.ComName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.DateEdit()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.DocNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.VisitFatra = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnSearchSick = New DevExpress.XtraEditors.SimpleButton()
        Me.SickNo = New DevExpress.XtraEditors.TextEdit()
        Me.SickName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.Bar_makhzon_haraka = New DevExpress.XtraBars.BarButtonItem()
        Me.Bar_item_haraka = New DevExpress.XtraBars.BarButtonItem()
        Me.Bar_item_card = New DevExpress.XtraBars.BarButtonItem()
        Me.Bar_item_delete = New DevExpress.XtraBars.BarButtonItem()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.TempFatTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_TxtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_DateTimeOffsetEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ch_doc_call.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EnterNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideFill2.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.ComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alkhasm_nisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_2.SuspendLayout()
        CType(Me.ch_private.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ch_company.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alsafy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alkhasm_type.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alkhasm.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.total_almadfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.total.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PayMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChAjel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.GrpopFeild, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpopFeild.SuspendLayout()
        Me.SideTop.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.FatoraNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ch_hide_melsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.melsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.esal_no.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VisitFatra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvoicePrintMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RepositoryItemComboBox1
        '
        Me.RepositoryItemComboBox1.AutoHeight = False
        Me.RepositoryItemComboBox1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1"
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.G_TxtEdit, Me.G_DateTimeOffsetEdit})
        Me.GridControl1.Size = New System.Drawing.Size(956, 276)
        Me.GridControl1.TabIndex = 33
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.ActiveFilterEnabled = False
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_i, Me.colEiadaTypeNo, Me.colEiadaTypeName, Me.colEiadaNo, Me.colEiadaName, Me.colDocNo, Me.colDocName, Me.colItemID, Me.G_exam_no, Me.colItemName, Me.G_kmia, Me.G_ItemSar, Me.G_sum, Me.G_khedma_date, Me.G_almadfo, Me.G_sum_almadfo})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 225, 245)
        Me.GridView1.DetailHeight = 268
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsLayout.Columns.RemoveOldColumns = False
        Me.GridView1.OptionsNavigation.AutoFocusNewRow = True
        Me.GridView1.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'G_i
        '
        Me.G_i.AppearanceCell.Options.UseTextOptions = True
        Me.G_i.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_i.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_i.AppearanceHeader.Options.UseTextOptions = True
        Me.G_i.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_i.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_i.Caption = "ت.م"
        Me.G_i.FieldName = "i"
        Me.G_i.MaxWidth = 34
        Me.G_i.MinWidth = 34
        Me.G_i.Name = "G_i"
        Me.G_i.OptionsColumn.AllowFocus = False
        Me.G_i.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_i.OptionsColumn.AllowMove = False
        Me.G_i.OptionsColumn.AllowShowHide = False
        Me.G_i.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_i.OptionsColumn.ReadOnly = True
        Me.G_i.Visible = True
        Me.G_i.VisibleIndex = 0
        Me.G_i.Width = 34
        '
        'colEiadaTypeNo
        '
        Me.colEiadaTypeNo.Caption = "EiadaTypeNo"
        Me.colEiadaTypeNo.FieldName = "EiadaTypeNo"
        Me.colEiadaTypeNo.MinWidth = 17
        Me.colEiadaTypeNo.Name = "colEiadaTypeNo"
        Me.colEiadaTypeNo.OptionsColumn.AllowFocus = False
        Me.colEiadaTypeNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaTypeNo.OptionsColumn.AllowMove = False
        Me.colEiadaTypeNo.OptionsColumn.AllowShowHide = False
        Me.colEiadaTypeNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaTypeNo.OptionsColumn.ReadOnly = True
        Me.colEiadaTypeNo.Width = 64
        '
        'colEiadaTypeName
        '
        Me.colEiadaTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaTypeName.Caption = "نوع القسم"
        Me.colEiadaTypeName.FieldName = "EiadaTypeName"
        Me.colEiadaTypeName.MinWidth = 17
        Me.colEiadaTypeName.Name = "colEiadaTypeName"
        Me.colEiadaTypeName.OptionsColumn.AllowFocus = False
        Me.colEiadaTypeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaTypeName.OptionsColumn.AllowMove = False
        Me.colEiadaTypeName.OptionsColumn.AllowShowHide = False
        Me.colEiadaTypeName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaTypeName.OptionsColumn.ReadOnly = True
        Me.colEiadaTypeName.Visible = True
        Me.colEiadaTypeName.VisibleIndex = 1
        Me.colEiadaTypeName.Width = 105
        '
        'colEiadaNo
        '
        Me.colEiadaNo.Caption = "EiadaNo"
        Me.colEiadaNo.FieldName = "EiadaNo"
        Me.colEiadaNo.MinWidth = 17
        Me.colEiadaNo.Name = "colEiadaNo"
        Me.colEiadaNo.OptionsColumn.AllowFocus = False
        Me.colEiadaNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaNo.OptionsColumn.AllowMove = False
        Me.colEiadaNo.OptionsColumn.AllowShowHide = False
        Me.colEiadaNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaNo.OptionsColumn.ReadOnly = True
        Me.colEiadaNo.Width = 64
        '
        'colEiadaName
        '
        Me.colEiadaName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.Caption = "اسم القسم"
        Me.colEiadaName.FieldName = "EiadaName"
        Me.colEiadaName.MinWidth = 17
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaName.OptionsColumn.AllowMove = False
        Me.colEiadaName.OptionsColumn.AllowShowHide = False
        Me.colEiadaName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 2
        Me.colEiadaName.Width = 125
        '
        'colDocNo
        '
        Me.colDocNo.Caption = "DocNo"
        Me.colDocNo.FieldName = "DocNo"
        Me.colDocNo.MinWidth = 17
        Me.colDocNo.Name = "colDocNo"
        Me.colDocNo.OptionsColumn.AllowFocus = False
        Me.colDocNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocNo.OptionsColumn.AllowMove = False
        Me.colDocNo.OptionsColumn.AllowShowHide = False
        Me.colDocNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocNo.OptionsColumn.ReadOnly = True
        Me.colDocNo.Width = 64
        '
        'colDocName
        '
        Me.colDocName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.Caption = "اسم الطبيب / الفني"
        Me.colDocName.FieldName = "DocName"
        Me.colDocName.MinWidth = 17
        Me.colDocName.Name = "colDocName"
        Me.colDocName.OptionsColumn.AllowFocus = False
        Me.colDocName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocName.OptionsColumn.AllowMove = False
        Me.colDocName.OptionsColumn.AllowShowHide = False
        Me.colDocName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocName.OptionsColumn.ReadOnly = True
        Me.colDocName.Visible = True
        Me.colDocName.VisibleIndex = 3
        Me.colDocName.Width = 152
        '
        'colItemID
        '
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.MinWidth = 17
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemID.OptionsColumn.AllowMove = False
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.Width = 38
        '
        'G_exam_no
        '
        Me.G_exam_no.AppearanceCell.Options.UseTextOptions = True
        Me.G_exam_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_no.AppearanceHeader.Options.UseTextOptions = True
        Me.G_exam_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_no.Caption = "رقم الخدمة"
        Me.G_exam_no.FieldName = "ExamNo"
        Me.G_exam_no.MinWidth = 17
        Me.G_exam_no.Name = "G_exam_no"
        Me.G_exam_no.OptionsColumn.AllowFocus = False
        Me.G_exam_no.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_exam_no.OptionsColumn.AllowMove = False
        Me.G_exam_no.OptionsColumn.AllowShowHide = False
        Me.G_exam_no.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_exam_no.OptionsColumn.ReadOnly = True
        Me.G_exam_no.Width = 54
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسـم الـخـدمـة"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 17
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.AllowMove = False
        Me.colItemName.OptionsColumn.AllowShowHide = False
        Me.colItemName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 4
        Me.colItemName.Width = 200
        '
        'G_kmia
        '
        Me.G_kmia.AppearanceCell.Options.UseTextOptions = True
        Me.G_kmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_kmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_kmia.AppearanceHeader.Options.UseTextOptions = True
        Me.G_kmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_kmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_kmia.Caption = "الـعدد"
        Me.G_kmia.ColumnEdit = Me.G_TxtEdit
        Me.G_kmia.FieldName = "Kmia"
        Me.G_kmia.MinWidth = 17
        Me.G_kmia.Name = "G_kmia"
        Me.G_kmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_kmia.OptionsColumn.AllowMove = False
        Me.G_kmia.OptionsColumn.AllowShowHide = False
        Me.G_kmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_kmia.Visible = True
        Me.G_kmia.VisibleIndex = 5
        Me.G_kmia.Width = 41
        '
        'G_TxtEdit
        '
        Me.G_TxtEdit.AutoHeight = False
        Me.G_TxtEdit.Name = "G_TxtEdit"
        '
        'G_ItemSar
        '
        Me.G_ItemSar.AppearanceCell.Options.UseTextOptions = True
        Me.G_ItemSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemSar.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ItemSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemSar.Caption = "الـسـعـر"
        Me.G_ItemSar.ColumnEdit = Me.G_TxtEdit
        Me.G_ItemSar.FieldName = "ItemSar"
        Me.G_ItemSar.MinWidth = 17
        Me.G_ItemSar.Name = "G_ItemSar"
        Me.G_ItemSar.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_ItemSar.OptionsColumn.AllowMove = False
        Me.G_ItemSar.OptionsColumn.AllowShowHide = False
        Me.G_ItemSar.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_ItemSar.Visible = True
        Me.G_ItemSar.VisibleIndex = 6
        Me.G_ItemSar.Width = 48
        '
        'G_sum
        '
        Me.G_sum.AppearanceCell.Options.UseTextOptions = True
        Me.G_sum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_sum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_sum.AppearanceHeader.Options.UseTextOptions = True
        Me.G_sum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_sum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_sum.Caption = "الـمـجـمـوع"
        Me.G_sum.FieldName = "Sum"
        Me.G_sum.MinWidth = 17
        Me.G_sum.Name = "G_sum"
        Me.G_sum.OptionsColumn.AllowFocus = False
        Me.G_sum.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_sum.OptionsColumn.AllowMove = False
        Me.G_sum.OptionsColumn.AllowShowHide = False
        Me.G_sum.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_sum.OptionsColumn.ReadOnly = True
        Me.G_sum.Visible = True
        Me.G_sum.VisibleIndex = 7
        Me.G_sum.Width = 54
        '
        'G_khedma_date
        '
        Me.G_khedma_date.AppearanceCell.Options.UseTextOptions = True
        Me.G_khedma_date.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_khedma_date.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_khedma_date.AppearanceHeader.Options.UseTextOptions = True
        Me.G_khedma_date.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_khedma_date.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_khedma_date.Caption = "تاريخ الخدمة"
        Me.G_khedma_date.ColumnEdit = Me.G_DateTimeOffsetEdit
        Me.G_khedma_date.FieldName = "khedma_date"
        Me.G_khedma_date.Name = "G_khedma_date"
        Me.G_khedma_date.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_khedma_date.OptionsColumn.AllowMove = False
        Me.G_khedma_date.OptionsColumn.AllowShowHide = False
        Me.G_khedma_date.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_khedma_date.Width = 182
        '
        'G_DateTimeOffsetEdit
        '
        Me.G_DateTimeOffsetEdit.AutoHeight = False
        Me.G_DateTimeOffsetEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.G_DateTimeOffsetEdit.MaskSettings.Set("mask", "dd-MM-yyyy HH:mm")
        Me.G_DateTimeOffsetEdit.Name = "G_DateTimeOffsetEdit"
        Me.G_DateTimeOffsetEdit.UseMaskAsDisplayFormat = True
        '
        'G_almadfo
        '
        Me.G_almadfo.AppearanceCell.Options.UseTextOptions = True
        Me.G_almadfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_almadfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_almadfo.AppearanceHeader.Options.UseTextOptions = True
        Me.G_almadfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_almadfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_almadfo.FieldName = "Almadfo"
        Me.G_almadfo.MinWidth = 17
        Me.G_almadfo.Name = "G_almadfo"
        Me.G_almadfo.OptionsColumn.AllowFocus = False
        Me.G_almadfo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_almadfo.OptionsColumn.AllowMove = False
        Me.G_almadfo.OptionsColumn.AllowShowHide = False
        Me.G_almadfo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_almadfo.OptionsColumn.ReadOnly = True
        Me.G_almadfo.Width = 64
        '
        'G_sum_almadfo
        '
        Me.G_sum_almadfo.AppearanceCell.Options.UseTextOptions = True
        Me.G_sum_almadfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_sum_almadfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_sum_almadfo.AppearanceHeader.Options.UseTextOptions = True
        Me.G_sum_almadfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_sum_almadfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_sum_almadfo.FieldName = "SumAlmadfo"
        Me.G_sum_almadfo.MinWidth = 17
        Me.G_sum_almadfo.Name = "G_sum_almadfo"
        Me.G_sum_almadfo.OptionsColumn.AllowFocus = False
        Me.G_sum_almadfo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_sum_almadfo.OptionsColumn.AllowMove = False
        Me.G_sum_almadfo.OptionsColumn.AllowShowHide = False
        Me.G_sum_almadfo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_sum_almadfo.OptionsColumn.ReadOnly = True
        Me.G_sum_almadfo.Width = 64
        '
        'ch_doc_call
        '
        Me.ch_doc_call.Location = New System.Drawing.Point(703, 14)
        Me.ch_doc_call.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_doc_call.Name = "ChDocCall"
        Me.ch_doc_call.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ch_doc_call.Properties.Appearance.FontStyleDelta = System.Drawing.FontStyle.Underline
        Me.ch_doc_call.Properties.Appearance.Options.UseFont = True
        Me.ch_doc_call.Properties.Appearance.Options.UseTextOptions = True
        Me.ch_doc_call.Properties.AutoWidth = True
        Me.ch_doc_call.Properties.Caption = "إسـتـدعـاء"
        Me.ch_doc_call.Size = New System.Drawing.Size(68, 20)
        Me.ch_doc_call.TabIndex = 2
        '
        'LabelControl38
        '
        Me.LabelControl38.Location = New System.Drawing.Point(527, 50)
        Me.LabelControl38.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl38.Name = "LabelControl38"
        Me.LabelControl38.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl38.TabIndex = 13
        Me.LabelControl38.Text = "رقـم الـقـيـد : "
        '
        'QaidID
        '
        Me.QaidID.EnterMoveNextControl = True
        Me.QaidID.Location = New System.Drawing.Point(471, 46)
        Me.QaidID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.QaidID.Name = "QaidID"
        Me.QaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidID.Properties.ReadOnly = True
        Me.QaidID.Size = New System.Drawing.Size(50, 22)
        Me.QaidID.TabIndex = 14
        Me.QaidID.TabStop = False
        '
        'EnterNo
        '
        Me.EnterNo.EnterMoveNextControl = True
        Me.EnterNo.Location = New System.Drawing.Point(212, 46)
        Me.EnterNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EnterNo.Name = "EnterNo"
        Me.EnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EnterNo.Properties.ReadOnly = True
        Me.EnterNo.Size = New System.Drawing.Size(42, 22)
        Me.EnterNo.TabIndex = 18
        Me.EnterNo.TabStop = False
        Me.EnterNo.Tag = "CLEAR"
        '
        'LabelControl49
        '
        Me.LabelControl49.Location = New System.Drawing.Point(260, 50)
        Me.LabelControl49.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl49.Name = "LabelControl49"
        Me.LabelControl49.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl49.TabIndex = 17
        Me.LabelControl49.Text = "رقـم الـدخـول : "
        '
        'LabelControl48
        '
        Me.LabelControl48.Location = New System.Drawing.Point(388, 50)
        Me.LabelControl48.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl48.Name = "LabelControl48"
        Me.LabelControl48.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl48.TabIndex = 15
        Me.LabelControl48.Text = "رقـم الإيـصـال : "
        '
        'LabelControl44
        '
        Me.LabelControl44.Location = New System.Drawing.Point(134, 50)
        Me.LabelControl44.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl44.Name = "LabelControl44"
        Me.LabelControl44.Size = New System.Drawing.Size(72, 13)
        Me.LabelControl44.TabIndex = 19
        Me.LabelControl44.Text = "رقـم الـفـاتـورة : "
        '
        'FatoraID
        '
        Me.FatoraID.EnterMoveNextControl = True
        Me.FatoraID.Location = New System.Drawing.Point(9, 46)
        Me.FatoraID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraID.Properties.ReadOnly = True
        Me.FatoraID.Size = New System.Drawing.Size(119, 22)
        Me.FatoraID.TabIndex = 23
        Me.FatoraID.TabStop = False
        '
        'SideFill2
        '
        Me.SideFill2.BorderThickness = 0
        Me.SideFill2.Controls.Add(Me.visit_type)
        Me.SideFill2.Controls.Add(Me.GridControl1)
        Me.SideFill2.Controls.Add(Me.GroupControl1)
        Me.SideFill2.Controls.Add(Me.PanelControl2)
        Me.SideFill2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill2.Location = New System.Drawing.Point(0, 176)
        Me.SideFill2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill2.Name = "SideFill2"
        Me.SideFill2.Size = New System.Drawing.Size(956, 414)
        Me.SideFill2.TabIndex = 49
        '
        'visit_type
        '
        Me.visit_type.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.visit_type.Appearance.Font = New System.Drawing.Font("Segoe UI", 72.0!)
        Me.visit_type.Appearance.ForeColor = System.Drawing.Color.LightCoral
        Me.visit_type.Appearance.Options.UseBackColor = True
        Me.visit_type.Appearance.Options.UseFont = True
        Me.visit_type.Appearance.Options.UseForeColor = True
        Me.visit_type.Appearance.Options.UseTextOptions = True
        Me.visit_type.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.visit_type.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.visit_type.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.visit_type.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.visit_type.Location = New System.Drawing.Point(0, 45)
        Me.visit_type.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.visit_type.Name = "VisitType"
        Me.visit_type.Size = New System.Drawing.Size(956, 231)
        Me.visit_type.TabIndex = 0
        Me.visit_type.Text = "VisitType"
        '
        'GroupControl1
        '
        Me.GroupControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl1.Controls.Add(Me.all_mostatmer_sar)
        Me.GroupControl1.Controls.Add(Me.all_eiada_sar)
        Me.GroupControl1.Controls.Add(Me.all_doc_sar)
        Me.GroupControl1.Controls.Add(Me.LabelControl6)
        Me.GroupControl1.Controls.Add(Me.ComboBoxEdit1)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.alkhasm_nisba)
        Me.GroupControl1.Controls.Add(Me.Group_2)
        Me.GroupControl1.Controls.Add(Me.alsafy)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.LabelControl43)
        Me.GroupControl1.Controls.Add(Me.alkhasm_type)
        Me.GroupControl1.Controls.Add(Me.LabelControl39)
        Me.GroupControl1.Controls.Add(Me.alkhasm)
        Me.GroupControl1.Controls.Add(Me.total_almadfo)
        Me.GroupControl1.Controls.Add(Me.total)
        Me.GroupControl1.Controls.Add(Me.lbl_doc_total_almadfo)
        Me.GroupControl1.Controls.Add(Me.lbl_doc_total)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.PayMethod)
        Me.GroupControl1.Controls.Add(Me.ChAjel)
        Me.GroupControl1.Controls.Add(Me.ch_doc_call)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupControl1.Location = New System.Drawing.Point(0, 276)
        Me.GroupControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(956, 84)
        Me.GroupControl1.TabIndex = 1
        '
        'all_mostatmer_sar
        '
        Me.all_mostatmer_sar.AutoSize = True
        Me.all_mostatmer_sar.Location = New System.Drawing.Point(144, 70)
        Me.all_mostatmer_sar.Name = "all_mostatmer_sar"
        Me.all_mostatmer_sar.Size = New System.Drawing.Size(98, 13)
        Me.all_mostatmer_sar.TabIndex = 141
        Me.all_mostatmer_sar.Tag = ""
        Me.all_mostatmer_sar.Text = "all_mostatmer_sar"
        Me.all_mostatmer_sar.Visible = False
        '
        'all_eiada_sar
        '
        Me.all_eiada_sar.AutoSize = True
        Me.all_eiada_sar.Location = New System.Drawing.Point(4, 70)
        Me.all_eiada_sar.Name = "all_eiada_sar"
        Me.all_eiada_sar.Size = New System.Drawing.Size(72, 13)
        Me.all_eiada_sar.TabIndex = 140
        Me.all_eiada_sar.Tag = ""
        Me.all_eiada_sar.Text = "all_eiada_sar"
        Me.all_eiada_sar.Visible = False
        '
        'all_doc_sar
        '
        Me.all_doc_sar.AutoSize = True
        Me.all_doc_sar.Location = New System.Drawing.Point(78, 70)
        Me.all_doc_sar.Name = "all_doc_sar"
        Me.all_doc_sar.Size = New System.Drawing.Size(63, 13)
        Me.all_doc_sar.TabIndex = 139
        Me.all_doc_sar.Tag = ""
        Me.all_doc_sar.Text = "all_doc_sar"
        Me.all_doc_sar.Visible = False
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(871, 51)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl6.TabIndex = 11
        Me.LabelControl6.Text = "نـوع الـفـاتـورة :"
        '
        'ComboBoxEdit1
        '
        Me.ComboBoxEdit1.EditValue = "فـاتـورة خـدمـات"
        Me.ComboBoxEdit1.Location = New System.Drawing.Point(703, 47)
        Me.ComboBoxEdit1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComboBoxEdit1.Name = "ComboBoxEdit1"
        Me.ComboBoxEdit1.Properties.Appearance.Options.UseTextOptions = True
        Me.ComboBoxEdit1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComboBoxEdit1.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ComboBoxEdit1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEdit1.Properties.DisplayFormat.FormatString = "d"
        Me.ComboBoxEdit1.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComboBoxEdit1.Properties.EditFormat.FormatString = "d"
        Me.ComboBoxEdit1.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComboBoxEdit1.Properties.Items.AddRange(New Object() {"فـاتـورة خـدمـات", "فـاتـورة إيــواء"})
        Me.ComboBoxEdit1.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboBoxEdit1.Size = New System.Drawing.Size(163, 22)
        Me.ComboBoxEdit1.TabIndex = 12
        Me.ComboBoxEdit1.Tag = "CLEAR"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(293, 51)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl5.TabIndex = 15
        Me.LabelControl5.Text = "نسبـة الخـصـم :"
        '
        'alkhasm_nisba
        '
        Me.alkhasm_nisba.EnterMoveNextControl = True
        Me.alkhasm_nisba.Location = New System.Drawing.Point(201, 47)
        Me.alkhasm_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.alkhasm_nisba.Name = "alkhasm_nisba"
        Me.alkhasm_nisba.Properties.Appearance.Options.UseTextOptions = True
        Me.alkhasm_nisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.alkhasm_nisba.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alkhasm_nisba.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alkhasm_nisba.Properties.MaxLength = 50
        Me.alkhasm_nisba.Size = New System.Drawing.Size(86, 22)
        Me.alkhasm_nisba.TabIndex = 16
        '
        'Group_2
        '
        Me.Group_2.Controls.Add(Me.ch_private)
        Me.Group_2.Controls.Add(Me.ch_company)
        Me.Group_2.Location = New System.Drawing.Point(558, 14)
        Me.Group_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_2.Name = "Group_2"
        Me.Group_2.Size = New System.Drawing.Size(139, 53)
        Me.Group_2.TabIndex = 4
        Me.Group_2.Text = "نوع المعـامـلـة"
        '
        'ch_private
        '
        Me.ch_private.Location = New System.Drawing.Point(75, 28)
        Me.ch_private.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_private.Name = "ChPrivate"
        Me.ch_private.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ch_private.Properties.Appearance.Options.UseFont = True
        Me.ch_private.Properties.AutoWidth = True
        Me.ch_private.Properties.Caption = "خـــــاص"
        Me.ch_private.Size = New System.Drawing.Size(58, 20)
        Me.ch_private.TabIndex = 0
        Me.ch_private.TabStop = False
        Me.ch_private.Tag = "CLEAR"
        '
        'ch_company
        '
        Me.ch_company.Location = New System.Drawing.Point(10, 28)
        Me.ch_company.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_company.Name = "ChCompany"
        Me.ch_company.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ch_company.Properties.Appearance.Options.UseFont = True
        Me.ch_company.Properties.AutoWidth = True
        Me.ch_company.Properties.Caption = "شــركـــة"
        Me.ch_company.Size = New System.Drawing.Size(59, 20)
        Me.ch_company.TabIndex = 1
        Me.ch_company.TabStop = False
        Me.ch_company.Tag = "CLEAR"
        '
        'alsafy
        '
        Me.alsafy.EnterMoveNextControl = True
        Me.alsafy.Location = New System.Drawing.Point(10, 14)
        Me.alsafy.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.alsafy.Name = "Alsafy"
        Me.alsafy.Properties.Appearance.Options.UseTextOptions = True
        Me.alsafy.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.alsafy.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alsafy.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alsafy.Properties.MaxLength = 50
        Me.alsafy.Properties.ReadOnly = True
        Me.alsafy.Size = New System.Drawing.Size(125, 22)
        Me.alsafy.TabIndex = 10
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(140, 18)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl3.TabIndex = 9
        Me.LabelControl3.Text = "الـصـافي :"
        '
        'LabelControl43
        '
        Me.LabelControl43.Location = New System.Drawing.Point(139, 51)
        Me.LabelControl43.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl43.Name = "LabelControl43"
        Me.LabelControl43.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl43.TabIndex = 17
        Me.LabelControl43.Text = "نوع الخصم :"
        '
        'alkhasm_type
        '
        Me.alkhasm_type.EditValue = "خصم على الكل"
        Me.alkhasm_type.Location = New System.Drawing.Point(9, 47)
        Me.alkhasm_type.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.alkhasm_type.Name = "AlkhasmType"
        Me.alkhasm_type.Properties.Appearance.Options.UseTextOptions = True
        Me.alkhasm_type.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.alkhasm_type.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.alkhasm_type.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.alkhasm_type.Properties.DisplayFormat.FormatString = "d"
        Me.alkhasm_type.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alkhasm_type.Properties.EditFormat.FormatString = "d"
        Me.alkhasm_type.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alkhasm_type.Properties.Items.AddRange(New Object() {"خصم على الكل", "خصم نسبة القسم", "خصم نسبة الطبيب"})
        Me.alkhasm_type.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.alkhasm_type.Size = New System.Drawing.Size(125, 22)
        Me.alkhasm_type.TabIndex = 18
        Me.alkhasm_type.Tag = "index"
        '
        'LabelControl39
        '
        Me.LabelControl39.Location = New System.Drawing.Point(321, 18)
        Me.LabelControl39.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl39.Name = "LabelControl39"
        Me.LabelControl39.Size = New System.Drawing.Size(40, 13)
        Me.LabelControl39.TabIndex = 7
        Me.LabelControl39.Text = "الخـصـم :"
        '
        'alkhasm
        '
        Me.alkhasm.EnterMoveNextControl = True
        Me.alkhasm.Location = New System.Drawing.Point(202, 14)
        Me.alkhasm.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.alkhasm.Name = "Alkhasm"
        Me.alkhasm.Properties.Appearance.Options.UseTextOptions = True
        Me.alkhasm.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.alkhasm.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alkhasm.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.alkhasm.Properties.MaxLength = 50
        Me.alkhasm.Size = New System.Drawing.Size(114, 22)
        Me.alkhasm.TabIndex = 8
        '
        'total_almadfo
        '
        Me.total_almadfo.EnterMoveNextControl = True
        Me.total_almadfo.Location = New System.Drawing.Point(367, 47)
        Me.total_almadfo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.total_almadfo.Name = "TotalAlmadfo"
        Me.total_almadfo.Properties.Appearance.Options.UseTextOptions = True
        Me.total_almadfo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.total_almadfo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.total_almadfo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.total_almadfo.Properties.MaxLength = 50
        Me.total_almadfo.Properties.ReadOnly = True
        Me.total_almadfo.Size = New System.Drawing.Size(128, 22)
        Me.total_almadfo.TabIndex = 14
        '
        'total
        '
        Me.total.EnterMoveNextControl = True
        Me.total.Location = New System.Drawing.Point(367, 14)
        Me.total.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.total.Name = "Total"
        Me.total.Properties.Appearance.Options.UseTextOptions = True
        Me.total.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.total.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.total.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.total.Properties.MaxLength = 50
        Me.total.Properties.ReadOnly = True
        Me.total.Size = New System.Drawing.Size(128, 22)
        Me.total.TabIndex = 6
        '
        'lbl_doc_total_almadfo
        '
        Me.lbl_doc_total_almadfo.Location = New System.Drawing.Point(501, 51)
        Me.lbl_doc_total_almadfo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lbl_doc_total_almadfo.Name = "lbl_doc_total_almadfo"
        Me.lbl_doc_total_almadfo.Size = New System.Drawing.Size(50, 13)
        Me.lbl_doc_total_almadfo.TabIndex = 13
        Me.lbl_doc_total_almadfo.Text = "الـمـدفـوع :"
        '
        'lbl_doc_total
        '
        Me.lbl_doc_total.Location = New System.Drawing.Point(502, 18)
        Me.lbl_doc_total.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lbl_doc_total.Name = "lbl_doc_total"
        Me.lbl_doc_total.Size = New System.Drawing.Size(50, 13)
        Me.lbl_doc_total.TabIndex = 5
        Me.lbl_doc_total.Text = "الإجـمـالـي :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(871, 18)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl4.TabIndex = 0
        Me.LabelControl4.Text = "طـريقـة الـدفـع :"
        Me.LabelControl4.Visible = False
        '
        'PayMethod
        '
        Me.PayMethod.EditValue = "نـقـدي"
        Me.PayMethod.Location = New System.Drawing.Point(774, 14)
        Me.PayMethod.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PayMethod.Name = "PayMethod"
        Me.PayMethod.Properties.Appearance.Options.UseTextOptions = True
        Me.PayMethod.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PayMethod.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PayMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PayMethod.Properties.DisplayFormat.FormatString = "d"
        Me.PayMethod.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PayMethod.Properties.EditFormat.FormatString = "d"
        Me.PayMethod.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PayMethod.Properties.Items.AddRange(New Object() {"نـقـدي", "آجـل", "بطاقة"})
        Me.PayMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PayMethod.Size = New System.Drawing.Size(92, 22)
        Me.PayMethod.TabIndex = 1
        Me.PayMethod.Tag = "index"
        Me.PayMethod.Visible = False
        '
        'ChAjel
        '
        Me.ChAjel.Location = New System.Drawing.Point(774, 14)
        Me.ChAjel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ChAjel.Name = "ChAjel"
        Me.ChAjel.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ChAjel.Properties.Appearance.Options.UseFont = True
        Me.ChAjel.Properties.Caption = "فـاتـورة آجـلـة"
        Me.ChAjel.Size = New System.Drawing.Size(170, 20)
        Me.ChAjel.TabIndex = 1
        Me.ChAjel.Tag = "SkipDirtyEvent"
        Me.ChAjel.ToolTip = "بدون علامة: فاتورة نقدية وتظهر شاشة السداد. مع العلامة: فاتورة آجلة على حساب ا" &
    "لمريض"
        '
        'PanelControl2
        '
        Me.PanelControl2.Controls.Add(Me.BtnServiceArchive)
        Me.PanelControl2.Controls.Add(Me.btn_copy_fat)
        Me.PanelControl2.Controls.Add(Me.BtnPrint_lab_result)
        Me.PanelControl2.Controls.Add(Me.GrpopFeild)
        Me.PanelControl2.Controls.Add(Me.btn_tmp_fat)
        Me.PanelControl2.Controls.Add(Me.btn_search)
        Me.PanelControl2.Controls.Add(Me.BtnPrint)
        Me.PanelControl2.Controls.Add(Me.BtnNew)
        Me.PanelControl2.Controls.Add(Me.BtnDelete)
        Me.PanelControl2.Controls.Add(Me.BtnSave)
        Me.PanelControl2.Controls.Add(Me.DonDocumentLable)
        Me.PanelControl2.Controls.Add(Me.BtnBack)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl2.Location = New System.Drawing.Point(0, 360)
        Me.PanelControl2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(956, 54)
        Me.PanelControl2.TabIndex = 2
        '
        'BtnServiceArchive
        '
        Me.BtnServiceArchive.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnServiceArchive.Name = "BtnServiceArchive"
        Me.BtnServiceArchive.Size = New System.Drawing.Size(60, 50)
        Me.BtnServiceArchive.Text = ""
        Me.BtnServiceArchive.ToolTip = "أرشيف الخدمة المحددة"
        Me.BtnServiceArchive.TabIndex = 10
        Me.BtnServiceArchive.TabStop = False
        Me.BtnServiceArchive.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnServiceArchive.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnServiceArchive.ImageOptions.SvgImageSize = New System.Drawing.Size(32, 32)
        Me.BtnServiceArchive.ImageOptions.SvgImage = CType(resources.GetObject("BtnServiceArchive.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        '
        'btn_copy_fat
        '
        Me.btn_copy_fat.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_copy_fat.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_copy_fat.ImageOptions.SvgImage = CType(resources.GetObject("btn_copy_fat.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_copy_fat.Location = New System.Drawing.Point(474, 2)
        Me.btn_copy_fat.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_copy_fat.Name = "btn_copy_fat"
        Me.btn_copy_fat.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_copy_fat.Size = New System.Drawing.Size(60, 50)
        Me.btn_copy_fat.TabIndex = 9
        Me.btn_copy_fat.TabStop = False
        Me.btn_copy_fat.ToolTip = "فاتورة خدمة مماثلة"
        '
        'BtnPrint_lab_result
        '
        Me.BtnPrint_lab_result.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint_lab_result.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnPrint_lab_result.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint_lab_result.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint_lab_result.Location = New System.Drawing.Point(534, 2)
        Me.BtnPrint_lab_result.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnPrint_lab_result.Name = "BtnPrint_lab_result"
        Me.BtnPrint_lab_result.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint_lab_result.Size = New System.Drawing.Size(60, 50)
        Me.BtnPrint_lab_result.TabIndex = 8
        Me.BtnPrint_lab_result.TabStop = False
        Me.BtnPrint_lab_result.ToolTip = "طباعة نتيجة التحليل"
        '
        'GrpopFeild
        '
        Me.GrpopFeild.Controls.Add(Me.esal_don)
        Me.GrpopFeild.Controls.Add(Me.ShiftID)
        Me.GrpopFeild.Controls.Add(Me.HospitalCashAmount)
        Me.GrpopFeild.Controls.Add(Me.HospitalCardAmount)
        Me.GrpopFeild.Controls.Add(Me.HospitalCardTreeID)
        Me.GrpopFeild.Controls.Add(Me.visit_no)
        Me.GrpopFeild.Controls.Add(Me.IDNumber)
        Me.GrpopFeild.Controls.Add(Me.HajezNo)
        Me.GrpopFeild.Controls.Add(Me.EditTime)
        Me.GrpopFeild.Controls.Add(Me.EditDate)
        Me.GrpopFeild.Controls.Add(Me.SaveTime)
        Me.GrpopFeild.Controls.Add(Me.EditUser)
        Me.GrpopFeild.Controls.Add(Me.SaveUser)
        Me.GrpopFeild.Controls.Add(Me.fat_info)
        Me.GrpopFeild.Controls.Add(Me.del)
        Me.GrpopFeild.Controls.Add(Me.kashf_exam_no)
        Me.GrpopFeild.Controls.Add(Me.TreeID)
        Me.GrpopFeild.Controls.Add(Me.sick_barcode)
        Me.GrpopFeild.Dock = System.Windows.Forms.DockStyle.Left
        Me.GrpopFeild.Location = New System.Drawing.Point(62, 2)
        Me.GrpopFeild.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GrpopFeild.Name = "GrpopFeild"
        Me.GrpopFeild.ShowCaption = False
        Me.GrpopFeild.Size = New System.Drawing.Size(371, 50)
        Me.GrpopFeild.TabIndex = 6
        Me.GrpopFeild.Text = "GrpopFeild"
        Me.GrpopFeild.Visible = False
        '
        'ShiftID
        '
        Me.ShiftID.Location = New System.Drawing.Point(349, 13)
        Me.ShiftID.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Size = New System.Drawing.Size(42, 13)
        Me.ShiftID.TabIndex = 25
        Me.ShiftID.Text = "0"
        Me.ShiftID.Visible = False
        '
        'HospitalCashAmount
        '
        Me.HospitalCashAmount.Name = "HospitalCashAmount"
        Me.HospitalCashAmount.Text = ""
        Me.HospitalCashAmount.Visible = False
        '
        'HospitalCardAmount
        '
        Me.HospitalCardAmount.Name = "HospitalCardAmount"
        Me.HospitalCardAmount.Text = ""
        Me.HospitalCardAmount.Visible = False
        '
        'HospitalCardTreeID
        '
        Me.HospitalCardTreeID.Name = "HospitalCardTreeID"
        Me.HospitalCardTreeID.Text = ""
        Me.HospitalCardTreeID.Visible = False
        '
        'esal_don
        '
        Me.esal_don.Location = New System.Drawing.Point(349, 26)
        Me.esal_don.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.esal_don.Name = "EsalDon"
        Me.esal_don.Size = New System.Drawing.Size(42, 13)
        Me.esal_don.TabIndex = 24
        Me.esal_don.Text = "EsalDon"
        Me.esal_don.Visible = False
        '
        'visit_no
        '
        Me.visit_no.Location = New System.Drawing.Point(308, 26)
        Me.visit_no.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.visit_no.Name = "VisitNo"
        Me.visit_no.Size = New System.Drawing.Size(37, 13)
        Me.visit_no.TabIndex = 23
        Me.visit_no.Text = "VisitNo"
        Me.visit_no.Visible = False
        '
        'IDNumber
        '
        Me.IDNumber.Location = New System.Drawing.Point(252, 26)
        Me.IDNumber.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.IDNumber.Name = "IDNumber"
        Me.IDNumber.Size = New System.Drawing.Size(52, 13)
        Me.IDNumber.TabIndex = 22
        Me.IDNumber.Text = "IDNumber"
        Me.IDNumber.Visible = False
        '
        'HajezNo
        '
        Me.HajezNo.Location = New System.Drawing.Point(204, 26)
        Me.HajezNo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.HajezNo.Name = "HajezNo"
        Me.HajezNo.Size = New System.Drawing.Size(43, 13)
        Me.HajezNo.TabIndex = 21
        Me.HajezNo.Text = "HajezNo"
        Me.HajezNo.Visible = False
        '
        'EditTime
        '
        Me.EditTime.AutoSize = True
        Me.EditTime.Location = New System.Drawing.Point(315, 9)
        Me.EditTime.Name = "EditTime"
        Me.EditTime.Size = New System.Drawing.Size(50, 13)
        Me.EditTime.TabIndex = 20
        Me.EditTime.Tag = ""
        Me.EditTime.Text = "EditTime"
        '
        'EditDate
        '
        Me.EditDate.AutoSize = True
        Me.EditDate.Location = New System.Drawing.Point(264, 9)
        Me.EditDate.Name = "EditDate"
        Me.EditDate.Size = New System.Drawing.Size(51, 13)
        Me.EditDate.TabIndex = 20
        Me.EditDate.Tag = ""
        Me.EditDate.Text = "EditDate"
        '
        'SaveTime
        '
        Me.SaveTime.AutoSize = True
        Me.SaveTime.Location = New System.Drawing.Point(212, 9)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Size = New System.Drawing.Size(53, 13)
        Me.SaveTime.TabIndex = 20
        Me.SaveTime.Tag = ""
        Me.SaveTime.Text = "SaveTime"
        '
        'EditUser
        '
        Me.EditUser.AutoSize = True
        Me.EditUser.Location = New System.Drawing.Point(130, 9)
        Me.EditUser.Name = "EditUser"
        Me.EditUser.Size = New System.Drawing.Size(79, 13)
        Me.EditUser.TabIndex = 20
        Me.EditUser.Tag = ""
        Me.EditUser.Text = "EditUser"
        '
        'SaveUser
        '
        Me.SaveUser.AutoSize = True
        Me.SaveUser.Location = New System.Drawing.Point(70, 9)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(59, 13)
        Me.SaveUser.TabIndex = 20
        Me.SaveUser.Tag = ""
        Me.SaveUser.Text = "SaveUser"
        '
        'fat_info
        '
        Me.fat_info.AutoSize = True
        Me.fat_info.Location = New System.Drawing.Point(31, 9)
        Me.fat_info.Name = "FatoraInfo"
        Me.fat_info.Size = New System.Drawing.Size(61, 13)
        Me.fat_info.TabIndex = 20
        Me.fat_info.Tag = ""
        Me.fat_info.Text = "FatoraInfo"
        '
        'del
        '
        Me.del.AutoSize = True
        Me.del.Location = New System.Drawing.Point(3, 9)
        Me.del.Name = "Del"
        Me.del.Size = New System.Drawing.Size(24, 13)
        Me.del.TabIndex = 0
        Me.del.Tag = ""
        Me.del.Text = "Del"
        '
        'kashf_exam_no
        '
        Me.kashf_exam_no.Location = New System.Drawing.Point(5, 26)
        Me.kashf_exam_no.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.kashf_exam_no.Name = "kashf_exam_no"
        Me.kashf_exam_no.Size = New System.Drawing.Size(78, 13)
        Me.kashf_exam_no.TabIndex = 0
        Me.kashf_exam_no.Text = "kashf_exam_no"
        Me.kashf_exam_no.Visible = False
        '
        'TreeID
        '
        Me.TreeID.Location = New System.Drawing.Point(84, 26)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Size = New System.Drawing.Size(31, 13)
        Me.TreeID.TabIndex = 19
        Me.TreeID.Text = "TreeID"
        Me.TreeID.Visible = False
        '
        'sick_barcode
        '
        Me.sick_barcode.Location = New System.Drawing.Point(135, 26)
        Me.sick_barcode.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.sick_barcode.Name = "SickBarcode"
        Me.sick_barcode.Size = New System.Drawing.Size(62, 13)
        Me.sick_barcode.TabIndex = 19
        Me.sick_barcode.Text = "SickBarcode"
        Me.sick_barcode.Visible = False
        '
        'btn_tmp_fat
        '
        Me.btn_tmp_fat.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_tmp_fat.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_tmp_fat.ImageOptions.SvgImage = CType(resources.GetObject("btn_tmp_fat.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_tmp_fat.Location = New System.Drawing.Point(594, 2)
        Me.btn_tmp_fat.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_tmp_fat.Name = "btn_tmp_fat"
        Me.btn_tmp_fat.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_tmp_fat.Size = New System.Drawing.Size(60, 50)
        Me.btn_tmp_fat.TabIndex = 5
        Me.btn_tmp_fat.TabStop = False
        Me.btn_tmp_fat.ToolTip = "فـواتيـر مـعـلـقـة"
        '
        'btn_search
        '
        Me.btn_search.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_search.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_search.ImageOptions.SvgImage = CType(resources.GetObject("btn_search.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_search.Location = New System.Drawing.Point(654, 2)
        Me.btn_search.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_search.Name = "btn_search"
        Me.btn_search.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_search.Size = New System.Drawing.Size(60, 50)
        Me.btn_search.TabIndex = 4
        Me.btn_search.TabStop = False
        Me.btn_search.ToolTip = "الـبـحـث"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ActAsDropDown = False
        Me.BtnPrint.DropDownControl = Me.InvoicePrintMenu
        Me.BtnPrint.MenuManager = Me.BarManager1
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(714, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(76, 50)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طـبـاعـة (F2)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(774, 2)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(60, 50)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جـديـد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(834, 2)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(60, 50)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حـذف (F12)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(894, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'DonDocumentLable
        '
        Me.DonDocumentLable.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.DonDocumentLable.Appearance.ForeColor = System.Drawing.Color.Red
        Me.DonDocumentLable.Appearance.Options.UseFont = True
        Me.DonDocumentLable.Appearance.Options.UseForeColor = True
        Me.DonDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DonDocumentLable.Dock = System.Windows.Forms.DockStyle.Left
        Me.DonDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.DonDocumentLable.ImageOptions.ImageToTextIndent = 5
        Me.DonDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DonDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DonDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DonDocumentLable.Location = New System.Drawing.Point(62, 2)
        Me.DonDocumentLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.DonDocumentLable.Name = "DonDocumentLable"
        Me.DonDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DonDocumentLable.Size = New System.Drawing.Size(150, 50)
        Me.DonDocumentLable.TabIndex = 46
        Me.DonDocumentLable.TabStop = False
        Me.DonDocumentLable.Tag = ""
        Me.DonDocumentLable.Text = "مستند مقفـل !!"
        Me.DonDocumentLable.ToolTip = "مستند مقفـل !!"
        Me.DonDocumentLable.Visible = False
        '
        'BtnBack
        '
        Me.BtnBack.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBack.Location = New System.Drawing.Point(2, 2)
        Me.BtnBack.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBack.Size = New System.Drawing.Size(60, 50)
        Me.BtnBack.TabIndex = 7
        Me.BtnBack.TabStop = False
        Me.BtnBack.ToolTip = "رجـوع (ESC)"
        '
        'btn_clear
        '
        Me.btn_clear.Appearance.Options.UseFont = True
        Me.btn_clear.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_clear.ImageOptions.SvgImage = CType(resources.GetObject("btn_clear.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_clear.Location = New System.Drawing.Point(9, 117)
        Me.btn_clear.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.btn_clear.Name = "btn_clear"
        Me.btn_clear.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_clear.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.btn_clear.Size = New System.Drawing.Size(32, 32)
        Me.btn_clear.TabIndex = 39
        Me.btn_clear.TabStop = False
        Me.btn_clear.ToolTip = "حـذف كـل الخدمات والمواد من الفاتورة"
        '
        'btn_esal_qabd
        '
        Me.btn_esal_qabd.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btn_esal_qabd.Appearance.Options.UseFont = True
        Me.btn_esal_qabd.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_esal_qabd.ImageOptions.SvgImage = CType(resources.GetObject("btn_esal_qabd.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_esal_qabd.Location = New System.Drawing.Point(778, 108)
        Me.btn_esal_qabd.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_esal_qabd.Name = "btn_esal_qabd"
        Me.btn_esal_qabd.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_esal_qabd.Size = New System.Drawing.Size(106, 32)
        Me.btn_esal_qabd.TabIndex = 40
        Me.btn_esal_qabd.TabStop = False
        Me.btn_esal_qabd.Text = "إيـصـال قـبـض"
        '
        'btn_search_item
        '
        Me.btn_search_item.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_search_item.ImageOptions.SvgImage = CType(resources.GetObject("btn_search_item.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_search_item.Location = New System.Drawing.Point(52, 117)
        Me.btn_search_item.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_search_item.Name = "btn_search_item"
        Me.btn_search_item.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_search_item.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.btn_search_item.Size = New System.Drawing.Size(32, 32)
        Me.btn_search_item.TabIndex = 38
        Me.btn_search_item.TabStop = False
        Me.btn_search_item.ToolTip = "الـمـواد"
        '
        'btn_search_khedma
        '
        Me.btn_search_khedma.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_search_khedma.ImageOptions.SvgImage = CType(resources.GetObject("btn_search_khedma.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_search_khedma.Location = New System.Drawing.Point(96, 117)
        Me.btn_search_khedma.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_search_khedma.Name = "btn_search_khedma"
        Me.btn_search_khedma.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_search_khedma.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.btn_search_khedma.Size = New System.Drawing.Size(32, 32)
        Me.btn_search_khedma.TabIndex = 37
        Me.btn_search_khedma.TabStop = False
        Me.btn_search_khedma.ToolTip = "الخـدمـات"
        '
        'SideTop
        '
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.Group_1)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(956, 176)
        Me.SideTop.TabIndex = 50
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.LabelControl7)
        Me.Group_1.Controls.Add(Me.FatoraNote)
        Me.Group_1.Controls.Add(Me.ch_hide_melsavel)
        Me.Group_1.Controls.Add(Me.btn_esal_qabd)
        Me.Group_1.Controls.Add(Me.melsavel)
        Me.Group_1.Controls.Add(Me.btn_search_item)
        Me.Group_1.Controls.Add(Me.btn_search_khedma)
        Me.Group_1.Controls.Add(Me.btn_clear)
        Me.Group_1.Controls.Add(Me.btn_hajez_mabdaie)
        Me.Group_1.Controls.Add(Me.btn_morajaa)
        Me.Group_1.Controls.Add(Me.btn_kashf)
        Me.Group_1.Controls.Add(Me.LabelControl69)
        Me.Group_1.Controls.Add(Me.esal_no)
        Me.Group_1.Controls.Add(Me.btn_prev)
        Me.Group_1.Controls.Add(Me.btn_next)
        Me.Group_1.Controls.Add(Me.btn_visit_doc_count)
        Me.Group_1.Controls.Add(Me.ComNo)
        Me.Group_1.Controls.Add(Me.LabelControl50)
        Me.Group_1.Controls.Add(Me.ComName)
        Me.Group_1.Controls.Add(Me.LabelControl20)
        Me.Group_1.Controls.Add(Me.SaveDate)
        Me.Group_1.Controls.Add(Me.EiadaTypeNo)
        Me.Group_1.Controls.Add(Me.LabelControl45)
        Me.Group_1.Controls.Add(Me.EiadaTypeName)
        Me.Group_1.Controls.Add(Me.EiadaNo)
        Me.Group_1.Controls.Add(Me.DocNo)
        Me.Group_1.Controls.Add(Me.EiadaName)
        Me.Group_1.Controls.Add(Me.DocName)
        Me.Group_1.Controls.Add(Me.LabelControl16)
        Me.Group_1.Controls.Add(Me.LabelControl17)
        Me.Group_1.Controls.Add(Me.LabelControl25)
        Me.Group_1.Controls.Add(Me.VisitFatra)
        Me.Group_1.Controls.Add(Me.BtnSearchSick)
        Me.Group_1.Controls.Add(Me.LabelControl38)
        Me.Group_1.Controls.Add(Me.SickNo)
        Me.Group_1.Controls.Add(Me.QaidID)
        Me.Group_1.Controls.Add(Me.SickName)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.EnterNo)
        Me.Group_1.Controls.Add(Me.LabelControl2)
        Me.Group_1.Controls.Add(Me.FatoraID)
        Me.Group_1.Controls.Add(Me.LabelControl49)
        Me.Group_1.Controls.Add(Me.LabelControl44)
        Me.Group_1.Controls.Add(Me.LabelControl48)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_1.Location = New System.Drawing.Point(1, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.ShowCaption = False
        Me.Group_1.Size = New System.Drawing.Size(955, 176)
        Me.Group_1.TabIndex = 0
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(388, 118)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl7.TabIndex = 135
        Me.LabelControl7.Text = "ملاحظـة :"
        '
        'FatoraNote
        '
        Me.FatoraNote.Location = New System.Drawing.Point(212, 114)
        Me.FatoraNote.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraNote.Name = "FatoraNote"
        Me.FatoraNote.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraNote.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FatoraNote.Properties.Items.AddRange(New Object() {"صباحية", "مسائية", "ليلية", "مناوبة"})
        Me.FatoraNote.Size = New System.Drawing.Size(170, 22)
        Me.FatoraNote.TabIndex = 136
        Me.FatoraNote.TabStop = False
        '
        'ch_hide_melsavel
        '
        Me.ch_hide_melsavel.Location = New System.Drawing.Point(609, 115)
        Me.ch_hide_melsavel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_hide_melsavel.Name = "ch_hide_melsavel"
        Me.ch_hide_melsavel.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ch_hide_melsavel.Properties.Appearance.Options.UseFont = True
        Me.ch_hide_melsavel.Properties.AutoWidth = True
        Me.ch_hide_melsavel.Properties.Caption = "رصيد الحساب :"
        Me.ch_hide_melsavel.Size = New System.Drawing.Size(97, 20)
        Me.ch_hide_melsavel.TabIndex = 41
        Me.ch_hide_melsavel.ToolTip = "إخفاء رصيد الحساب عند الطباعة"
        '
        'melsavel
        '
        Me.melsavel.EnterMoveNextControl = True
        Me.melsavel.Location = New System.Drawing.Point(471, 114)
        Me.melsavel.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.melsavel.Name = "melsavel"
        Me.melsavel.Properties.Appearance.Options.UseTextOptions = True
        Me.melsavel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.melsavel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.melsavel.Properties.MaxLength = 14
        Me.melsavel.Properties.ReadOnly = True
        Me.melsavel.Size = New System.Drawing.Size(132, 22)
        Me.melsavel.TabIndex = 0
        Me.melsavel.TabStop = False
        '
        'btn_hajez_mabdaie
        '
        Me.btn_hajez_mabdaie.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_hajez_mabdaie.ImageOptions.SvgImage = CType(resources.GetObject("btn_hajez_mabdaie.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_hajez_mabdaie.Location = New System.Drawing.Point(9, 74)
        Me.btn_hajez_mabdaie.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_hajez_mabdaie.Name = "btn_hajez_mabdaie"
        Me.btn_hajez_mabdaie.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_hajez_mabdaie.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.btn_hajez_mabdaie.Size = New System.Drawing.Size(32, 32)
        Me.btn_hajez_mabdaie.TabIndex = 36
        Me.btn_hajez_mabdaie.TabStop = False
        Me.btn_hajez_mabdaie.ToolTip = "حـجـز مـبـدئـي"
        '
        'btn_morajaa
        '
        Me.btn_morajaa.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_morajaa.ImageOptions.SvgImage = CType(resources.GetObject("btn_morajaa.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_morajaa.Location = New System.Drawing.Point(52, 74)
        Me.btn_morajaa.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_morajaa.Name = "btn_morajaa"
        Me.btn_morajaa.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_morajaa.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.btn_morajaa.Size = New System.Drawing.Size(32, 32)
        Me.btn_morajaa.TabIndex = 35
        Me.btn_morajaa.TabStop = False
        Me.btn_morajaa.ToolTip = "مـراجـعـة"
        '
        'btn_kashf
        '
        Me.btn_kashf.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_kashf.ImageOptions.SvgImage = CType(resources.GetObject("btn_kashf.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_kashf.Location = New System.Drawing.Point(96, 74)
        Me.btn_kashf.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_kashf.Name = "btn_kashf"
        Me.btn_kashf.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_kashf.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.btn_kashf.Size = New System.Drawing.Size(32, 32)
        Me.btn_kashf.TabIndex = 34
        Me.btn_kashf.TabStop = False
        Me.btn_kashf.ToolTip = "كـشـف"
        '
        'LabelControl69
        '
        Me.LabelControl69.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl69.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelControl69.LineVisible = True
        Me.LabelControl69.Location = New System.Drawing.Point(0, 149)
        Me.LabelControl69.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl69.Name = "LabelControl69"
        Me.LabelControl69.Size = New System.Drawing.Size(955, 27)
        Me.LabelControl69.TabIndex = 134
        Me.LabelControl69.Text = "   بـيـانـات الـفـاتـورة "
        '
        'esal_no
        '
        Me.esal_no.EnterMoveNextControl = True
        Me.esal_no.Location = New System.Drawing.Point(339, 46)
        Me.esal_no.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.esal_no.Name = "EsalNo"
        Me.esal_no.Properties.Appearance.Options.UseTextOptions = True
        Me.esal_no.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.esal_no.Properties.ReadOnly = True
        Me.esal_no.Size = New System.Drawing.Size(43, 22)
        Me.esal_no.TabIndex = 16
        Me.esal_no.TabStop = False
        Me.esal_no.Tag = "CLEAR"
        '
        'btn_prev
        '
        Me.btn_prev.Appearance.Options.UseFont = True
        Me.btn_prev.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_prev.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_prev.ImageOptions.SvgImage = CType(resources.GetObject("btn_prev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_prev.Location = New System.Drawing.Point(103, 47)
        Me.btn_prev.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.btn_prev.Name = "btn_prev"
        Me.btn_prev.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.btn_prev.Size = New System.Drawing.Size(24, 18)
        Me.btn_prev.TabIndex = 21
        Me.btn_prev.TabStop = False
        Me.btn_prev.ToolTip = "السابق (F5)"
        '
        'btn_next
        '
        Me.btn_next.Appearance.Options.UseFont = True
        Me.btn_next.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_next.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_next.ImageOptions.SvgImage = CType(resources.GetObject("btn_next.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_next.Location = New System.Drawing.Point(10, 47)
        Me.btn_next.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.btn_next.Name = "btn_next"
        Me.btn_next.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.btn_next.Size = New System.Drawing.Size(24, 18)
        Me.btn_next.TabIndex = 22
        Me.btn_next.TabStop = False
        Me.btn_next.ToolTip = "التالي (F4)"
        '
        'btn_visit_doc_count
        '
        Me.btn_visit_doc_count.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btn_visit_doc_count.ImageOptions.SvgImage = CType(resources.GetObject("btn_visit_doc_count.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_visit_doc_count.Location = New System.Drawing.Point(174, 74)
        Me.btn_visit_doc_count.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_visit_doc_count.Name = "btn_visit_doc_count"
        Me.btn_visit_doc_count.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_visit_doc_count.Size = New System.Drawing.Size(32, 32)
        Me.btn_visit_doc_count.TabIndex = 33
        Me.btn_visit_doc_count.TabStop = False
        Me.btn_visit_doc_count.ToolTip = "قـائـمـة إنـتـضـار الـطـبـيـب"
        '
        'ComNo
        '
        Me.ComNo.EnterMoveNextControl = True
        Me.ComNo.Location = New System.Drawing.Point(208, 11)
        Me.ComNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComNo.Name = "ComNo"
        Me.ComNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ComNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComNo.Properties.ReadOnly = True
        Me.ComNo.Size = New System.Drawing.Size(46, 22)
        Me.ComNo.TabIndex = 7
        Me.ComNo.TabStop = False
        Me.ComNo.Tag = "CLEAR"
        Me.ComNo.Visible = False
        '
        'LabelControl50
        '
        Me.LabelControl50.Location = New System.Drawing.Point(260, 15)
        Me.LabelControl50.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl50.Name = "LabelControl50"
        Me.LabelControl50.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl50.TabIndex = 6
        Me.LabelControl50.Text = "شـركـة التأمـيـن :"
        '
        'ComName
        '
        Me.ComName.Location = New System.Drawing.Point(9, 11)
        Me.ComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComName.Name = "ComName"
        Me.ComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Properties.ReadOnly = True
        Me.ComName.Size = New System.Drawing.Size(245, 22)
        Me.ComName.TabIndex = 8
        Me.ComName.Tag = "CLEAR"
        '
        'LabelControl20
        '
        Me.LabelControl20.Location = New System.Drawing.Point(887, 50)
        Me.LabelControl20.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl20.TabIndex = 9
        Me.LabelControl20.Text = "الـتـاريـخ :"
        '
        'SaveDate
        '
        Me.SaveDate.EditValue = Nothing
        Me.SaveDate.EnterMoveNextControl = True
        Me.SaveDate.Location = New System.Drawing.Point(778, 46)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SaveDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SaveDate.Size = New System.Drawing.Size(104, 22)
        Me.SaveDate.TabIndex = 10
        Me.SaveDate.TabStop = False
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(836, 80)
        Me.EiadaTypeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(46, 22)
        Me.EiadaTypeNo.TabIndex = 25
        Me.EiadaTypeNo.TabStop = False
        Me.EiadaTypeNo.Tag = ""
        Me.EiadaTypeNo.Visible = False
        '
        'LabelControl45
        '
        Me.LabelControl45.Location = New System.Drawing.Point(887, 84)
        Me.LabelControl45.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl45.Name = "LabelControl45"
        Me.LabelControl45.Size = New System.Drawing.Size(48, 18)
        Me.LabelControl45.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl45.TabIndex = 24
        Me.LabelControl45.Text = "نوع القسم :"
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(778, 80)
        Me.EiadaTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaTypeName.Size = New System.Drawing.Size(104, 22)
        Me.EiadaTypeName.TabIndex = 26
        Me.EiadaTypeName.Tag = ""
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(657, 80)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(46, 22)
        Me.EiadaNo.TabIndex = 28
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Visible = False
        '
        'DocNo
        '
        Me.DocNo.EnterMoveNextControl = True
        Me.DocNo.Location = New System.Drawing.Point(337, 80)
        Me.DocNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocNo.Name = "DocNo"
        Me.DocNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocNo.Properties.ReadOnly = True
        Me.DocNo.Size = New System.Drawing.Size(46, 22)
        Me.DocNo.TabIndex = 31
        Me.DocNo.TabStop = False
        Me.DocNo.Visible = False
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(471, 80)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(232, 22)
        Me.EiadaName.TabIndex = 29
        '
        'DocName
        '
        Me.DocName.Location = New System.Drawing.Point(212, 80)
        Me.DocName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocName.Name = "DocName"
        Me.DocName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.DocName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.MaxLength = 50
        Me.DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DocName.Size = New System.Drawing.Size(171, 22)
        Me.DocName.TabIndex = 32
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(394, 84)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl16.TabIndex = 30
        Me.LabelControl16.Text = "اسـم الـطـبـيـب :"
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(709, 84)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl17.TabIndex = 27
        Me.LabelControl17.Text = "اسـم الـقـسـم :"
        '
        'LabelControl25
        '
        Me.LabelControl25.Location = New System.Drawing.Point(709, 50)
        Me.LabelControl25.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl25.Name = "LabelControl25"
        Me.LabelControl25.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl25.TabIndex = 11
        Me.LabelControl25.Text = "الـفـتـرة :"
        '
        'VisitFatra
        '
        Me.VisitFatra.Location = New System.Drawing.Point(592, 46)
        Me.VisitFatra.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.VisitFatra.Name = "VisitFatra"
        Me.VisitFatra.Properties.Appearance.Options.UseTextOptions = True
        Me.VisitFatra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VisitFatra.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.VisitFatra.Properties.Items.AddRange(New Object() {"صباحية", "مسائية", "ليلية", "مناوبة"})
        Me.VisitFatra.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.VisitFatra.Size = New System.Drawing.Size(111, 22)
        Me.VisitFatra.TabIndex = 12
        Me.VisitFatra.TabStop = False
        '
        'BtnSearchSick
        '
        Me.BtnSearchSick.AllowFocus = False
        Me.BtnSearchSick.ImageOptions.SvgImage = CType(resources.GetObject("btn_search.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearchSick.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnSearchSick.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnSearchSick.Location = New System.Drawing.Point(339, 11)
        Me.BtnSearchSick.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnSearchSick.Name = "BtnSearchSick"
        Me.BtnSearchSick.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnSearchSick.Size = New System.Drawing.Size(25, 20)
        Me.BtnSearchSick.TabIndex = 5
        Me.BtnSearchSick.TabStop = False
        '
        'SickNo
        '
        Me.SickNo.EnterMoveNextControl = True
        Me.SickNo.Location = New System.Drawing.Point(778, 11)
        Me.SickNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickNo.Name = "SickNo"
        Me.SickNo.Properties.Appearance.Options.UseTextOptions = True
        Me.SickNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.Size = New System.Drawing.Size(104, 22)
        Me.SickNo.TabIndex = 1
        Me.SickNo.TabStop = False
        Me.SickNo.Tag = "CLEAR"
        '
        'SickName
        '
        Me.SickName.EnterMoveNextControl = True
        Me.SickName.Location = New System.Drawing.Point(339, 11)
        Me.SickName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickName.Name = "SickName"
        Me.SickName.Properties.Appearance.Options.UseTextOptions = True
        Me.SickName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.Properties.ReadOnly = True
        Me.SickName.Size = New System.Drawing.Size(364, 22)
        Me.SickName.TabIndex = 4
        Me.SickName.Tag = "CLEAR"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(887, 15)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقـم الحـالة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(709, 15)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "اسـم الحـالة :"
        '
        'PopupMenu1
        '
        Me.PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.Bar_makhzon_haraka), New DevExpress.XtraBars.LinkPersistInfo(Me.Bar_item_haraka), New DevExpress.XtraBars.LinkPersistInfo(Me.Bar_item_card), New DevExpress.XtraBars.LinkPersistInfo(Me.Bar_item_delete)})
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'Bar_makhzon_haraka
        '
        Me.Bar_makhzon_haraka.Caption = "حـركـة الـمـخـزون"
        Me.Bar_makhzon_haraka.Id = 0
        Me.Bar_makhzon_haraka.Name = "Bar_makhzon_haraka"
        '
        'Bar_item_haraka
        '
        Me.Bar_item_haraka.Caption = "حـركـة صـنـف"
        Me.Bar_item_haraka.Id = 1
        Me.Bar_item_haraka.Name = "Bar_item_haraka"
        '
        'Bar_item_card
        '
        Me.Bar_item_card.Caption = "عرض بطاقة الصنف"
        Me.Bar_item_card.Id = 3
        Me.Bar_item_card.Name = "Bar_item_card"
        '
        'Bar_item_delete
        '
        Me.Bar_item_delete.Caption = "حـذف الـصـنـف"
        Me.Bar_item_delete.Id = 4
        Me.Bar_item_delete.Name = "Bar_item_delete"
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.InvoicePrintMenu.Manager = Me.BarManager1
        Me.InvoicePrintMenu.Name = "InvoicePrintMenu"
        Me.PrintSummaryCommand.Caption = "طباعة بيان إجمالي (إيصال)"
        Me.PrintSummaryCommand.Id = 5
        Me.PrintSummaryCommand.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PreviewInvoiceCommand.Caption = "معاينة الفاتورة التفصيلية"
        Me.PreviewInvoiceCommand.Id = 6
        Me.PreviewInvoiceCommand.ImageOptions.SvgImage = CType(resources.GetObject("btn_search.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PreviewSummaryCommand.Caption = "معاينة البيان الإجمالي"
        Me.PreviewSummaryCommand.Id = 7
        Me.PreviewSummaryCommand.ImageOptions.SvgImage = CType(resources.GetObject("btn_search.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.PrintSummaryCommand, Me.PreviewInvoiceCommand, Me.PreviewSummaryCommand})
        Me.InvoicePrintMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PrintSummaryCommand), New DevExpress.XtraBars.LinkPersistInfo(Me.PreviewInvoiceCommand), New DevExpress.XtraBars.LinkPersistInfo(Me.PreviewSummaryCommand)})
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.Bar_makhzon_haraka, Me.Bar_item_haraka, Me.Bar_item_card, Me.Bar_item_delete})
        Me.BarManager1.MaxItemId = 8
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlTop.Size = New System.Drawing.Size(956, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 590)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlBottom.Size = New System.Drawing.Size(956, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 590)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(956, 0)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 590)
        '
        'TempFatTimer
        '
        Me.TempFatTimer.Interval = 60000
        '
        'FrmSickFatora
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(956, 590)
        Me.Controls.Add(Me.SideFill2)
        Me.Controls.Add(Me.SideTop)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmSickFatora"
        Me.InitializeMedicalOrderLayout()
        Me.InitializeQuickServiceSearch()
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "فـاتـورة الـخـدمـة"
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.G_TxtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.G_DateTimeOffsetEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ch_doc_call.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideFill2.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.ComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alkhasm_nisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_2.ResumeLayout(False)
        Me.Group_2.PerformLayout()
        CType(Me.ch_private.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ch_company.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alsafy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alkhasm_type.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alkhasm.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.total_almadfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.total.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PayMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChAjel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        CType(Me.GrpopFeild, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpopFeild.ResumeLayout(False)
        Me.GrpopFeild.PerformLayout()
        Me.SideTop.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.FatoraNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ch_hide_melsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.melsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.esal_no.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VisitFatra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvoicePrintMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        ' 
        ' SourceEncounterID
        ' 
        Me.SourceEncounterID.Name = "SourceEncounterID"
        Me.SourceEncounterID.Visible = False
        Me.SourceEncounterID.TabStop = False
        Me.Controls.Add(Me.SourceEncounterID)
        ' 
        ' ClassificationEditor
        ' 
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = DockStyle.Left
        Me.ClassificationEditor.Size = New Size(30, 28)
        Me.ClassificationEditor.Visible = False
        Me.LabelControl69.Controls.Add(Me.ClassificationEditor)
        Me.ResumeLayout(False)
        Me.PerformLayout()

        ' 
        ' DeletedDocumentLable
        ' 
        Me.DeletedDocumentLable.Name = "DeletedDocumentLable"
        Me.DeletedDocumentLable.Text = "مستند محذوف"
        Me.DeletedDocumentLable.Visible = False
        ' 
        ' StateVerifiedLock
        ' 
        Me.StateVerifiedLock.Name = "StateVerifiedLock"
        Me.StateVerifiedLock.Text = "مستند مقفل"
        Me.StateVerifiedLock.Visible = False
    End Sub
End Class
