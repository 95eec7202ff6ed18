Partial Class FrmPriceExam
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPriceExam))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_exam_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_itm_sar_pay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_doc_nisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_com_nisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_sick_nisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_exam_count = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_exam_melsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_exam_ok = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_TxtEdit_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.G_TxtEdit_cost_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnBack = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAssignDoctors = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.Group_2 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txt_khedma_nisba = New DevExpress.XtraEditors.TextEdit()
        Me.CheckEdit1 = New DevExpress.XtraEditors.CheckEdit()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.lbl_price_exam = New DevExpress.XtraEditors.LabelControl()
        Me.PriceExamNo = New DevExpress.XtraEditors.TextEdit()
        Me.PriceExamName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.txt_doc_nisba = New DevExpress.XtraEditors.TextEdit()
        Me.btn_copy_price = New DevExpress.XtraEditors.SimpleButton()
        Me.Ch_show_all_exam = New DevExpress.XtraEditors.CheckEdit()
        Me.btn_allow_edit = New DevExpress.XtraEditors.SimpleButton()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.com_tamen_name = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComNo = New DevExpress.XtraEditors.TextEdit()
        Me.ComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl50 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.alnisba = New DevExpress.XtraEditors.TextEdit()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_TxtEdit_nam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_TxtEdit_cost_nam, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SideTop.SuspendLayout()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_2.SuspendLayout()
        CType(Me.txt_khedma_nisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceExamNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceExamName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_doc_nisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Ch_show_all_exam.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alnisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(3, 154)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(766, 284)
        Me.SideFill.TabIndex = 14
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
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.G_TxtEdit_nam, Me.G_TxtEdit_cost_nam})
        Me.GridControl1.Size = New System.Drawing.Size(766, 284)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemID, Me.G_exam_no, Me.colItemName, Me.colEiadaName, Me.G_itm_sar_pay, Me.G_doc_nisba, Me.G_com_nisba, Me.G_sick_nisba, Me.G_exam_count, Me.G_exam_melsavel, Me.G_exam_ok})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 225, 245)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsLayout.Columns.RemoveOldColumns = False
        Me.GridView1.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colItemID
        '
        Me.colItemID.Caption = "colItemID"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.MinWidth = 17
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.Width = 64
        '
        'G_exam_no
        '
        Me.G_exam_no.AppearanceCell.Options.UseTextOptions = True
        Me.G_exam_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_no.AppearanceHeader.Options.UseTextOptions = True
        Me.G_exam_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_no.Caption = "رقم الـخـدمـة"
        Me.G_exam_no.FieldName = "ExamNo"
        Me.G_exam_no.MinWidth = 16
        Me.G_exam_no.Name = "G_exam_no"
        Me.G_exam_no.OptionsColumn.AllowEdit = False
        Me.G_exam_no.OptionsColumn.AllowFocus = False
        Me.G_exam_no.OptionsColumn.ReadOnly = True
        Me.G_exam_no.Visible = True
        Me.G_exam_no.VisibleIndex = 0
        Me.G_exam_no.Width = 69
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
        Me.colItemName.MinWidth = 16
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowEdit = False
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 1
        Me.colItemName.Width = 279
        '
        'colEiadaName
        '
        Me.colEiadaName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.Caption = "اسـم الـقـسـم"
        Me.colEiadaName.FieldName = "EiadaName"
        Me.colEiadaName.MinWidth = 17
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowEdit = False
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 2
        Me.colEiadaName.Width = 109
        '
        'G_itm_sar_pay
        '
        Me.G_itm_sar_pay.AppearanceCell.Options.UseTextOptions = True
        Me.G_itm_sar_pay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_itm_sar_pay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_itm_sar_pay.AppearanceHeader.Options.UseTextOptions = True
        Me.G_itm_sar_pay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_itm_sar_pay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_itm_sar_pay.Caption = "الـسـعـر"
        Me.G_itm_sar_pay.FieldName = "ItemSar"
        Me.G_itm_sar_pay.MinWidth = 17
        Me.G_itm_sar_pay.Name = "G_itm_sar_pay"
        Me.G_itm_sar_pay.Visible = True
        Me.G_itm_sar_pay.VisibleIndex = 3
        Me.G_itm_sar_pay.Width = 73
        '
        'G_doc_nisba
        '
        Me.G_doc_nisba.AppearanceCell.Options.UseTextOptions = True
        Me.G_doc_nisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_nisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_nisba.AppearanceHeader.Options.UseTextOptions = True
        Me.G_doc_nisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_nisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_nisba.Caption = "نسبة الطبيب"
        Me.G_doc_nisba.FieldName = "DocNisba"
        Me.G_doc_nisba.MinWidth = 17
        Me.G_doc_nisba.Name = "G_doc_nisba"
        Me.G_doc_nisba.Visible = True
        Me.G_doc_nisba.VisibleIndex = 6
        Me.G_doc_nisba.Width = 86
        '
        'G_com_nisba
        '
        Me.G_com_nisba.AppearanceCell.Options.UseTextOptions = True
        Me.G_com_nisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_nisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_nisba.AppearanceHeader.Options.UseTextOptions = True
        Me.G_com_nisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_nisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_nisba.Caption = "نسبة الجهة"
        Me.G_com_nisba.FieldName = "ComNisba"
        Me.G_com_nisba.MinWidth = 17
        Me.G_com_nisba.Name = "G_com_nisba"
        Me.G_com_nisba.Visible = True
        Me.G_com_nisba.VisibleIndex = 4
        Me.G_com_nisba.Width = 81
        '
        'G_sick_nisba
        '
        Me.G_sick_nisba.AppearanceCell.Options.UseTextOptions = True
        Me.G_sick_nisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_sick_nisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_sick_nisba.AppearanceHeader.Options.UseTextOptions = True
        Me.G_sick_nisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_sick_nisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_sick_nisba.Caption = "النسبة المدفوعة"
        Me.G_sick_nisba.FieldName = "SickNisba"
        Me.G_sick_nisba.MinWidth = 17
        Me.G_sick_nisba.Name = "G_sick_nisba"
        Me.G_sick_nisba.Visible = True
        Me.G_sick_nisba.VisibleIndex = 5
        Me.G_sick_nisba.Width = 100
        '
        'G_exam_count
        '
        Me.G_exam_count.AppearanceCell.Options.UseTextOptions = True
        Me.G_exam_count.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_count.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_count.AppearanceHeader.Options.UseTextOptions = True
        Me.G_exam_count.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_count.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_count.Caption = "عدد مرات الخدمة"
        Me.G_exam_count.FieldName = "ExamCount"
        Me.G_exam_count.MinWidth = 17
        Me.G_exam_count.Name = "G_exam_count"
        Me.G_exam_count.Width = 95
        '
        'G_exam_melsavel
        '
        Me.G_exam_melsavel.AppearanceCell.Options.UseTextOptions = True
        Me.G_exam_melsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_melsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_melsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.G_exam_melsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_melsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_melsavel.Caption = "أكبر قيمة للتعامل"
        Me.G_exam_melsavel.FieldName = "ExamMelsavel"
        Me.G_exam_melsavel.MinWidth = 17
        Me.G_exam_melsavel.Name = "G_exam_melsavel"
        Me.G_exam_melsavel.Width = 104
        '
        'G_exam_ok
        '
        Me.G_exam_ok.Caption = "G_exam_ok"
        Me.G_exam_ok.FieldName = "exam_ok"
        Me.G_exam_ok.MinWidth = 17
        Me.G_exam_ok.Name = "G_exam_ok"
        Me.G_exam_ok.OptionsColumn.AllowShowHide = False
        Me.G_exam_ok.Width = 64
        '
        'G_TxtEdit_nam
        '
        Me.G_TxtEdit_nam.AutoHeight = False
        Me.G_TxtEdit_nam.Name = "G_TxtEdit_nam"
        '
        'G_TxtEdit_cost_nam
        '
        Me.G_TxtEdit_cost_nam.AutoHeight = False
        Me.G_TxtEdit_cost_nam.Name = "G_TxtEdit_cost_nam"
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 154)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(3, 284)
        Me.SideRight.TabIndex = 12
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 438)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(772, 54)
        Me.SideBottom.TabIndex = 11
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnAssignDoctors)
        Me.PanelControl1.Controls.Add(Me.BtnBack)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(772, 54)
        Me.PanelControl1.TabIndex = 11
        '
        'BtnBack
        '
        Me.BtnBack.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBack.Location = New System.Drawing.Point(2, 2)
        Me.BtnBack.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBack.Size = New System.Drawing.Size(60, 50)
        Me.BtnBack.TabIndex = 13
        Me.BtnBack.TabStop = False
        Me.BtnBack.ToolTip = "رجـوع (ESC)"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(530, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(60, 50)
        Me.BtnPrint.TabIndex = 12
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طـبـاعـة (F2)"
        '
        'BtnAssignDoctors
        '
        Me.BtnAssignDoctors.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnAssignDoctors.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAssignDoctors.ImageOptions.SvgImage = CType(resources.GetObject("BtnAssignDoctors.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAssignDoctors.Location = New System.Drawing.Point(470, 2)
        Me.BtnAssignDoctors.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnAssignDoctors.Name = "BtnAssignDoctors"
        Me.BtnAssignDoctors.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAssignDoctors.Size = New System.Drawing.Size(60, 50)
        Me.BtnAssignDoctors.TabIndex = 14
        Me.BtnAssignDoctors.TabStop = False
        Me.BtnAssignDoctors.ToolTip = "إسناد القائمة السعرية للأطباء"
        Me.BtnAssignDoctors.Visible = False
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(590, 2)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(60, 50)
        Me.BtnNew.TabIndex = 11
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جـديـد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(650, 2)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(60, 50)
        Me.BtnDelete.TabIndex = 10
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حـذف (F12)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(710, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(769, 154)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 284)
        Me.SideLeft.TabIndex = 13
        '
        'SideTop
        '
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.Group_2)
        Me.SideTop.Controls.Add(Me.Group_1)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(772, 154)
        Me.SideTop.TabIndex = 10
        '
        'Group_2
        '
        Me.Group_2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_2.Controls.Add(Me.LabelControl2)
        Me.Group_2.Controls.Add(Me.txt_khedma_nisba)
        Me.Group_2.Controls.Add(Me.CheckEdit1)
        Me.Group_2.Controls.Add(Me.EiadaTypeNo)
        Me.Group_2.Controls.Add(Me.LabelControl45)
        Me.Group_2.Controls.Add(Me.EiadaTypeName)
        Me.Group_2.Controls.Add(Me.EiadaNo)
        Me.Group_2.Controls.Add(Me.EiadaName)
        Me.Group_2.Controls.Add(Me.LabelControl17)
        Me.Group_2.Controls.Add(Me.lbl_price_exam)
        Me.Group_2.Controls.Add(Me.PriceExamNo)
        Me.Group_2.Controls.Add(Me.PriceExamName)
        Me.Group_2.Controls.Add(Me.LabelControl1)
        Me.Group_2.Controls.Add(Me.txt_doc_nisba)
        Me.Group_2.Controls.Add(Me.btn_copy_price)
        Me.Group_2.Controls.Add(Me.Ch_show_all_exam)
        Me.Group_2.Controls.Add(Me.btn_allow_edit)
        Me.Group_2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_2.Location = New System.Drawing.Point(0, 70)
        Me.Group_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_2.Name = "Group_2"
        Me.Group_2.Size = New System.Drawing.Size(772, 84)
        Me.Group_2.TabIndex = 1
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(361, 56)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(106, 13)
        Me.LabelControl2.TabIndex = 66
        Me.LabelControl2.Text = "نسبة الزيادة للخدمات :"
        '
        'txt_khedma_nisba
        '
        Me.txt_khedma_nisba.EnterMoveNextControl = True
        Me.txt_khedma_nisba.Location = New System.Drawing.Point(299, 52)
        Me.txt_khedma_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txt_khedma_nisba.Name = "txt_khedma_nisba"
        Me.txt_khedma_nisba.Properties.Appearance.Options.UseTextOptions = True
        Me.txt_khedma_nisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.txt_khedma_nisba.Size = New System.Drawing.Size(57, 22)
        Me.txt_khedma_nisba.TabIndex = 67
        '
        'CheckEdit1
        '
        Me.CheckEdit1.Location = New System.Drawing.Point(164, 53)
        Me.CheckEdit1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CheckEdit1.Name = "CheckEdit1"
        Me.CheckEdit1.Properties.AutoWidth = True
        Me.CheckEdit1.Properties.Caption = "تقريب لأقرب رقم عشري"
        Me.CheckEdit1.Size = New System.Drawing.Size(132, 20)
        Me.CheckEdit1.TabIndex = 65
        Me.CheckEdit1.Tag = ""
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(310, 16)
        Me.EiadaTypeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(46, 22)
        Me.EiadaTypeNo.TabIndex = 60
        Me.EiadaTypeNo.TabStop = False
        Me.EiadaTypeNo.Tag = ""
        Me.EiadaTypeNo.Visible = False
        '
        'LabelControl45
        '
        Me.LabelControl45.Location = New System.Drawing.Point(362, 20)
        Me.LabelControl45.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl45.Name = "LabelControl45"
        Me.LabelControl45.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl45.TabIndex = 59
        Me.LabelControl45.Text = "نوع القسم :"
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(252, 16)
        Me.EiadaTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EiadaTypeName.Size = New System.Drawing.Size(104, 22)
        Me.EiadaTypeName.TabIndex = 61
        Me.EiadaTypeName.Tag = ""
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(139, 16)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(46, 22)
        Me.EiadaNo.TabIndex = 63
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Visible = False
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(12, 16)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(173, 22)
        Me.EiadaName.TabIndex = 64
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(191, 20)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl17.TabIndex = 62
        Me.LabelControl17.Text = "اسم القسم :"
        '
        'lbl_price_exam
        '
        Me.lbl_price_exam.Location = New System.Drawing.Point(675, 20)
        Me.lbl_price_exam.Name = "lbl_price_exam"
        Me.lbl_price_exam.Size = New System.Drawing.Size(85, 13)
        Me.lbl_price_exam.TabIndex = 56
        Me.lbl_price_exam.Text = "القـائـمة الـسعرية :"
        '
        'PriceExamNo
        '
        Me.PriceExamNo.EnterMoveNextControl = True
        Me.PriceExamNo.Location = New System.Drawing.Point(623, 16)
        Me.PriceExamNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceExamNo.Name = "PriceExamNo"
        Me.PriceExamNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceExamNo.Properties.Appearance.Options.UseFont = True
        Me.PriceExamNo.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceExamNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceExamNo.Properties.ReadOnly = True
        Me.PriceExamNo.Size = New System.Drawing.Size(46, 22)
        Me.PriceExamNo.TabIndex = 57
        Me.PriceExamNo.TabStop = False
        Me.PriceExamNo.Tag = ""
        Me.PriceExamNo.Visible = False
        '
        'PriceExamName
        '
        Me.PriceExamName.EnterMoveNextControl = True
        Me.PriceExamName.Location = New System.Drawing.Point(498, 16)
        Me.PriceExamName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceExamName.Name = "PriceExamName"
        Me.PriceExamName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceExamName.Properties.Appearance.Options.UseFont = True
        Me.PriceExamName.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceExamName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceExamName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.PriceExamName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceExamName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceExamName.Properties.ImmediatePopup = True
        Me.PriceExamName.Properties.MaxLength = 50
        Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PriceExamName.Size = New System.Drawing.Size(171, 22)
        Me.PriceExamName.TabIndex = 58
        Me.PriceExamName.Tag = ""
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(674, 56)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl1.TabIndex = 12
        Me.LabelControl1.Text = "نسبة الطبيب :"
        '
        'txt_doc_nisba
        '
        Me.txt_doc_nisba.EnterMoveNextControl = True
        Me.txt_doc_nisba.Location = New System.Drawing.Point(612, 52)
        Me.txt_doc_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txt_doc_nisba.Name = "txt_doc_nisba"
        Me.txt_doc_nisba.Properties.Appearance.Options.UseTextOptions = True
        Me.txt_doc_nisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.txt_doc_nisba.Size = New System.Drawing.Size(57, 22)
        Me.txt_doc_nisba.TabIndex = 13
        '
        'btn_copy_price
        '
        Me.btn_copy_price.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_copy_price.ImageOptions.SvgImage = CType(resources.GetObject("btn_copy_price.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_copy_price.Location = New System.Drawing.Point(422, 10)
        Me.btn_copy_price.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_copy_price.Name = "btn_copy_price"
        Me.btn_copy_price.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_copy_price.Size = New System.Drawing.Size(32, 32)
        Me.btn_copy_price.TabIndex = 11
        Me.btn_copy_price.TabStop = False
        '
        'Ch_show_all_exam
        '
        Me.Ch_show_all_exam.Location = New System.Drawing.Point(498, 53)
        Me.Ch_show_all_exam.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Ch_show_all_exam.Name = "Ch_show_all_exam"
        Me.Ch_show_all_exam.Properties.AutoWidth = True
        Me.Ch_show_all_exam.Properties.Caption = "إظهـار كـل الخدمات"
        Me.Ch_show_all_exam.Size = New System.Drawing.Size(111, 20)
        Me.Ch_show_all_exam.TabIndex = 10
        Me.Ch_show_all_exam.Tag = ""
        '
        'btn_allow_edit
        '
        Me.btn_allow_edit.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_allow_edit.ImageOptions.SvgImage = CType(resources.GetObject("btn_allow_edit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_allow_edit.Location = New System.Drawing.Point(460, 10)
        Me.btn_allow_edit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_allow_edit.Name = "btn_allow_edit"
        Me.btn_allow_edit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_allow_edit.Size = New System.Drawing.Size(32, 32)
        Me.btn_allow_edit.TabIndex = 3
        Me.btn_allow_edit.TabStop = False
        '
        'Group_1
        '
        Me.Group_1.Controls.Add(Me.GroupControl1)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(772, 70)
        Me.Group_1.TabIndex = 28
        Me.Group_1.Text = "بـيـانـات شـركـة الـتـأمـيـن"
        Me.Group_1.Visible = False
        '
        'GroupControl1
        '
        Me.GroupControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl1.Controls.Add(Me.com_tamen_name)
        Me.GroupControl1.Controls.Add(Me.ComNo)
        Me.GroupControl1.Controls.Add(Me.ComName)
        Me.GroupControl1.Controls.Add(Me.LabelControl50)
        Me.GroupControl1.Controls.Add(Me.LabelControl21)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.alnisba)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(-1, 22)
        Me.GroupControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(771, 46)
        Me.GroupControl1.TabIndex = 2
        '
        'com_tamen_name
        '
        Me.com_tamen_name.EnterMoveNextControl = True
        Me.com_tamen_name.Location = New System.Drawing.Point(507, 13)
        Me.com_tamen_name.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.com_tamen_name.Name = "com_tamen_name"
        Me.com_tamen_name.Properties.Appearance.Options.UseTextOptions = True
        Me.com_tamen_name.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.com_tamen_name.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.com_tamen_name.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.com_tamen_name.Properties.DisplayFormat.FormatString = "d"
        Me.com_tamen_name.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.EditFormat.FormatString = "d"
        Me.com_tamen_name.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.com_tamen_name.Size = New System.Drawing.Size(171, 22)
        Me.com_tamen_name.TabIndex = 62
        Me.com_tamen_name.Tag = ""
        '
        'ComNo
        '
        Me.ComNo.EnterMoveNextControl = True
        Me.ComNo.Location = New System.Drawing.Point(365, 13)
        Me.ComNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComNo.Name = "ComNo"
        Me.ComNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ComNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComNo.Properties.ReadOnly = True
        Me.ComNo.Size = New System.Drawing.Size(46, 22)
        Me.ComNo.TabIndex = 63
        Me.ComNo.TabStop = False
        Me.ComNo.Tag = ""
        Me.ComNo.Visible = False
        '
        'ComName
        '
        Me.ComName.EnterMoveNextControl = True
        Me.ComName.Location = New System.Drawing.Point(167, 13)
        Me.ComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComName.Name = "ComName"
        Me.ComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ComName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComName.Size = New System.Drawing.Size(244, 22)
        Me.ComName.TabIndex = 64
        Me.ComName.Tag = ""
        '
        'LabelControl50
        '
        Me.LabelControl50.Location = New System.Drawing.Point(684, 17)
        Me.LabelControl50.Name = "LabelControl50"
        Me.LabelControl50.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl50.TabIndex = 60
        Me.LabelControl50.Text = "شـركـة التأمـيـن :"
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(417, 17)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(84, 13)
        Me.LabelControl21.TabIndex = 61
        Me.LabelControl21.Text = "الـشـركـة الـمؤمنة :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(89, 17)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl4.TabIndex = 10
        Me.LabelControl4.Text = "نسبة الجهة :"
        '
        'alnisba
        '
        Me.alnisba.EnterMoveNextControl = True
        Me.alnisba.Location = New System.Drawing.Point(10, 13)
        Me.alnisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.alnisba.Name = "alnisba"
        Me.alnisba.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.alnisba.Properties.Appearance.Options.UseFont = True
        Me.alnisba.Properties.Appearance.Options.UseTextOptions = True
        Me.alnisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.alnisba.Size = New System.Drawing.Size(73, 22)
        Me.alnisba.TabIndex = 11
        '
        'FrmPriceExam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(772, 492)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.Controls.Add(Me.SideTop)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmPriceExam"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الـقوائـم الـسـعـريـة"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.G_TxtEdit_nam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.G_TxtEdit_cost_nam, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SideTop.ResumeLayout(False)
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_2.ResumeLayout(False)
        Me.Group_2.PerformLayout()
        CType(Me.txt_khedma_nisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceExamNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceExamName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_doc_nisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Ch_show_all_exam.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alnisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
