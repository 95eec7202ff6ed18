Partial Class FrmHarakatEsteqbal
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHarakatEsteqbal))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_i = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_visit_type = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_visit_fatra = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_PayMethod_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_com_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_emp_id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_total = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_alkhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_alsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_total_almadfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_Albaqy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_FatoraNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_note = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_del = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_PayMethod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_note2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_ch_private = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_ch_company = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.btn_live = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_hospital_haraka = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_costomiz_print = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_Search = New DevExpress.XtraEditors.SimpleButton()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.ch_private = New DevExpress.XtraEditors.CheckEdit()
        Me.ch_company = New DevExpress.XtraEditors.CheckEdit()
        Me.SaveUserName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CmbPayMethod = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPayMethod = New DevExpress.XtraEditors.LabelControl()
        Me.CmbShift = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblShift = New DevExpress.XtraEditors.LabelControl()
        Me.CmbAlfatra = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblAlfatra = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LiveHaraka = New System.Windows.Forms.Timer(Me.components)
        Me.Grp_2 = New DevExpress.XtraEditors.GroupControl()
        Me.Group_5 = New DevExpress.XtraEditors.GroupControl()
        Me.TxtSumAjelCompany = New DevExpress.XtraEditors.TextEdit()
        Me.Group_2 = New DevExpress.XtraEditors.GroupControl()
        Me.TxtSumNaqdyPrivate = New DevExpress.XtraEditors.TextEdit()
        Me.Group_3 = New DevExpress.XtraEditors.GroupControl()
        Me.TxtSumAjelPrivate = New DevExpress.XtraEditors.TextEdit()
        Me.Group_6 = New DevExpress.XtraEditors.GroupControl()
        Me.TxtSumAll = New DevExpress.XtraEditors.TextEdit()
        Me.Group_4 = New DevExpress.XtraEditors.GroupControl()
        Me.TxtSumNaqdyCompany = New DevExpress.XtraEditors.TextEdit()
        Me.colEiadaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        Me.SidePanel1.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SideTop.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.ch_private.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ch_company.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbPayMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbShift.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbAlfatra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grp_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp_2.SuspendLayout()
        CType(Me.Group_5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_5.SuspendLayout()
        CType(Me.TxtSumAjelCompany.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_2.SuspendLayout()
        CType(Me.TxtSumNaqdyPrivate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_3.SuspendLayout()
        CType(Me.TxtSumAjelPrivate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_6.SuspendLayout()
        CType(Me.TxtSumAll.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_4.SuspendLayout()
        CType(Me.TxtSumNaqdyCompany.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(3, 96)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(906, 369)
        Me.SideFill.TabIndex = 14
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(5, 1, 5, 1)
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(906, 369)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_i, Me.colQaidID, Me.colFatoraID, Me.G_visit_type, Me.colSaveDate, Me.G_visit_fatra, Me.G_PayMethod_name, Me.colSickName, Me.colEiadaName, Me.colDocName, Me.G_com_name, Me.G_emp_id, Me.G_total, Me.G_alkhasm, Me.G_alsafy, Me.G_total_almadfo, Me.G_Albaqy, Me.colSaveUserName, Me.G_FatoraNote, Me.G_note, Me.G_del, Me.G_PayMethod, Me.G_note2, Me.G_ch_private, Me.G_ch_company, Me.colDocNo, Me.colEiadaNo})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 225, 245)
        Me.GridView1.DetailHeight = 268
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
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
        Me.G_i.FieldName = "IDNumber"
        Me.G_i.Name = "G_i"
        Me.G_i.MinWidth = 70
        Me.G_i.OptionsColumn.AllowFocus = False
        Me.G_i.OptionsColumn.ReadOnly = True
        Me.G_i.Width = 34
        '
        'colQaidID
        '
        Me.colQaidID.AppearanceCell.Options.UseTextOptions = True
        Me.colQaidID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.AppearanceHeader.Options.UseTextOptions = True
        Me.colQaidID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.Caption = "رقم القيد"
        Me.colQaidID.FieldName = "QaidID"
        Me.colQaidID.Name = "colQaidID"
        Me.colQaidID.MinWidth = 70
        Me.colQaidID.OptionsColumn.AllowFocus = False
        Me.colQaidID.OptionsColumn.ReadOnly = True
        Me.colQaidID.OptionsFilter.AllowFilter = False
        Me.colQaidID.Width = 43
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "رقم المستند"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 2
        Me.colFatoraID.MinWidth = 90
        Me.colFatoraID.Width = 100
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        '
        'G_visit_type
        '
        Me.G_visit_type.AppearanceCell.Options.UseTextOptions = True
        Me.G_visit_type.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_visit_type.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_visit_type.AppearanceHeader.Options.UseTextOptions = True
        Me.G_visit_type.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_visit_type.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_visit_type.Caption = "نوع الزيارة"
        Me.G_visit_type.FieldName = "VisitType"
        Me.G_visit_type.Name = "G_visit_type"
        Me.G_visit_type.Visible = True
        Me.G_visit_type.VisibleIndex = 4
        Me.G_visit_type.MinWidth = 90
        Me.G_visit_type.Width = 130
        Me.G_visit_type.OptionsColumn.AllowFocus = False
        Me.G_visit_type.OptionsColumn.ReadOnly = True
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
        Me.colSaveDate.OptionsColumn.AllowFocus = False
        Me.colSaveDate.OptionsColumn.ReadOnly = True
        '
        'G_visit_fatra
        '
        Me.G_visit_fatra.AppearanceCell.Options.UseTextOptions = True
        Me.G_visit_fatra.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_visit_fatra.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_visit_fatra.AppearanceHeader.Options.UseTextOptions = True
        Me.G_visit_fatra.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_visit_fatra.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_visit_fatra.Caption = "الفترة"
        Me.G_visit_fatra.FieldName = "VisitFatra"
        Me.G_visit_fatra.Name = "G_visit_fatra"
        Me.G_visit_fatra.Visible = True
        Me.G_visit_fatra.VisibleIndex = 1
        Me.G_visit_fatra.MinWidth = 90
        Me.G_visit_fatra.Width = 130
        Me.G_visit_fatra.OptionsColumn.AllowFocus = False
        Me.G_visit_fatra.OptionsColumn.ReadOnly = True
        '
        'G_PayMethod_name
        '
        Me.G_PayMethod_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_PayMethod_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_PayMethod_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_PayMethod_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_PayMethod_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_PayMethod_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_PayMethod_name.Caption = "طريقة الدفع"
        Me.G_PayMethod_name.FieldName = "PayMethodName"
        Me.G_PayMethod_name.Name = "G_PayMethod_name"
        Me.G_PayMethod_name.Visible = True
        Me.G_PayMethod_name.VisibleIndex = 13
        Me.G_PayMethod_name.MinWidth = 90
        Me.G_PayMethod_name.Width = 130
        Me.G_PayMethod_name.OptionsColumn.AllowFocus = False
        Me.G_PayMethod_name.OptionsColumn.ReadOnly = True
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
        Me.colSickName.VisibleIndex = 3
        Me.colSickName.MinWidth = 90
        Me.colSickName.Width = 130
        Me.colSickName.OptionsColumn.AllowFocus = False
        Me.colSickName.OptionsColumn.ReadOnly = True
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
        Me.colEiadaName.VisibleIndex = 5
        Me.colEiadaName.MinWidth = 90
        Me.colEiadaName.Width = 130
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        '
        'colDocName
        '
        Me.colDocName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.Caption = "اسم الطبيب"
        Me.colDocName.FieldName = "DocName"
        Me.colDocName.Name = "colDocName"
        Me.colDocName.Visible = True
        Me.colDocName.VisibleIndex = 6
        Me.colDocName.MinWidth = 90
        Me.colDocName.Width = 130
        Me.colDocName.OptionsColumn.AllowFocus = False
        Me.colDocName.OptionsColumn.ReadOnly = True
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
        Me.G_com_name.VisibleIndex = 7
        Me.G_com_name.MinWidth = 90
        Me.G_com_name.Width = 130
        Me.G_com_name.OptionsColumn.AllowFocus = False
        Me.G_com_name.OptionsColumn.ReadOnly = True
        '
        'G_emp_id
        '
        Me.G_emp_id.AppearanceCell.Options.UseTextOptions = True
        Me.G_emp_id.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_emp_id.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_emp_id.AppearanceHeader.Options.UseTextOptions = True
        Me.G_emp_id.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_emp_id.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_emp_id.Caption = "الرقم الوظيفي"
        Me.G_emp_id.FieldName = "EmpID"
        Me.G_emp_id.Name = "G_emp_id"
        Me.G_emp_id.OptionsColumn.AllowFocus = False
        Me.G_emp_id.OptionsColumn.ReadOnly = True
        Me.G_emp_id.Width = 62
        '
        'G_total
        '
        Me.G_total.AppearanceCell.Options.UseTextOptions = True
        Me.G_total.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_total.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_total.AppearanceHeader.Options.UseTextOptions = True
        Me.G_total.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_total.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_total.Caption = "الإجمالي"
        Me.G_total.FieldName = "Total"
        Me.G_total.Name = "G_total"
        Me.G_total.Visible = True
        Me.G_total.VisibleIndex = 8
        Me.G_total.MinWidth = 90
        Me.G_total.Width = 100
        Me.G_total.OptionsColumn.AllowFocus = False
        Me.G_total.OptionsColumn.ReadOnly = True
        Me.G_total.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Total", "{0:n3}")})
        '
        'G_alkhasm
        '
        Me.G_alkhasm.AppearanceCell.Options.UseTextOptions = True
        Me.G_alkhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alkhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alkhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.G_alkhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alkhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alkhasm.Caption = "الخصم"
        Me.G_alkhasm.FieldName = "Alkhasm"
        Me.G_alkhasm.Name = "G_alkhasm"
        Me.G_alkhasm.Visible = True
        Me.G_alkhasm.VisibleIndex = 9
        Me.G_alkhasm.MinWidth = 90
        Me.G_alkhasm.Width = 100
        Me.G_alkhasm.OptionsColumn.AllowFocus = False
        Me.G_alkhasm.OptionsColumn.ReadOnly = True
        Me.G_alkhasm.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Alkhasm", "{0:n3}")})
        '
        'G_alsafy
        '
        Me.G_alsafy.AppearanceCell.Options.UseTextOptions = True
        Me.G_alsafy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alsafy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alsafy.AppearanceHeader.Options.UseTextOptions = True
        Me.G_alsafy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alsafy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alsafy.Caption = "الصافي"
        Me.G_alsafy.FieldName = "Alsafy"
        Me.G_alsafy.Name = "G_alsafy"
        Me.G_alsafy.Visible = True
        Me.G_alsafy.VisibleIndex = 10
        Me.G_alsafy.MinWidth = 90
        Me.G_alsafy.Width = 100
        Me.G_alsafy.OptionsColumn.AllowFocus = False
        Me.G_alsafy.OptionsColumn.ReadOnly = True
        Me.G_alsafy.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Alsafy", "{0:n3}")})
        '
        'G_total_almadfo
        '
        Me.G_total_almadfo.AppearanceCell.Options.UseTextOptions = True
        Me.G_total_almadfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_total_almadfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_total_almadfo.AppearanceHeader.Options.UseTextOptions = True
        Me.G_total_almadfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_total_almadfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_total_almadfo.Caption = "المدفوع"
        Me.G_total_almadfo.FieldName = "TotalAlmadfo"
        Me.G_total_almadfo.Name = "G_total_almadfo"
        Me.G_total_almadfo.Visible = True
        Me.G_total_almadfo.VisibleIndex = 11
        Me.G_total_almadfo.MinWidth = 90
        Me.G_total_almadfo.Width = 100
        Me.G_total_almadfo.OptionsColumn.AllowFocus = False
        Me.G_total_almadfo.OptionsColumn.ReadOnly = True
        Me.G_total_almadfo.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalAlmadfo", "{0:n3}")})
        '
        'G_Albaqy
        '
        Me.G_Albaqy.AppearanceCell.Options.UseTextOptions = True
        Me.G_Albaqy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Albaqy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Albaqy.AppearanceHeader.Options.UseTextOptions = True
        Me.G_Albaqy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Albaqy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Albaqy.Caption = "الباقي"
        Me.G_Albaqy.FieldName = "Albaqy"
        Me.G_Albaqy.Name = "G_Albaqy"
        Me.G_Albaqy.Visible = True
        Me.G_Albaqy.VisibleIndex = 12
        Me.G_Albaqy.MinWidth = 90
        Me.G_Albaqy.Width = 100
        Me.G_Albaqy.OptionsColumn.AllowFocus = False
        Me.G_Albaqy.OptionsColumn.ReadOnly = True
        Me.G_Albaqy.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Albaqy", "{0:n3}")})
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
        Me.colSaveUserName.VisibleIndex = 14
        Me.colSaveUserName.MinWidth = 90
        Me.colSaveUserName.Width = 130
        Me.colSaveUserName.OptionsColumn.AllowFocus = False
        Me.colSaveUserName.OptionsColumn.ReadOnly = True
        '
        'G_FatoraNote
        '
        Me.G_FatoraNote.AppearanceCell.Options.UseTextOptions = True
        Me.G_FatoraNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_FatoraNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_FatoraNote.AppearanceHeader.Options.UseTextOptions = True
        Me.G_FatoraNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_FatoraNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_FatoraNote.Caption = "ملاحظات"
        Me.G_FatoraNote.FieldName = "FatoraNote"
        Me.G_FatoraNote.Name = "G_FatoraNote"
        Me.G_FatoraNote.MinWidth = 70
        Me.G_FatoraNote.OptionsColumn.AllowFocus = False
        Me.G_FatoraNote.Width = 41
        '
        'G_note
        '
        Me.G_note.AppearanceCell.Options.UseTextOptions = True
        Me.G_note.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_note.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_note.AppearanceHeader.Options.UseTextOptions = True
        Me.G_note.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_note.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_note.Caption = "الحذف"
        Me.G_note.FieldName = "Note"
        Me.G_note.Name = "G_note"
        Me.G_note.MinWidth = 70
        Me.G_note.OptionsColumn.AllowFocus = False
        Me.G_note.Width = 46
        '
        'G_del
        '
        Me.G_del.AppearanceCell.Options.UseTextOptions = True
        Me.G_del.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_del.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_del.AppearanceHeader.Options.UseTextOptions = True
        Me.G_del.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_del.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_del.Caption = "G_del"
        Me.G_del.FieldName = "Del"
        Me.G_del.MinWidth = 17
        Me.G_del.Name = "G_del"
        Me.G_del.OptionsColumn.AllowShowHide = False
        Me.G_del.Width = 64
        '
        'G_PayMethod
        '
        Me.G_PayMethod.AppearanceCell.Options.UseTextOptions = True
        Me.G_PayMethod.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_PayMethod.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_PayMethod.AppearanceHeader.Options.UseTextOptions = True
        Me.G_PayMethod.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_PayMethod.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_PayMethod.Caption = "G_PayMethod"
        Me.G_PayMethod.FieldName = "PayMethod"
        Me.G_PayMethod.MinWidth = 17
        Me.G_PayMethod.Name = "G_PayMethod"
        Me.G_PayMethod.OptionsColumn.AllowFocus = False
        Me.G_PayMethod.OptionsColumn.AllowShowHide = False
        Me.G_PayMethod.OptionsColumn.ReadOnly = True
        Me.G_PayMethod.Width = 64
        '
        'G_note2
        '
        Me.G_note2.AppearanceCell.Options.UseTextOptions = True
        Me.G_note2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_note2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_note2.AppearanceHeader.Options.UseTextOptions = True
        Me.G_note2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_note2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_note2.Caption = "G_note2"
        Me.G_note2.FieldName = "note2"
        Me.G_note2.MinWidth = 17
        Me.G_note2.Name = "G_note2"
        Me.G_note2.OptionsColumn.AllowShowHide = False
        Me.G_note2.Width = 64
        '
        'G_ch_private
        '
        Me.G_ch_private.AppearanceCell.Options.UseTextOptions = True
        Me.G_ch_private.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ch_private.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ch_private.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ch_private.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ch_private.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ch_private.Caption = "ChPrivate"
        Me.G_ch_private.FieldName = "ChPrivate"
        Me.G_ch_private.MinWidth = 17
        Me.G_ch_private.Name = "G_ch_private"
        Me.G_ch_private.OptionsColumn.AllowShowHide = False
        Me.G_ch_private.Width = 64
        '
        'G_ch_company
        '
        Me.G_ch_company.AppearanceCell.Options.UseTextOptions = True
        Me.G_ch_company.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ch_company.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ch_company.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ch_company.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ch_company.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ch_company.Caption = "ChCompany"
        Me.G_ch_company.FieldName = "ChCompany"
        Me.G_ch_company.MinWidth = 17
        Me.G_ch_company.Name = "G_ch_company"
        Me.G_ch_company.OptionsColumn.AllowShowHide = False
        Me.G_ch_company.Width = 64
        '
        'colDocNo
        '
        Me.colDocNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocNo.Caption = "DocNo"
        Me.colDocNo.FieldName = "DocNo"
        Me.colDocNo.MinWidth = 17
        Me.colDocNo.Name = "colDocNo"
        Me.colDocNo.OptionsColumn.AllowShowHide = False
        Me.colDocNo.Width = 64
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 96)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(3, 419)
        Me.SideRight.TabIndex = 12
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.SidePanel1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 515)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(912, 54)
        Me.SideBottom.TabIndex = 11
        '
        'SidePanel1
        '
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.PanelControl1)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel1.Location = New System.Drawing.Point(0, 0)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(912, 54)
        Me.SidePanel1.TabIndex = 16
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.btn_live)
        Me.PanelControl1.Controls.Add(Me.btn_hospital_haraka)
        Me.PanelControl1.Controls.Add(Me.btn_costomiz_print)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.btn_Search)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(912, 54)
        Me.PanelControl1.TabIndex = 0
        '
        'btn_live
        '
        Me.btn_live.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_live.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_live.ImageOptions.SvgImage = CType(resources.GetObject("btn_live.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_live.Location = New System.Drawing.Point(610, 2)
        Me.btn_live.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_live.Name = "btn_live"
        Me.btn_live.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_live.Size = New System.Drawing.Size(60, 50)
        Me.btn_live.TabIndex = 4
        Me.btn_live.TabStop = False
        Me.btn_live.ToolTip = "متابعة مباشرة لحركة الإستقبال"
        '
        'btn_hospital_haraka
        '
        Me.btn_hospital_haraka.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_hospital_haraka.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_hospital_haraka.ImageOptions.SvgImage = CType(resources.GetObject("btn_hospital_haraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_hospital_haraka.Location = New System.Drawing.Point(670, 2)
        Me.btn_hospital_haraka.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_hospital_haraka.Name = "btn_hospital_haraka"
        Me.btn_hospital_haraka.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_hospital_haraka.Size = New System.Drawing.Size(60, 50)
        Me.btn_hospital_haraka.TabIndex = 3
        Me.btn_hospital_haraka.TabStop = False
        Me.btn_hospital_haraka.ToolTip = "حركة المستشفي"
        '
        'btn_costomiz_print
        '
        Me.btn_costomiz_print.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_costomiz_print.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_costomiz_print.ImageOptions.SvgImage = CType(resources.GetObject("btn_costomiz_print.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_costomiz_print.Location = New System.Drawing.Point(730, 2)
        Me.btn_costomiz_print.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_costomiz_print.Name = "btn_costomiz_print"
        Me.btn_costomiz_print.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_costomiz_print.Size = New System.Drawing.Size(60, 50)
        Me.btn_costomiz_print.TabIndex = 2
        Me.btn_costomiz_print.TabStop = False
        Me.btn_costomiz_print.ToolTip = "طباعة مخصصة"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(790, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(60, 50)
        Me.BtnPrint.TabIndex = 1
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F2)"
        '
        'btn_Search
        '
        Me.btn_Search.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_Search.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_Search.ImageOptions.SvgImage = CType(resources.GetObject("btn_Search.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_Search.Location = New System.Drawing.Point(850, 2)
        Me.btn_Search.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_Search.Name = "btn_Search"
        Me.btn_Search.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_Search.Size = New System.Drawing.Size(60, 50)
        Me.btn_Search.TabIndex = 0
        Me.btn_Search.ToolTip = "بحث"
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(909, 96)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 419)
        Me.SideLeft.TabIndex = 13
        '
        'SideTop
        '
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.Group_1)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(912, 96)
        Me.SideTop.TabIndex = 10
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.LabelControl9)
        Me.Group_1.Controls.Add(Me.GroupControl1)
        Me.Group_1.Controls.Add(Me.SaveUserName)
        Me.Group_1.Controls.Add(Me.CmbPayMethod)
        Me.Group_1.Controls.Add(Me.LblPayMethod)
        Me.Group_1.Controls.Add(Me.CmbShift)
        Me.Group_1.Controls.Add(Me.LblShift)
        Me.Group_1.Controls.Add(Me.CmbAlfatra)
        Me.Group_1.Controls.Add(Me.LblAlfatra)
        Me.Group_1.Controls.Add(Me.LabelControl3)
        Me.Group_1.Controls.Add(Me.LabelControl2)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.ToDate)
        Me.Group_1.Controls.Add(Me.FromDate)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_1.Location = New System.Drawing.Point(-1, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.ShowCaption = False
        Me.Group_1.Size = New System.Drawing.Size(913, 96)
        Me.Group_1.TabIndex = 0
        Me.Group_1.Text = "البحث"
        '
        'LabelControl9
        '
        Me.LabelControl9.Appearance.Options.UseFont = True
        Me.LabelControl9.Location = New System.Drawing.Point(162, 21)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl9.TabIndex = 6
        Me.LabelControl9.Text = "نوع المعاملة :"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.ch_private)
        Me.GroupControl1.Controls.Add(Me.ch_company)
        Me.GroupControl1.Location = New System.Drawing.Point(4, 11)
        Me.GroupControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(154, 33)
        Me.GroupControl1.TabIndex = 7
        Me.GroupControl1.Text = "نوع المعاملة"
        '
        'ch_private
        '
        Me.ch_private.EnterMoveNextControl = True
        Me.ch_private.Location = New System.Drawing.Point(82, 7)
        Me.ch_private.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_private.Name = "ChPrivate"
        Me.ch_private.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ch_private.Properties.Appearance.Options.UseFont = True
        Me.ch_private.Properties.AutoWidth = True
        Me.ch_private.Properties.Caption = "خاص"
        Me.ch_private.Size = New System.Drawing.Size(55, 18)
        Me.ch_private.TabIndex = 0
        Me.ch_private.TabStop = False
        Me.ch_private.Tag = "CLEAR"
        '
        'ch_company
        '
        Me.ch_company.EnterMoveNextControl = True
        Me.ch_company.Location = New System.Drawing.Point(9, 7)
        Me.ch_company.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_company.Name = "ChCompany"
        Me.ch_company.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ch_company.Properties.Appearance.Options.UseFont = True
        Me.ch_company.Properties.AutoWidth = True
        Me.ch_company.Properties.Caption = "شركة"
        Me.ch_company.Size = New System.Drawing.Size(56, 18)
        Me.ch_company.TabIndex = 1
        Me.ch_company.TabStop = False
        Me.ch_company.Tag = "CLEAR"
        '
        'SaveUserName
        '
        Me.SaveUserName.Location = New System.Drawing.Point(558, 15)
        Me.SaveUserName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SaveUserName.Name = "SaveUserName"
        Me.SaveUserName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.SaveUserName.Properties.Appearance.Options.UseFont = True
        Me.SaveUserName.Properties.Appearance.Options.UseTextOptions = True
        Me.SaveUserName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SaveUserName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SaveUserName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.SaveUserName.Properties.MaxLength = 14
        Me.SaveUserName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SaveUserName.Size = New System.Drawing.Size(264, 20)
        Me.SaveUserName.TabIndex = 1
        Me.SaveUserName.TabStop = False
        Me.SaveUserName.Tag = "SKIP"
        '
        'CmbPayMethod
        '
        Me.CmbPayMethod.EditValue = "الكل"
        Me.CmbPayMethod.Location = New System.Drawing.Point(232, 18)
        Me.CmbPayMethod.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.CmbPayMethod.Name = "CmbPayMethod"
        Me.CmbPayMethod.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.CmbPayMethod.Properties.Appearance.Options.UseFont = True
        Me.CmbPayMethod.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbPayMethod.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbPayMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbPayMethod.Properties.Items.AddRange(New Object() {"الكل", "نقدي", "آجل", "بطاقة"})
        Me.CmbPayMethod.Properties.MaxLength = 14
        Me.CmbPayMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbPayMethod.Size = New System.Drawing.Size(81, 20)
        Me.CmbPayMethod.TabIndex = 5
        Me.CmbPayMethod.TabStop = False
        Me.CmbPayMethod.Tag = ""
        '
        'LblPayMethod
        '
        Me.LblPayMethod.Appearance.Options.UseFont = True
        Me.LblPayMethod.Location = New System.Drawing.Point(319, 22)
        Me.LblPayMethod.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LblPayMethod.Name = "LblPayMethod"
        Me.LblPayMethod.Size = New System.Drawing.Size(65, 13)
        Me.LblPayMethod.TabIndex = 4
        Me.LblPayMethod.Text = "طريقة الدفع :"
        '
        'CmbShift
        '
        Me.CmbShift.EditValue = "الكل"
        Me.CmbShift.Location = New System.Drawing.Point(232, 52)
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
        Me.CmbShift.TabIndex = 38
        Me.CmbShift.TabStop = False
        '
        'LblShift
        '
        Me.LblShift.Appearance.Options.UseFont = True
        Me.LblShift.Location = New System.Drawing.Point(466, 56)
        Me.LblShift.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LblShift.Name = "LblShift"
        Me.LblShift.Size = New System.Drawing.Size(44, 13)
        Me.LblShift.TabIndex = 39
        Me.LblShift.Text = "الوردية :"
        '
        'CmbAlfatra
        '
        Me.CmbAlfatra.EditValue = "الكل"
        Me.CmbAlfatra.Location = New System.Drawing.Point(388, 18)
        Me.CmbAlfatra.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.CmbAlfatra.Name = "CmbAlfatra"
        Me.CmbAlfatra.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.CmbAlfatra.Properties.Appearance.Options.UseFont = True
        Me.CmbAlfatra.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbAlfatra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbAlfatra.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbAlfatra.Properties.Items.AddRange(New Object() {"الكل", "صباحية", "مسائية", "ليلية", "مناوبة"})
        Me.CmbAlfatra.Properties.MaxLength = 14
        Me.CmbAlfatra.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbAlfatra.Size = New System.Drawing.Size(104, 20)
        Me.CmbAlfatra.TabIndex = 3
        Me.CmbAlfatra.TabStop = False
        Me.CmbAlfatra.Tag = ""
        '
        'LblAlfatra
        '
        Me.LblAlfatra.Appearance.Options.UseFont = True
        Me.LblAlfatra.Location = New System.Drawing.Point(497, 22)
        Me.LblAlfatra.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LblAlfatra.Name = "LblAlfatra"
        Me.LblAlfatra.Size = New System.Drawing.Size(39, 13)
        Me.LblAlfatra.TabIndex = 2
        Me.LblAlfatra.Text = "الفترة :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(828, 19)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(75, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "اسم المستخدم :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(662, 56)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl2.TabIndex = 10
        Me.LabelControl2.Text = "إلي تاريخ :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(827, 56)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(51, 13)
        Me.LabelControl1.TabIndex = 8
        Me.LabelControl1.Text = "من تاريخ :"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.EnterMoveNextControl = True
        Me.ToDate.Location = New System.Drawing.Point(558, 52)
        Me.ToDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ToDate.Properties.Appearance.Options.UseFont = True
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(99, 20)
        Me.ToDate.TabIndex = 11
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(724, 52)
        Me.FromDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.FromDate.Properties.Appearance.Options.UseFont = True
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(99, 20)
        Me.FromDate.TabIndex = 9
        '
        'LiveHaraka
        '
        Me.LiveHaraka.Interval = 10000
        '
        'Grp_2
        '
        Me.Grp_2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Grp_2.Controls.Add(Me.Group_5)
        Me.Grp_2.Controls.Add(Me.Group_2)
        Me.Grp_2.Controls.Add(Me.Group_3)
        Me.Grp_2.Controls.Add(Me.Group_6)
        Me.Grp_2.Controls.Add(Me.Group_4)
        Me.Grp_2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Grp_2.Location = New System.Drawing.Point(3, 465)
        Me.Grp_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Grp_2.Name = "Grp_2"
        Me.Grp_2.Size = New System.Drawing.Size(906, 50)
        Me.Grp_2.TabIndex = 25
        '
        'Group_5
        '
        Me.Group_5.Appearance.Options.UseTextOptions = True
        Me.Group_5.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_5.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_5.AppearanceCaption.Options.UseTextOptions = True
        Me.Group_5.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_5.AppearanceCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Group_5.Controls.Add(Me.TxtSumAjelCompany)
        Me.Group_5.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_5.Location = New System.Drawing.Point(1, 0)
        Me.Group_5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_5.Name = "Group_5"
        Me.Group_5.Size = New System.Drawing.Size(181, 50)
        Me.Group_5.TabIndex = 3
        Me.Group_5.Text = "مجموع الآجل - شركات"
        '
        'TxtSumAjelCompany
        '
        Me.TxtSumAjelCompany.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSumAjelCompany.EnterMoveNextControl = True
        Me.TxtSumAjelCompany.Location = New System.Drawing.Point(2, 23)
        Me.TxtSumAjelCompany.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtSumAjelCompany.Name = "TxtSumAjelCompany"
        Me.TxtSumAjelCompany.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TxtSumAjelCompany.Properties.Appearance.Options.UseFont = True
        Me.TxtSumAjelCompany.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSumAjelCompany.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSumAjelCompany.Properties.AutoHeight = False
        Me.TxtSumAjelCompany.Properties.ReadOnly = True
        Me.TxtSumAjelCompany.Size = New System.Drawing.Size(177, 25)
        Me.TxtSumAjelCompany.TabIndex = 0
        Me.TxtSumAjelCompany.TabStop = False
        '
        'Group_2
        '
        Me.Group_2.Appearance.Options.UseTextOptions = True
        Me.Group_2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_2.AppearanceCaption.Options.UseTextOptions = True
        Me.Group_2.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_2.AppearanceCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Group_2.Controls.Add(Me.TxtSumNaqdyPrivate)
        Me.Group_2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_2.Location = New System.Drawing.Point(182, 0)
        Me.Group_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_2.Name = "Group_2"
        Me.Group_2.Size = New System.Drawing.Size(181, 50)
        Me.Group_2.TabIndex = 0
        Me.Group_2.Text = "مجموع النقدي - خاص"
        '
        'TxtSumNaqdyPrivate
        '
        Me.TxtSumNaqdyPrivate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSumNaqdyPrivate.EnterMoveNextControl = True
        Me.TxtSumNaqdyPrivate.Location = New System.Drawing.Point(2, 23)
        Me.TxtSumNaqdyPrivate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtSumNaqdyPrivate.Name = "TxtSumNaqdyPrivate"
        Me.TxtSumNaqdyPrivate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TxtSumNaqdyPrivate.Properties.Appearance.Options.UseFont = True
        Me.TxtSumNaqdyPrivate.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSumNaqdyPrivate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSumNaqdyPrivate.Properties.AutoHeight = False
        Me.TxtSumNaqdyPrivate.Properties.ReadOnly = True
        Me.TxtSumNaqdyPrivate.Size = New System.Drawing.Size(177, 25)
        Me.TxtSumNaqdyPrivate.TabIndex = 0
        Me.TxtSumNaqdyPrivate.TabStop = False
        '
        'Group_3
        '
        Me.Group_3.Appearance.Options.UseTextOptions = True
        Me.Group_3.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_3.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_3.AppearanceCaption.Options.UseTextOptions = True
        Me.Group_3.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_3.AppearanceCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Group_3.Controls.Add(Me.TxtSumAjelPrivate)
        Me.Group_3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_3.Location = New System.Drawing.Point(363, 0)
        Me.Group_3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_3.Name = "Group_3"
        Me.Group_3.Size = New System.Drawing.Size(181, 50)
        Me.Group_3.TabIndex = 1
        Me.Group_3.Text = "مجموع الآجل - خاص"
        '
        'TxtSumAjelPrivate
        '
        Me.TxtSumAjelPrivate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSumAjelPrivate.EnterMoveNextControl = True
        Me.TxtSumAjelPrivate.Location = New System.Drawing.Point(2, 23)
        Me.TxtSumAjelPrivate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtSumAjelPrivate.Name = "TxtSumAjelPrivate"
        Me.TxtSumAjelPrivate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TxtSumAjelPrivate.Properties.Appearance.Options.UseFont = True
        Me.TxtSumAjelPrivate.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSumAjelPrivate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSumAjelPrivate.Properties.AutoHeight = False
        Me.TxtSumAjelPrivate.Properties.ReadOnly = True
        Me.TxtSumAjelPrivate.Size = New System.Drawing.Size(177, 25)
        Me.TxtSumAjelPrivate.TabIndex = 0
        Me.TxtSumAjelPrivate.TabStop = False
        '
        'Group_6
        '
        Me.Group_6.Appearance.Options.UseTextOptions = True
        Me.Group_6.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_6.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_6.AppearanceCaption.Options.UseTextOptions = True
        Me.Group_6.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_6.AppearanceCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_6.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Group_6.Controls.Add(Me.TxtSumAll)
        Me.Group_6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_6.Location = New System.Drawing.Point(544, 0)
        Me.Group_6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_6.Name = "Group_6"
        Me.Group_6.Size = New System.Drawing.Size(181, 50)
        Me.Group_6.TabIndex = 4
        Me.Group_6.Text = "المجموع الكلي"
        '
        'TxtSumAll
        '
        Me.TxtSumAll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSumAll.EnterMoveNextControl = True
        Me.TxtSumAll.Location = New System.Drawing.Point(2, 23)
        Me.TxtSumAll.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtSumAll.Name = "TxtSumAll"
        Me.TxtSumAll.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TxtSumAll.Properties.Appearance.Options.UseFont = True
        Me.TxtSumAll.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSumAll.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSumAll.Properties.AutoHeight = False
        Me.TxtSumAll.Properties.ReadOnly = True
        Me.TxtSumAll.Size = New System.Drawing.Size(177, 25)
        Me.TxtSumAll.TabIndex = 0
        Me.TxtSumAll.TabStop = False
        '
        'Group_4
        '
        Me.Group_4.Appearance.Options.UseTextOptions = True
        Me.Group_4.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_4.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_4.AppearanceCaption.Options.UseTextOptions = True
        Me.Group_4.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Group_4.AppearanceCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Group_4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Group_4.Controls.Add(Me.TxtSumNaqdyCompany)
        Me.Group_4.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_4.Location = New System.Drawing.Point(725, 0)
        Me.Group_4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_4.Name = "Group_4"
        Me.Group_4.Size = New System.Drawing.Size(181, 50)
        Me.Group_4.TabIndex = 2
        Me.Group_4.Text = "مجموع النقدي - شركات"
        '
        'TxtSumNaqdyCompany
        '
        Me.TxtSumNaqdyCompany.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSumNaqdyCompany.EnterMoveNextControl = True
        Me.TxtSumNaqdyCompany.Location = New System.Drawing.Point(2, 23)
        Me.TxtSumNaqdyCompany.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtSumNaqdyCompany.Name = "TxtSumNaqdyCompany"
        Me.TxtSumNaqdyCompany.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TxtSumNaqdyCompany.Properties.Appearance.Options.UseFont = True
        Me.TxtSumNaqdyCompany.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSumNaqdyCompany.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSumNaqdyCompany.Properties.AutoHeight = False
        Me.TxtSumNaqdyCompany.Properties.ReadOnly = True
        Me.TxtSumNaqdyCompany.Size = New System.Drawing.Size(177, 25)
        Me.TxtSumNaqdyCompany.TabIndex = 0
        Me.TxtSumNaqdyCompany.TabStop = False
        '
        'colEiadaNo
        '
        Me.colEiadaNo.Caption = "EiadaNo"
        Me.colEiadaNo.FieldName = "EiadaNo"
        Me.colEiadaNo.Name = "colEiadaNo"
        Me.colEiadaNo.OptionsColumn.AllowShowHide = False
        '
        'FrmHarakatEsteqbal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 569)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.Grp_2)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.Controls.Add(Me.SideTop)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmHarakatEsteqbal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تقرير بحركة الإستقبال"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SideTop.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.ch_private.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ch_company.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbPayMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbShift.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbAlfatra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grp_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp_2.ResumeLayout(False)
        CType(Me.Group_5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_5.ResumeLayout(False)
        CType(Me.TxtSumAjelCompany.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_2.ResumeLayout(False)
        CType(Me.TxtSumNaqdyPrivate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_3.ResumeLayout(False)
        CType(Me.TxtSumAjelPrivate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_6.ResumeLayout(False)
        CType(Me.TxtSumAll.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_4.ResumeLayout(False)
        CType(Me.TxtSumNaqdyCompany.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSaveUserName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutCmbAlfatra = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutCmbPayMethod = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutCmbShift = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutch_private = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutch_company = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnReportMore = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportCommandsManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.ReportCommandsMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.ReportActionbtn_costomiz_print = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionbtn_hospital_haraka = New DevExpress.XtraBars.BarButtonItem()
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
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSaveUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutCmbAlfatra, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutCmbPayMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutCmbShift, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutch_private, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutch_company, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportCommandsManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportCommandsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.333300000000001R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.333300000000001R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.333300000000001R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'FromDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 0
        Me.FromDate.TabStop = True
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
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
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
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
        'SaveUserName
        '
        Me.ReportFilterLayout.Controls.Add(Me.SaveUserName)
        Me.SaveUserName.Dock = System.Windows.Forms.DockStyle.None
        Me.SaveUserName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SaveUserName.TabIndex = 2
        Me.SaveUserName.TabStop = True
        Me.ReportLayoutSaveUserName.Name = "ReportLayoutSaveUserName"
        Me.ReportLayoutSaveUserName.Control = Me.SaveUserName
        Me.ReportLayoutSaveUserName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSaveUserName.Text = "المستخدم :"
        Me.ReportLayoutSaveUserName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutSaveUserName.TextToControlDistance = 6
        Me.ReportLayoutSaveUserName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutSaveUserName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutSaveUserName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSaveUserName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutSaveUserName.TextSize = New System.Drawing.Size(68, 18)
        Me.SaveUserName.Properties.Appearance.Options.UseTextOptions = True
        Me.SaveUserName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SaveUserName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSaveUserName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutSaveUserName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutSaveUserName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.SaveUserName.ToolTip = "المستخدم"
        Me.SaveUserName.Visible = True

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
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutSaveUserName, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 4
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "بيانات الاستقبال"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'CmbAlfatra
        '
        Me.ReportDrawerLayout.Controls.Add(Me.CmbAlfatra)
        Me.CmbAlfatra.Dock = System.Windows.Forms.DockStyle.None
        Me.CmbAlfatra.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CmbAlfatra.TabIndex = 0
        Me.CmbAlfatra.TabStop = True
        Me.ReportLayoutCmbAlfatra.Name = "ReportLayoutCmbAlfatra"
        Me.ReportLayoutCmbAlfatra.Control = Me.CmbAlfatra
        Me.ReportLayoutCmbAlfatra.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbAlfatra.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutCmbAlfatra.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutCmbAlfatra.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutCmbAlfatra.Text = "الفترة :"
        Me.ReportLayoutCmbAlfatra.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutCmbAlfatra.TextToControlDistance = 6
        Me.ReportLayoutCmbAlfatra.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutCmbAlfatra.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutCmbAlfatra.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbAlfatra.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutCmbAlfatra.TextSize = New System.Drawing.Size(88, 18)
        Me.CmbAlfatra.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbAlfatra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbAlfatra.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbAlfatra.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutCmbAlfatra.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutCmbAlfatra.OptionsTableLayoutItem.ColumnIndex = 0
        Me.CmbAlfatra.ToolTip = "الفترة"
        Me.CmbAlfatra.Visible = True

        '
        'CmbPayMethod
        '
        Me.ReportDrawerLayout.Controls.Add(Me.CmbPayMethod)
        Me.CmbPayMethod.Dock = System.Windows.Forms.DockStyle.None
        Me.CmbPayMethod.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CmbPayMethod.TabIndex = 1
        Me.CmbPayMethod.TabStop = True
        Me.ReportLayoutCmbPayMethod.Name = "ReportLayoutCmbPayMethod"
        Me.ReportLayoutCmbPayMethod.Control = Me.CmbPayMethod
        Me.ReportLayoutCmbPayMethod.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbPayMethod.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutCmbPayMethod.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutCmbPayMethod.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutCmbPayMethod.Text = "طريقة الدفع :"
        Me.ReportLayoutCmbPayMethod.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutCmbPayMethod.TextToControlDistance = 6
        Me.ReportLayoutCmbPayMethod.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutCmbPayMethod.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutCmbPayMethod.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbPayMethod.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutCmbPayMethod.TextSize = New System.Drawing.Size(88, 18)
        Me.CmbPayMethod.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbPayMethod.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbPayMethod.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbPayMethod.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutCmbPayMethod.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutCmbPayMethod.OptionsTableLayoutItem.ColumnIndex = 0
        Me.CmbPayMethod.ToolTip = "طريقة الدفع"
        Me.CmbPayMethod.Visible = True

        '
        'CmbShift
        '
        Me.ReportDrawerLayout.Controls.Add(Me.CmbShift)
        Me.CmbShift.Dock = System.Windows.Forms.DockStyle.None
        Me.CmbShift.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CmbShift.TabIndex = 2
        Me.CmbShift.TabStop = True
        Me.ReportLayoutCmbShift.Name = "ReportLayoutCmbShift"
        Me.ReportLayoutCmbShift.Control = Me.CmbShift
        Me.ReportLayoutCmbShift.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbShift.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutCmbShift.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutCmbShift.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutCmbShift.Text = "الوردية :"
        Me.ReportLayoutCmbShift.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutCmbShift.TextToControlDistance = 6
        Me.ReportLayoutCmbShift.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutCmbShift.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutCmbShift.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbShift.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutCmbShift.TextSize = New System.Drawing.Size(88, 18)
        Me.CmbShift.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbShift.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbShift.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCmbShift.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutCmbShift.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutCmbShift.OptionsTableLayoutItem.ColumnIndex = 0
        Me.CmbShift.ToolTip = "الوردية"
        Me.CmbShift.Visible = True

        '
        'ch_private
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ch_private)
        Me.ch_private.Dock = System.Windows.Forms.DockStyle.None
        Me.ch_private.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ch_private.TabIndex = 3
        Me.ch_private.TabStop = True
        Me.ReportLayoutch_private.Name = "ReportLayoutch_private"
        Me.ReportLayoutch_private.Control = Me.ch_private
        Me.ReportLayoutch_private.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutch_private.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutch_private.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutch_private.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutch_private.Text = "خاص :"
        Me.ReportLayoutch_private.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutch_private.TextVisible = False
        Me.ch_private.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ch_private.Properties.Caption = "خاص"
        Me.ch_private.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ch_private.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ch_private.Properties.AutoWidth = False
        Me.ReportLayoutch_private.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutch_private.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutch_private.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ch_private.ToolTip = "خاص"

        '
        'ch_company
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ch_company)
        Me.ch_company.Dock = System.Windows.Forms.DockStyle.None
        Me.ch_company.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ch_company.TabIndex = 4
        Me.ch_company.TabStop = True
        Me.ReportLayoutch_company.Name = "ReportLayoutch_company"
        Me.ReportLayoutch_company.Control = Me.ch_company
        Me.ReportLayoutch_company.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutch_company.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutch_company.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutch_company.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutch_company.Text = "شركة :"
        Me.ReportLayoutch_company.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutch_company.TextVisible = False
        Me.ch_company.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ch_company.Properties.Caption = "شركة"
        Me.ch_company.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ch_company.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ch_company.Properties.AutoWidth = False
        Me.ReportLayoutch_company.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutch_company.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportLayoutch_company.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ch_company.ToolTip = "شركة"
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutCmbAlfatra, Me.ReportLayoutCmbPayMethod, Me.ReportLayoutCmbShift, Me.ReportLayoutch_private, Me.ReportLayoutch_company})
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportDrawerSpace})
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
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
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
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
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
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportResultsHost.Controls.Add(Me.SideFill)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.Grp_2)
        Me.Grp_2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Grp_2.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Height = 45
        Me.btn_Search.Visible = True
        Me.btn_Search.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_Search.Size = New System.Drawing.Size(90, 41)
        Me.btn_Search.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_Search.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_Search.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.btn_Search.Text = "بحث"
        Me.btn_Search.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btn_Search.ImageOptions.ImageToTextIndent = 6
        Me.btn_Search.ToolTip = "بحث"
        Me.BtnPrint.Visible = True
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة (F2)"
        Me.PanelControl1.Controls.Add(Me.BtnReportMore)
        Me.BtnReportMore.Name = "BtnReportMore"
        Me.BtnReportMore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportMore.Size = New System.Drawing.Size(98, 41)
        Me.BtnReportMore.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnReportMore.TabStop = False
        Me.BtnReportMore.ToolTip = "أوامر التقرير الإضافية"
        Me.BtnReportMore.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnReportMore.ImageOptions.SvgImage = CType(resources.GetObject("ReportMoreImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportMore.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportMore.Text = "المزيد"
        Me.BtnReportMore.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportMore.ImageOptions.ImageToTextIndent = 6
        Me.btn_live.Visible = True
        Me.btn_live.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_live.Size = New System.Drawing.Size(130, 41)
        Me.btn_live.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_live.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_live.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.btn_live.Text = "متابعة مباشرة"
        Me.btn_live.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btn_live.ImageOptions.ImageToTextIndent = 6
        Me.btn_live.ToolTip = "متابعة مباشرة"
        Me.ReportCommandsManager.Form = Me
        Me.ReportCommandsManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ReportActionbtn_costomiz_print, Me.ReportActionbtn_hospital_haraka})
        Me.ReportCommandsManager.MaxItemId = 2
        Me.ReportCommandsMenu.Manager = Me.ReportCommandsManager
        Me.ReportCommandsMenu.AddItems(New DevExpress.XtraBars.BarItem() {Me.ReportActionbtn_costomiz_print, Me.ReportActionbtn_hospital_haraka})
        Me.btn_costomiz_print.Visible = False
        Me.btn_costomiz_print.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionbtn_costomiz_print.Name = "ReportActionbtn_costomiz_print"
        Me.ReportActionbtn_costomiz_print.Caption = "طباعة مخصصة"
        Me.ReportActionbtn_costomiz_print.Id = 0
        Me.ReportActionbtn_costomiz_print.ImageOptions.SvgImage = CType(resources.GetObject("btn_costomiz_print.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionbtn_costomiz_print.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btn_hospital_haraka.Visible = False
        Me.btn_hospital_haraka.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionbtn_hospital_haraka.Name = "ReportActionbtn_hospital_haraka"
        Me.ReportActionbtn_hospital_haraka.Caption = "تقرير حركة المستشفى"
        Me.ReportActionbtn_hospital_haraka.Id = 1
        Me.ReportActionbtn_hospital_haraka.ImageOptions.SvgImage = CType(resources.GetObject("btn_hospital_haraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionbtn_hospital_haraka.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.PanelControl1.Controls.SetChildIndex(Me.btn_Search, 3)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 2)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnReportMore, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.btn_live, 0)
        Me.SideTop.Visible = False
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SideTop.Size = New System.Drawing.Size(1, 1)
        Me.SideBottom.Visible = False
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.None
        Me.SideBottom.Size = New System.Drawing.Size(1, 1)
        Me.SideRight.Visible = False
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.None
        Me.SideRight.Size = New System.Drawing.Size(1, 1)
        Me.SideLeft.Visible = False
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.None
        Me.SideLeft.Size = New System.Drawing.Size(1, 1)
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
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
        Me.colDocNo.MinWidth = 70
        Me.colEiadaNo.MinWidth = 70
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.Controls.Add(Me.PanelControl1)
        Me.PanelControl1.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.ClientSize = New System.Drawing.Size(840, 540)
        CType(Me.ReportCommandsMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportCommandsManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutch_company, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutch_private, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutCmbShift, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutCmbPayMethod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutCmbAlfatra, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSaveUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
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
