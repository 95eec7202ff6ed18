Partial Class FrmHarakatAmalyat
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHarakatAmalyat))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_IDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_amalya_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G__doc_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_com_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_doc_type = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_doc_alqema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.ToEnterNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl49 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.FromEnterNo = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSearchSick = New DevExpress.XtraEditors.SimpleButton()
        Me.SickNo = New DevExpress.XtraEditors.TextEdit()
        Me.SickName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.DocNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.from_amalya = New DevExpress.XtraEditors.TextEdit()
        Me.to_amalya = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSearchTreeCost = New DevExpress.XtraEditors.SimpleButton()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.CmbShift = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblShift = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_Search = New DevExpress.XtraEditors.SimpleButton()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideTop.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.ToEnterNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromEnterNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.from_amalya.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.to_amalya.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbShift.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(3, 114)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(965, 409)
        Me.SideFill.TabIndex = 14
        Me.SideFill.TabStop = False
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(965, 409)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.EvenRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Lines.Options.UseFont = True
        Me.GridView1.AppearancePrint.Lines.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.OddRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Preview.Options.UseFont = True
        Me.GridView1.AppearancePrint.Preview.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseFont = True
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_IDNumber, Me.colSaveDate, Me.G_amalya_no, Me.colSickName, Me.colEiadaName, Me.G__doc_name, Me.G_com_name, Me.colItemName, Me.G_doc_type, Me.G_doc_alqema, Me.colSaveUserName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsPrint.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsPrint.PrintFooter = False
        Me.GridView1.OptionsPrint.PrintGroupFooter = False
        Me.GridView1.OptionsPrint.PrintVertLines = False
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'G_IDNumber
        '
        Me.G_IDNumber.AppearanceCell.Options.UseTextOptions = True
        Me.G_IDNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_IDNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_IDNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.G_IDNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_IDNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_IDNumber.Caption = "ت.م"
        Me.G_IDNumber.FieldName = "IDNumber"
        Me.G_IDNumber.Name = "G_IDNumber"
        Me.G_IDNumber.MinWidth = 70
        Me.G_IDNumber.OptionsColumn.AllowEdit = False
        Me.G_IDNumber.OptionsColumn.AllowFocus = False
        Me.G_IDNumber.Width = 30
        '
        'colSaveDate
        '
        Me.colSaveDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSaveDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSaveDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveDate.Caption = "التاريخ"
        Me.colSaveDate.FieldName = "SaveDate"
        Me.colSaveDate.Name = "colSaveDate"
        Me.colSaveDate.Visible = True
        Me.colSaveDate.VisibleIndex = 0
        Me.colSaveDate.MinWidth = 90
        Me.colSaveDate.Width = 130
        Me.colSaveDate.OptionsColumn.AllowEdit = False
        Me.colSaveDate.OptionsColumn.AllowFocus = False
        '
        'G_amalya_no
        '
        Me.G_amalya_no.AppearanceCell.Options.UseTextOptions = True
        Me.G_amalya_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_amalya_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_amalya_no.AppearanceHeader.Options.UseTextOptions = True
        Me.G_amalya_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_amalya_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_amalya_no.Caption = "رقم العملية"
        Me.G_amalya_no.FieldName = "AmalyaNo"
        Me.G_amalya_no.Name = "G_amalya_no"
        Me.G_amalya_no.Visible = True
        Me.G_amalya_no.VisibleIndex = 1
        Me.G_amalya_no.MinWidth = 90
        Me.G_amalya_no.Width = 100
        Me.G_amalya_no.OptionsColumn.AllowEdit = False
        Me.G_amalya_no.OptionsColumn.AllowFocus = False
        '
        'colSickName
        '
        Me.colSickName.AppearanceCell.Options.UseTextOptions = True
        Me.colSickName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickName.Caption = "اسم الحالة"
        Me.colSickName.FieldName = "SickName"
        Me.colSickName.Name = "colSickName"
        Me.colSickName.Visible = True
        Me.colSickName.VisibleIndex = 2
        Me.colSickName.MinWidth = 90
        Me.colSickName.Width = 130
        Me.colSickName.OptionsColumn.AllowEdit = False
        Me.colSickName.OptionsColumn.AllowFocus = False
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
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 3
        Me.colEiadaName.MinWidth = 90
        Me.colEiadaName.Width = 130
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        '
        'G__doc_name
        '
        Me.G__doc_name.AppearanceCell.Options.UseTextOptions = True
        Me.G__doc_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G__doc_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G__doc_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G__doc_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G__doc_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G__doc_name.Caption = "اسم الطبيب"
        Me.G__doc_name.FieldName = "DocName"
        Me.G__doc_name.Name = "G__doc_name"
        Me.G__doc_name.Visible = True
        Me.G__doc_name.VisibleIndex = 4
        Me.G__doc_name.MinWidth = 90
        Me.G__doc_name.Width = 130
        Me.G__doc_name.OptionsColumn.AllowEdit = False
        Me.G__doc_name.OptionsColumn.AllowFocus = False
        '
        'G_com_name
        '
        Me.G_com_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_com_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_com_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_name.Caption = "شركة التأمين"
        Me.G_com_name.FieldName = "ComName"
        Me.G_com_name.Name = "G_com_name"
        Me.G_com_name.Visible = True
        Me.G_com_name.VisibleIndex = 5
        Me.G_com_name.MinWidth = 90
        Me.G_com_name.Width = 130
        Me.G_com_name.OptionsColumn.AllowEdit = False
        Me.G_com_name.OptionsColumn.AllowFocus = False
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسم الخدمة"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 6
        Me.colItemName.MinWidth = 90
        Me.colItemName.Width = 130
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        '
        'G_doc_type
        '
        Me.G_doc_type.AppearanceCell.Options.UseTextOptions = True
        Me.G_doc_type.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_type.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_type.AppearanceHeader.Options.UseTextOptions = True
        Me.G_doc_type.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_type.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_type.Caption = "الصفة"
        Me.G_doc_type.FieldName = "DocType"
        Me.G_doc_type.Name = "G_doc_type"
        Me.G_doc_type.Visible = True
        Me.G_doc_type.VisibleIndex = 7
        Me.G_doc_type.MinWidth = 90
        Me.G_doc_type.Width = 130
        Me.G_doc_type.OptionsColumn.AllowEdit = False
        Me.G_doc_type.OptionsColumn.AllowFocus = False
        Me.G_doc_type.OptionsColumn.ReadOnly = True
        '
        'G_doc_alqema
        '
        Me.G_doc_alqema.AppearanceCell.Options.UseTextOptions = True
        Me.G_doc_alqema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_alqema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_alqema.AppearanceHeader.Options.UseTextOptions = True
        Me.G_doc_alqema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_alqema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_alqema.Caption = "القيمة"
        Me.G_doc_alqema.FieldName = "DocAlqema"
        Me.G_doc_alqema.Name = "G_doc_alqema"
        Me.G_doc_alqema.Visible = True
        Me.G_doc_alqema.VisibleIndex = 8
        Me.G_doc_alqema.MinWidth = 90
        Me.G_doc_alqema.Width = 100
        Me.G_doc_alqema.OptionsColumn.AllowEdit = False
        Me.G_doc_alqema.OptionsColumn.AllowFocus = False
        '
        'colSaveUserName
        '
        Me.colSaveUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colSaveUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveUserName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSaveUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveUserName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveUserName.Caption = "اسم المستخدم"
        Me.colSaveUserName.FieldName = "SaveUserName"
        Me.colSaveUserName.Name = "colSaveUserName"
        Me.colSaveUserName.Visible = True
        Me.colSaveUserName.VisibleIndex = 9
        Me.colSaveUserName.MinWidth = 90
        Me.colSaveUserName.Width = 130
        Me.colSaveUserName.OptionsColumn.AllowEdit = False
        Me.colSaveUserName.OptionsColumn.AllowFocus = False
        Me.colSaveUserName.OptionsColumn.ReadOnly = True
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 114)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(3, 409)
        Me.SideRight.TabIndex = 12
        Me.SideRight.TabStop = False
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(968, 114)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 409)
        Me.SideLeft.TabIndex = 13
        Me.SideLeft.TabStop = False
        '
        'SideTop
        '
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.Group_1)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(971, 114)
        Me.SideTop.TabIndex = 10
        Me.SideTop.TabStop = False
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.LabelControl3)
        Me.Group_1.Controls.Add(Me.ToEnterNo)
        Me.Group_1.Controls.Add(Me.LabelControl49)
        Me.Group_1.Controls.Add(Me.LabelControl11)
        Me.Group_1.Controls.Add(Me.FromEnterNo)
        Me.Group_1.Controls.Add(Me.BtnSearchSick)
        Me.Group_1.Controls.Add(Me.SickNo)
        Me.Group_1.Controls.Add(Me.SickName)
        Me.Group_1.Controls.Add(Me.LabelControl8)
        Me.Group_1.Controls.Add(Me.ItemID)
        Me.Group_1.Controls.Add(Me.ItemName)
        Me.Group_1.Controls.Add(Me.LabelControl4)
        Me.Group_1.Controls.Add(Me.EiadaTypeNo)
        Me.Group_1.Controls.Add(Me.LabelControl45)
        Me.Group_1.Controls.Add(Me.EiadaTypeName)
        Me.Group_1.Controls.Add(Me.EiadaNo)
        Me.Group_1.Controls.Add(Me.DocNo)
        Me.Group_1.Controls.Add(Me.EiadaName)
        Me.Group_1.Controls.Add(Me.DocName)
        Me.Group_1.Controls.Add(Me.LabelControl16)
        Me.Group_1.Controls.Add(Me.LabelControl17)
        Me.Group_1.Controls.Add(Me.from_amalya)
        Me.Group_1.Controls.Add(Me.to_amalya)
        Me.Group_1.Controls.Add(Me.LabelControl5)
        Me.Group_1.Controls.Add(Me.LabelControl6)
        Me.Group_1.Controls.Add(Me.BtnSearchTreeCost)
        Me.Group_1.Controls.Add(Me.TreeCostID)
        Me.Group_1.Controls.Add(Me.TreeCostName)
        Me.Group_1.Controls.Add(Me.LabelControl10)
        Me.Group_1.Controls.Add(Me.LabelControl2)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.ToDate)
        Me.Group_1.Controls.Add(Me.FromDate)
        Me.Group_1.Controls.Add(Me.CmbShift)
        Me.Group_1.Controls.Add(Me.LblShift)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_1.Location = New System.Drawing.Point(1, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.ShowCaption = False
        Me.Group_1.Size = New System.Drawing.Size(970, 152)
        Me.Group_1.TabIndex = 0
        Me.Group_1.Text = "البحث"
        '
        'CmbShift
        '
        Me.CmbShift.EditValue = "الكل"
        Me.CmbShift.EnterMoveNextControl = True
        Me.CmbShift.Location = New System.Drawing.Point(657, 113)
        Me.CmbShift.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.CmbShift.Name = "CmbShift"
        Me.CmbShift.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.CmbShift.Properties.Appearance.Options.UseFont = True
        Me.CmbShift.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbShift.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbShift.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbShift.Properties.Items.AddRange(New Object() {"الكل"})
        Me.CmbShift.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbShift.Size = New System.Drawing.Size(224, 20)
        Me.CmbShift.TabIndex = 78
        Me.CmbShift.TabStop = False
        '
        'LblShift
        '
        Me.LblShift.Location = New System.Drawing.Point(887, 117)
        Me.LblShift.Name = "LblShift"
        Me.LblShift.Size = New System.Drawing.Size(44, 13)
        Me.LblShift.TabIndex = 79
        Me.LblShift.Text = "الوردية :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(521, 19)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(19, 13)
        Me.LabelControl3.TabIndex = 41
        Me.LabelControl3.Text = "من :"
        '
        'ToEnterNo
        '
        Me.ToEnterNo.EnterMoveNextControl = True
        Me.ToEnterNo.Location = New System.Drawing.Point(316, 15)
        Me.ToEnterNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ToEnterNo.Name = "ToEnterNo"
        Me.ToEnterNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ToEnterNo.Properties.Appearance.Options.UseFont = True
        Me.ToEnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ToEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToEnterNo.Size = New System.Drawing.Size(70, 20)
        Me.ToEnterNo.TabIndex = 40
        Me.ToEnterNo.TabStop = False
        '
        'LabelControl49
        '
        Me.LabelControl49.Location = New System.Drawing.Point(546, 19)
        Me.LabelControl49.Name = "LabelControl49"
        Me.LabelControl49.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl49.TabIndex = 37
        Me.LabelControl49.Text = "رقم الدخول :"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(392, 19)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(24, 13)
        Me.LabelControl11.TabIndex = 39
        Me.LabelControl11.Text = "إلي :"
        '
        'FromEnterNo
        '
        Me.FromEnterNo.EnterMoveNextControl = True
        Me.FromEnterNo.Location = New System.Drawing.Point(434, 15)
        Me.FromEnterNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FromEnterNo.Name = "FromEnterNo"
        Me.FromEnterNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.FromEnterNo.Properties.Appearance.Options.UseFont = True
        Me.FromEnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.FromEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromEnterNo.Size = New System.Drawing.Size(81, 20)
        Me.FromEnterNo.TabIndex = 38
        Me.FromEnterNo.TabStop = False
        '
        'BtnSearchSick
        '
        Me.BtnSearchSick.AllowFocus = False
        Me.BtnSearchSick.ImageOptions.Image = CType(resources.GetObject("BtnSearchSick.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchSick.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchSick.Location = New System.Drawing.Point(615, 80)
        Me.BtnSearchSick.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnSearchSick.Name = "BtnSearchSick"
        Me.BtnSearchSick.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnSearchSick.Size = New System.Drawing.Size(25, 20)
        Me.BtnSearchSick.TabIndex = 36
        Me.BtnSearchSick.TabStop = False
        '
        'SickNo
        '
        Me.SickNo.EnterMoveNextControl = True
        Me.SickNo.Location = New System.Drawing.Point(836, 80)
        Me.SickNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickNo.Name = "SickNo"
        Me.SickNo.Properties.Appearance.Options.UseTextOptions = True
        Me.SickNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.Size = New System.Drawing.Size(46, 20)
        Me.SickNo.TabIndex = 33
        Me.SickNo.TabStop = False
        Me.SickNo.Tag = ""
        Me.SickNo.Visible = False
        '
        'SickName
        '
        Me.SickName.EnterMoveNextControl = True
        Me.SickName.Location = New System.Drawing.Point(615, 80)
        Me.SickName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickName.Name = "SickName"
        Me.SickName.Properties.Appearance.Options.UseTextOptions = True
        Me.SickName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.Properties.ReadOnly = True
        Me.SickName.Size = New System.Drawing.Size(267, 20)
        Me.SickName.TabIndex = 35
        Me.SickName.TabStop = False
        Me.SickName.Tag = ""
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(888, 84)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl8.TabIndex = 34
        Me.LabelControl8.Text = "اسم الحالة :"
        '
        'ItemID
        '
        Me.ItemID.EnterMoveNextControl = True
        Me.ItemID.Location = New System.Drawing.Point(494, 80)
        Me.ItemID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ItemID.Properties.Appearance.Options.UseFont = True
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.ReadOnly = True
        Me.ItemID.Size = New System.Drawing.Size(46, 20)
        Me.ItemID.TabIndex = 18
        Me.ItemID.TabStop = False
        Me.ItemID.Visible = False
        '
        'ItemName
        '
        Me.ItemName.EnterMoveNextControl = True
        Me.ItemName.Location = New System.Drawing.Point(316, 80)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ItemName.Properties.Appearance.Options.UseFont = True
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.ItemName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemName.Properties.MaxLength = 50
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.Size = New System.Drawing.Size(224, 20)
        Me.ItemName.TabIndex = 19
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(550, 84)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl4.TabIndex = 17
        Me.LabelControl4.Text = "الخدمة :"
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(836, 48)
        Me.EiadaTypeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(46, 20)
        Me.EiadaTypeNo.TabIndex = 3
        Me.EiadaTypeNo.TabStop = False
        Me.EiadaTypeNo.Tag = ""
        Me.EiadaTypeNo.Visible = False
        '
        'LabelControl45
        '
        Me.LabelControl45.Location = New System.Drawing.Point(887, 52)
        Me.LabelControl45.Name = "LabelControl45"
        Me.LabelControl45.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl45.TabIndex = 2
        Me.LabelControl45.Text = "نوع القسم :"
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(615, 48)
        Me.EiadaTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeName.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EiadaTypeName.Size = New System.Drawing.Size(267, 20)
        Me.EiadaTypeName.TabIndex = 4
        Me.EiadaTypeName.Tag = ""
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(494, 48)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(46, 20)
        Me.EiadaNo.TabIndex = 6
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Visible = False
        '
        'DocNo
        '
        Me.DocNo.EnterMoveNextControl = True
        Me.DocNo.Location = New System.Drawing.Point(188, 48)
        Me.DocNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocNo.Name = "DocNo"
        Me.DocNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.DocNo.Properties.Appearance.Options.UseFont = True
        Me.DocNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocNo.Properties.ReadOnly = True
        Me.DocNo.Size = New System.Drawing.Size(46, 20)
        Me.DocNo.TabIndex = 9
        Me.DocNo.TabStop = False
        Me.DocNo.Visible = False
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(316, 48)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaName.Properties.Appearance.Options.UseFont = True
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(224, 20)
        Me.EiadaName.TabIndex = 7
        '
        'DocName
        '
        Me.DocName.EnterMoveNextControl = True
        Me.DocName.Location = New System.Drawing.Point(10, 48)
        Me.DocName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocName.Name = "DocName"
        Me.DocName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.DocName.Properties.Appearance.Options.UseFont = True
        Me.DocName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.DocName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.MaxLength = 50
        Me.DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DocName.Size = New System.Drawing.Size(224, 20)
        Me.DocName.TabIndex = 10
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(239, 52)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl16.TabIndex = 8
        Me.LabelControl16.Text = "اسم الطبيب :"
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(546, 52)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl17.TabIndex = 5
        Me.LabelControl17.Text = "اسم القسم :"
        '
        'from_amalya
        '
        Me.from_amalya.EditValue = ""
        Me.from_amalya.EnterMoveNextControl = True
        Me.from_amalya.Location = New System.Drawing.Point(159, 15)
        Me.from_amalya.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.from_amalya.Name = "from_amalya"
        Me.from_amalya.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.from_amalya.Properties.Appearance.Options.UseFont = True
        Me.from_amalya.Properties.Appearance.Options.UseTextOptions = True
        Me.from_amalya.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.from_amalya.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.from_amalya.Size = New System.Drawing.Size(75, 20)
        Me.from_amalya.TabIndex = 25
        '
        'to_amalya
        '
        Me.to_amalya.EditValue = ""
        Me.to_amalya.EnterMoveNextControl = True
        Me.to_amalya.Location = New System.Drawing.Point(10, 15)
        Me.to_amalya.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.to_amalya.Name = "to_amalya"
        Me.to_amalya.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.to_amalya.Properties.Appearance.Options.UseFont = True
        Me.to_amalya.Properties.Appearance.Options.UseTextOptions = True
        Me.to_amalya.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.to_amalya.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.to_amalya.Size = New System.Drawing.Size(75, 20)
        Me.to_amalya.TabIndex = 27
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.Location = New System.Drawing.Point(91, 19)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl5.TabIndex = 26
        Me.LabelControl5.Text = "إلي عملية :"
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(239, 19)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl6.TabIndex = 24
        Me.LabelControl6.Text = "من عملية :"
        '
        'BtnSearchTreeCost
        '
        Me.BtnSearchTreeCost.AllowFocus = False
        Me.BtnSearchTreeCost.ImageOptions.Image = CType(resources.GetObject("BtnSearchTreeCost.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchTreeCost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchTreeCost.Location = New System.Drawing.Point(10, 80)
        Me.BtnSearchTreeCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnSearchTreeCost.Name = "BtnSearchTreeCost"
        Me.BtnSearchTreeCost.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnSearchTreeCost.Size = New System.Drawing.Size(25, 20)
        Me.BtnSearchTreeCost.TabIndex = 31
        Me.BtnSearchTreeCost.TabStop = False
        '
        'TreeCostID
        '
        Me.TreeCostID.Location = New System.Drawing.Point(183, 80)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TreeCostID.Properties.Appearance.Options.UseFont = True
        Me.TreeCostID.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostID.Size = New System.Drawing.Size(51, 20)
        Me.TreeCostID.TabIndex = 29
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(10, 80)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TreeCostName.Properties.Appearance.Options.UseFont = True
        Me.TreeCostName.Size = New System.Drawing.Size(224, 20)
        Me.TreeCostName.TabIndex = 30
        '
        'LabelControl10
        '
        Me.LabelControl10.Appearance.Options.UseFont = True
        Me.LabelControl10.Location = New System.Drawing.Point(238, 84)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl10.TabIndex = 28
        Me.LabelControl10.Text = "مركز التكلفة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(723, 19)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl2.TabIndex = 22
        Me.LabelControl2.Text = "إلي تاريخ :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(887, 19)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(51, 13)
        Me.LabelControl1.TabIndex = 20
        Me.LabelControl1.Text = "من تاريخ :"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.EnterMoveNextControl = True
        Me.ToDate.Location = New System.Drawing.Point(615, 15)
        Me.ToDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ToDate.Properties.Appearance.Options.UseFont = True
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(103, 20)
        Me.ToDate.TabIndex = 23
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(779, 15)
        Me.FromDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.FromDate.Properties.Appearance.Options.UseFont = True
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(103, 20)
        Me.FromDate.TabIndex = 21
        '
        'SidePanel1
        '
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.PanelControl1)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel1.Location = New System.Drawing.Point(0, 523)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(971, 54)
        Me.SidePanel1.TabIndex = 15
        Me.SidePanel1.TabStop = False
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.btn_Search)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(971, 54)
        Me.PanelControl1.TabIndex = 11
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(789, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(60, 50)
        Me.BtnPrint.TabIndex = 17
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F2)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(849, 2)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(60, 50)
        Me.BtnNew.TabIndex = 11
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'btn_Search
        '
        Me.btn_Search.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_Search.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_Search.ImageOptions.SvgImage = CType(resources.GetObject("btn_Search.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_Search.Location = New System.Drawing.Point(909, 2)
        Me.btn_Search.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_Search.Name = "btn_Search"
        Me.btn_Search.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_Search.Size = New System.Drawing.Size(60, 50)
        Me.btn_Search.TabIndex = 18
        Me.btn_Search.ToolTip = "بحث"
        '
        'FrmHarakatAmalyat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(971, 577)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideTop)
        Me.Controls.Add(Me.SidePanel1)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmHarakatAmalyat"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تقرير حركة العمليات"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideTop.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.ToEnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromEnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.from_amalya.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.to_amalya.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbShift.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.ReportSectionRange = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionContext = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSickName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutEiadaTypeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutEiadaName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutDocName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutCmbShift = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutfrom_amalya = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutto_amalya = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromEnterNo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToEnterNo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSickName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutEiadaTypeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutEiadaName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutDocName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutCmbShift, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutfrom_amalya, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutto_amalya, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromEnterNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToEnterNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.Size = New System.Drawing.Size(840, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'FromDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 0
        Me.FromDate.TabStop = True
        '
        'ReportLayoutFromDate
        '
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.FromDate.ToolTip = "من تاريخ"
        Me.FromDate.Visible = True
        '
        'ToDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToDate.TabIndex = 1
        Me.ToDate.TabStop = True
        '
        'ReportLayoutToDate
        '
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ToDate.Visible = True
        '
        'SickName
        '
        Me.ReportFilterLayout.Controls.Add(Me.SickName)
        Me.SickName.Dock = System.Windows.Forms.DockStyle.None
        Me.SickName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SickName.TabIndex = 2
        Me.SickName.TabStop = True
        '
        'ReportLayoutSickName
        '
        Me.ReportLayoutSickName.Name = "ReportLayoutSickName"
        Me.ReportLayoutSickName.Control = Me.SickName
        Me.ReportLayoutSickName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSickName.Text = "اسم الحالة :"
        Me.ReportLayoutSickName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutSickName.TextToControlDistance = 6
        Me.ReportLayoutSickName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutSickName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutSickName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSickName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutSickName.TextSize = New System.Drawing.Size(69, 18)
        Me.SickName.Properties.Appearance.Options.UseTextOptions = True
        Me.SickName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSickName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutSickName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutSickName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.SickName.ToolTip = "اسم الحالة"
        Me.SickName.Visible = True
        Me.SickName.Controls.Add(Me.BtnSearchSick)
        Me.BtnSearchSick.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnSearchSick.Width = 25
        Me.BtnSearchSick.Visible = True
        '
        'BtnReportFilters
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        '
        'ReportLayoutFilterButton
        '
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutSickName, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        '
        'ReportAdvancedSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 4
        '
        'ReportLayoutSummary
        '
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "القسم والطبيب"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'EiadaTypeName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.EiadaTypeName)
        Me.EiadaTypeName.Dock = System.Windows.Forms.DockStyle.None
        Me.EiadaTypeName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EiadaTypeName.TabIndex = 0
        Me.EiadaTypeName.TabStop = True
        '
        'ReportLayoutEiadaTypeName
        '
        Me.ReportLayoutEiadaTypeName.Name = "ReportLayoutEiadaTypeName"
        Me.ReportLayoutEiadaTypeName.Control = Me.EiadaTypeName
        Me.ReportLayoutEiadaTypeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEiadaTypeName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutEiadaTypeName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutEiadaTypeName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutEiadaTypeName.Text = "نوع القسم :"
        Me.ReportLayoutEiadaTypeName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutEiadaTypeName.TextToControlDistance = 6
        Me.ReportLayoutEiadaTypeName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutEiadaTypeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutEiadaTypeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEiadaTypeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutEiadaTypeName.TextSize = New System.Drawing.Size(88, 18)
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEiadaTypeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutEiadaTypeName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutEiadaTypeName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.EiadaTypeName.ToolTip = "نوع القسم"
        Me.EiadaTypeName.Visible = True
        '
        'EiadaName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.EiadaName)
        Me.EiadaName.Dock = System.Windows.Forms.DockStyle.None
        Me.EiadaName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EiadaName.TabIndex = 1
        Me.EiadaName.TabStop = True
        '
        'ReportLayoutEiadaName
        '
        Me.ReportLayoutEiadaName.Name = "ReportLayoutEiadaName"
        Me.ReportLayoutEiadaName.Control = Me.EiadaName
        Me.ReportLayoutEiadaName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEiadaName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutEiadaName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutEiadaName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutEiadaName.Text = "القسم :"
        Me.ReportLayoutEiadaName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutEiadaName.TextToControlDistance = 6
        Me.ReportLayoutEiadaName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutEiadaName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutEiadaName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEiadaName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutEiadaName.TextSize = New System.Drawing.Size(88, 18)
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEiadaName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutEiadaName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutEiadaName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.EiadaName.ToolTip = "القسم"
        Me.EiadaName.Visible = True
        '
        'DocName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.DocName)
        Me.DocName.Dock = System.Windows.Forms.DockStyle.None
        Me.DocName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DocName.TabIndex = 2
        Me.DocName.TabStop = True
        '
        'ReportLayoutDocName
        '
        Me.ReportLayoutDocName.Name = "ReportLayoutDocName"
        Me.ReportLayoutDocName.Control = Me.DocName
        Me.ReportLayoutDocName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDocName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutDocName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutDocName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutDocName.Text = "الطبيب :"
        Me.ReportLayoutDocName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutDocName.TextToControlDistance = 6
        Me.ReportLayoutDocName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutDocName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutDocName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDocName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutDocName.TextSize = New System.Drawing.Size(88, 18)
        Me.DocName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDocName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutDocName.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutDocName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.DocName.ToolTip = "الطبيب"
        Me.DocName.Visible = True
        '
        'ItemName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ItemName)
        Me.ItemName.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ItemName.TabIndex = 3
        Me.ItemName.TabStop = True
        '
        'ReportLayoutItemName
        '
        Me.ReportLayoutItemName.Name = "ReportLayoutItemName"
        Me.ReportLayoutItemName.Control = Me.ItemName
        Me.ReportLayoutItemName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutItemName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutItemName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutItemName.Text = "الخدمة :"
        Me.ReportLayoutItemName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutItemName.TextToControlDistance = 6
        Me.ReportLayoutItemName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemName.TextSize = New System.Drawing.Size(88, 18)
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutItemName.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutItemName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ItemName.ToolTip = "الخدمة"
        Me.ItemName.Visible = True
        '
        'CmbShift
        '
        Me.ReportDrawerLayout.Controls.Add(Me.CmbShift)
        Me.CmbShift.Dock = System.Windows.Forms.DockStyle.None
        Me.CmbShift.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CmbShift.TabIndex = 4
        Me.CmbShift.TabStop = True
        '
        'ReportLayoutCmbShift
        '
        Me.ReportLayoutCmbShift.Name = "ReportLayoutCmbShift"
        Me.ReportLayoutCmbShift.Control = Me.CmbShift
        Me.ReportLayoutCmbShift.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbShift.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutCmbShift.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutCmbShift.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutCmbShift.Text = "الوردية :"
        Me.ReportLayoutCmbShift.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutCmbShift.TextToControlDistance = 6
        Me.ReportLayoutCmbShift.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutCmbShift.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutCmbShift.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbShift.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutCmbShift.TextSize = New System.Drawing.Size(88, 18)
        Me.CmbShift.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbShift.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbShift.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbShift.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutCmbShift.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportLayoutCmbShift.OptionsTableLayoutItem.ColumnIndex = 0
        Me.CmbShift.ToolTip = "الوردية"
        Me.CmbShift.Visible = True
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutEiadaTypeName, Me.ReportLayoutEiadaName, Me.ReportLayoutDocName, Me.ReportLayoutItemName, Me.ReportLayoutCmbShift})
        '
        'ReportAdvancedFilters
        '
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        Me.ReportAdvancedFilters.TextVisible = True
        Me.ReportAdvancedFilters.GroupBordersVisible = True
        Me.ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}})
        Me.ReportAdvancedFilters.ExpandButtonVisible = True
        Me.ReportAdvancedFilters.Expanded = False
        '
        'ReportSectionRange
        '
        Me.ReportSectionRange.Name = "ReportSectionRange"
        Me.ReportSectionRange.Text = "نطاق العمليات"
        Me.ReportSectionRange.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionRange.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionRange.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionRange.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionRange.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionRange.OptionsTableLayoutItem.RowIndex = 0
        '
        'from_amalya
        '
        Me.ReportDrawerLayout.Controls.Add(Me.from_amalya)
        Me.from_amalya.Dock = System.Windows.Forms.DockStyle.None
        Me.from_amalya.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.from_amalya.TabIndex = 5
        Me.from_amalya.TabStop = True
        '
        'ReportLayoutfrom_amalya
        '
        Me.ReportLayoutfrom_amalya.Name = "ReportLayoutfrom_amalya"
        Me.ReportLayoutfrom_amalya.Control = Me.from_amalya
        Me.ReportLayoutfrom_amalya.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutfrom_amalya.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutfrom_amalya.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutfrom_amalya.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutfrom_amalya.Text = "من عملية :"
        Me.ReportLayoutfrom_amalya.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutfrom_amalya.TextToControlDistance = 6
        Me.ReportLayoutfrom_amalya.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutfrom_amalya.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutfrom_amalya.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutfrom_amalya.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutfrom_amalya.TextSize = New System.Drawing.Size(88, 18)
        Me.from_amalya.Properties.Appearance.Options.UseTextOptions = True
        Me.from_amalya.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.from_amalya.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutfrom_amalya.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutfrom_amalya.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutfrom_amalya.OptionsTableLayoutItem.ColumnIndex = 0
        Me.from_amalya.ToolTip = "من عملية"
        Me.from_amalya.Visible = True
        '
        'to_amalya
        '
        Me.ReportDrawerLayout.Controls.Add(Me.to_amalya)
        Me.to_amalya.Dock = System.Windows.Forms.DockStyle.None
        Me.to_amalya.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.to_amalya.TabIndex = 6
        Me.to_amalya.TabStop = True
        '
        'ReportLayoutto_amalya
        '
        Me.ReportLayoutto_amalya.Name = "ReportLayoutto_amalya"
        Me.ReportLayoutto_amalya.Control = Me.to_amalya
        Me.ReportLayoutto_amalya.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutto_amalya.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutto_amalya.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutto_amalya.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutto_amalya.Text = "إلى عملية :"
        Me.ReportLayoutto_amalya.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutto_amalya.TextToControlDistance = 6
        Me.ReportLayoutto_amalya.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutto_amalya.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutto_amalya.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutto_amalya.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutto_amalya.TextSize = New System.Drawing.Size(88, 18)
        Me.to_amalya.Properties.Appearance.Options.UseTextOptions = True
        Me.to_amalya.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.to_amalya.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutto_amalya.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutto_amalya.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutto_amalya.OptionsTableLayoutItem.ColumnIndex = 0
        Me.to_amalya.ToolTip = "إلى عملية"
        Me.to_amalya.Visible = True
        '
        'FromEnterNo
        '
        Me.ReportDrawerLayout.Controls.Add(Me.FromEnterNo)
        Me.FromEnterNo.Dock = System.Windows.Forms.DockStyle.None
        Me.FromEnterNo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromEnterNo.TabIndex = 7
        Me.FromEnterNo.TabStop = True
        '
        'ReportLayoutFromEnterNo
        '
        Me.ReportLayoutFromEnterNo.Name = "ReportLayoutFromEnterNo"
        Me.ReportLayoutFromEnterNo.Control = Me.FromEnterNo
        Me.ReportLayoutFromEnterNo.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromEnterNo.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutFromEnterNo.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutFromEnterNo.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutFromEnterNo.Text = "من رقم دخول :"
        Me.ReportLayoutFromEnterNo.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutFromEnterNo.TextToControlDistance = 6
        Me.ReportLayoutFromEnterNo.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromEnterNo.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromEnterNo.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromEnterNo.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromEnterNo.TextSize = New System.Drawing.Size(88, 18)
        Me.FromEnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.FromEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromEnterNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromEnterNo.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFromEnterNo.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutFromEnterNo.OptionsTableLayoutItem.ColumnIndex = 0
        Me.FromEnterNo.ToolTip = "من رقم دخول"
        Me.FromEnterNo.Visible = True
        '
        'ToEnterNo
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ToEnterNo)
        Me.ToEnterNo.Dock = System.Windows.Forms.DockStyle.None
        Me.ToEnterNo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToEnterNo.TabIndex = 8
        Me.ToEnterNo.TabStop = True
        '
        'ReportLayoutToEnterNo
        '
        Me.ReportLayoutToEnterNo.Name = "ReportLayoutToEnterNo"
        Me.ReportLayoutToEnterNo.Control = Me.ToEnterNo
        Me.ReportLayoutToEnterNo.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToEnterNo.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutToEnterNo.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutToEnterNo.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutToEnterNo.Text = "إلى رقم دخول :"
        Me.ReportLayoutToEnterNo.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutToEnterNo.TextToControlDistance = 6
        Me.ReportLayoutToEnterNo.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToEnterNo.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToEnterNo.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToEnterNo.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToEnterNo.TextSize = New System.Drawing.Size(88, 18)
        Me.ToEnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ToEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToEnterNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToEnterNo.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToEnterNo.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportLayoutToEnterNo.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ToEnterNo.ToolTip = "إلى رقم دخول"
        Me.ToEnterNo.Visible = True
        '
        'ReportSectionContext
        '
        Me.ReportSectionContext.Name = "ReportSectionContext"
        Me.ReportSectionContext.Text = "سياق الحركة"
        Me.ReportSectionContext.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionContext.OptionsTableLayoutItem.RowIndex = 5
        '
        'TreeCostName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeCostName.TabIndex = 9
        Me.TreeCostName.TabStop = True
        '
        'ReportLayoutTreeCostName
        '
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
        Me.ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeCostName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeCostName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        Me.ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTreeCostName.TextToControlDistance = 6
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 6
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeCostName.ToolTip = "مركز التكلفة"
        Me.TreeCostName.Visible = True
        Me.TreeCostName.Controls.Add(Me.BtnSearchTreeCost)
        Me.BtnSearchTreeCost.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnSearchTreeCost.Width = 25
        Me.BtnSearchTreeCost.Visible = True
        '
        'ReportAdvancedFilters
        '
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionRange, Me.ReportLayoutfrom_amalya, Me.ReportLayoutto_amalya, Me.ReportLayoutFromEnterNo, Me.ReportLayoutToEnterNo, Me.ReportSectionContext, Me.ReportLayoutTreeCostName})
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportAdvancedFilters, Me.ReportDrawerSpace})
        '
        'ReportDrawerLayout
        '
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(360, 337)
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        '
        'ReportDrawerTitle
        '
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.[Default]
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BtnPinReportFilters
        '
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        '
        'ReportDrawerHeaderLayout
        '
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportResultsHost.Controls.Add(Me.SideFill)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Height = 45
        Me.btn_Search.Visible = True
        Me.btn_Search.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_Search.Size = New System.Drawing.Size(90, 41)
        Me.btn_Search.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_Search.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_Search.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.btn_Search.Text = "بحث"
        Me.btn_Search.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btn_Search.ImageOptions.ImageToTextIndent = 6
        Me.btn_Search.ToolTip = "بحث"
        Me.BtnNew.Visible = True
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.Text = "مسح الفلاتر"
        Me.BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnNew.ImageOptions.ImageToTextIndent = 6
        Me.BtnNew.ToolTip = "مسح الفلاتر (F1)"
        Me.BtnPrint.Visible = True
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة (F2)"
        Me.PanelControl1.Controls.SetChildIndex(Me.btn_Search, 2)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnNew, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 0)
        Me.SideTop.Visible = False
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SideTop.Size = New System.Drawing.Size(1, 1)
        Me.SideRight.Visible = False
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.None
        Me.SideRight.Size = New System.Drawing.Size(1, 1)
        Me.SideLeft.Visible = False
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.None
        Me.SideLeft.Size = New System.Drawing.Size(1, 1)
        Me.SidePanel1.Visible = False
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanel1.Size = New System.Drawing.Size(1, 1)
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsLayout.StoreVisualOptions = False
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.Controls.Add(Me.PanelControl1)
        Me.PanelControl1.SendToBack()
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.ClientSize = New System.Drawing.Size(840, 540)
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToEnterNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromEnterNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutto_amalya, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutfrom_amalya, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutCmbShift, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutItemName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutDocName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutEiadaName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutEiadaTypeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSickName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportDrawerViewport.ResumeLayout(False)
        Me.ReportDrawerHeader.ResumeLayout(False)
        Me.ReportFilterDrawer.ResumeLayout(False)
        Me.ReportResultsHost.ResumeLayout(False)
        Me.ReportDrawerLayout.ResumeLayout(False)
        Me.ReportDrawerLayout.PerformLayout()
        Me.ReportFilterLayout.ResumeLayout(False)
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
End Class
