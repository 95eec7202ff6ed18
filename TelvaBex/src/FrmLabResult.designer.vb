Partial Class FrmLabResult
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabResult))
        Me.RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.BtnPrint_wait_list = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_visit_doc_count = New DevExpress.XtraEditors.SimpleButton()
        Me.ComNo = New DevExpress.XtraEditors.TextEdit()
        Me.btn_refresh_wait_list = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl50 = New DevExpress.XtraEditors.LabelControl()
        Me.ComName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.DateEdit()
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
        Me.btn_search_waiting_lab = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.btn_scan = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_kashf_hesab = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_sick_fatora = New DevExpress.XtraEditors.SimpleButton()
        Me.GrpopFeild = New DevExpress.XtraEditors.GroupControl()
        Me.visit_don = New DevExpress.XtraEditors.LabelControl()
        Me.ori_doc = New System.Windows.Forms.Label()
        Me.doc_tree_num = New System.Windows.Forms.Label()
        Me.FatoraID = New System.Windows.Forms.Label()
        Me.del = New System.Windows.Forms.Label()
        Me.TreeID = New DevExpress.XtraEditors.LabelControl()
        Me.sick_barcode = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnBack_visit = New DevExpress.XtraEditors.SimpleButton()
        Me.Group_2 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_IDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_I = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLabNormalValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLabMahlolNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLabMahlolName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLabResult = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_TxtEdit_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.G_TxtEdit_cost_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.ch_show_wait_list = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ch_show_lab_don_list = New DevExpress.XtraEditors.ToggleSwitch()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_HajezNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_visit_don = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GetSickTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideTop.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VisitFatra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.GrpopFeild, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpopFeild.SuspendLayout()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_2.SuspendLayout()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_TxtEdit_nam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_TxtEdit_cost_nam, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.ch_show_wait_list.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ch_show_lab_don_list.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'SideTop
        '
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.Group_1)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(860, 66)
        Me.SideTop.TabIndex = 50
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.BtnPrint_wait_list)
        Me.Group_1.Controls.Add(Me.btn_visit_doc_count)
        Me.Group_1.Controls.Add(Me.ComNo)
        Me.Group_1.Controls.Add(Me.btn_refresh_wait_list)
        Me.Group_1.Controls.Add(Me.LabelControl50)
        Me.Group_1.Controls.Add(Me.ComName)
        Me.Group_1.Controls.Add(Me.LabelControl20)
        Me.Group_1.Controls.Add(Me.SaveDate)
        Me.Group_1.Controls.Add(Me.EiadaNo)
        Me.Group_1.Controls.Add(Me.DocNo)
        Me.Group_1.Controls.Add(Me.EiadaName)
        Me.Group_1.Controls.Add(Me.DocName)
        Me.Group_1.Controls.Add(Me.LabelControl16)
        Me.Group_1.Controls.Add(Me.LabelControl17)
        Me.Group_1.Controls.Add(Me.LabelControl25)
        Me.Group_1.Controls.Add(Me.VisitFatra)
        Me.Group_1.Controls.Add(Me.BtnSearchSick)
        Me.Group_1.Controls.Add(Me.SickNo)
        Me.Group_1.Controls.Add(Me.SickName)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.LabelControl2)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.ShowCaption = False
        Me.Group_1.Size = New System.Drawing.Size(860, 66)
        Me.Group_1.TabIndex = 0
        '
        'BtnPrint_wait_list
        '
        Me.BtnPrint_wait_list.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnPrint_wait_list.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint_wait_list.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint_wait_list.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint_wait_list.Location = New System.Drawing.Point(6, 33)
        Me.BtnPrint_wait_list.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.BtnPrint_wait_list.MinimumSize = New System.Drawing.Size(32, 32)
        Me.BtnPrint_wait_list.Name = "BtnPrint_wait_list"
        Me.BtnPrint_wait_list.Size = New System.Drawing.Size(32, 32)
        Me.BtnPrint_wait_list.TabIndex = 21
        Me.BtnPrint_wait_list.TabStop = False
        Me.BtnPrint_wait_list.Tag = ""
        Me.BtnPrint_wait_list.ToolTip = "طباعة قائمة الإنتظار قائمة الإنتضار"
        '
        'btn_visit_doc_count
        '
        Me.btn_visit_doc_count.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_visit_doc_count.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_visit_doc_count.ImageOptions.SvgImage = CType(resources.GetObject("btn_visit_doc_count.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_visit_doc_count.Location = New System.Drawing.Point(46, 4)
        Me.btn_visit_doc_count.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btn_visit_doc_count.MaximumSize = New System.Drawing.Size(32, 32)
        Me.btn_visit_doc_count.MinimumSize = New System.Drawing.Size(32, 32)
        Me.btn_visit_doc_count.Name = "btn_visit_doc_count"
        Me.btn_visit_doc_count.Size = New System.Drawing.Size(32, 32)
        Me.btn_visit_doc_count.TabIndex = 19
        Me.btn_visit_doc_count.TabStop = False
        '
        'ComNo
        '
        Me.ComNo.EnterMoveNextControl = True
        Me.ComNo.Location = New System.Drawing.Point(219, 10)
        Me.ComNo.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.ComNo.Name = "ComNo"
        Me.ComNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComNo.Properties.Appearance.Options.UseFont = True
        Me.ComNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ComNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComNo.Properties.ReadOnly = True
        Me.ComNo.Size = New System.Drawing.Size(47, 20)
        Me.ComNo.TabIndex = 6
        Me.ComNo.TabStop = False
        Me.ComNo.Tag = ""
        Me.ComNo.Visible = False
        '
        'btn_refresh_wait_list
        '
        Me.btn_refresh_wait_list.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_refresh_wait_list.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_refresh_wait_list.ImageOptions.SvgImage = CType(resources.GetObject("btn_refresh_wait_list.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_refresh_wait_list.Location = New System.Drawing.Point(46, 33)
        Me.btn_refresh_wait_list.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btn_refresh_wait_list.MinimumSize = New System.Drawing.Size(32, 32)
        Me.btn_refresh_wait_list.Name = "btn_refresh_wait_list"
        Me.btn_refresh_wait_list.Size = New System.Drawing.Size(32, 32)
        Me.btn_refresh_wait_list.TabIndex = 20
        Me.btn_refresh_wait_list.TabStop = False
        Me.btn_refresh_wait_list.Tag = ""
        Me.btn_refresh_wait_list.ToolTip = "تحديث قائمة الإنتضار"
        '
        'LabelControl50
        '
        Me.LabelControl50.Location = New System.Drawing.Point(270, 14)
        Me.LabelControl50.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.LabelControl50.Name = "LabelControl50"
        Me.LabelControl50.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl50.TabIndex = 5
        Me.LabelControl50.Text = "شـركـة التأمـيـن :"
        '
        'ComName
        '
        Me.ComName.Location = New System.Drawing.Point(86, 10)
        Me.ComName.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.ComName.Name = "ComName"
        Me.ComName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComName.Properties.Appearance.Options.UseFont = True
        Me.ComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Properties.ReadOnly = True
        Me.ComName.Size = New System.Drawing.Size(177, 20)
        Me.ComName.TabIndex = 7
        Me.ComName.Tag = ""
        '
        'LabelControl20
        '
        Me.LabelControl20.Location = New System.Drawing.Point(796, 43)
        Me.LabelControl20.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl20.TabIndex = 8
        Me.LabelControl20.Text = "الـتـاريـخ :"
        '
        'SaveDate
        '
        Me.SaveDate.EditValue = Nothing
        Me.SaveDate.EnterMoveNextControl = True
        Me.SaveDate.Location = New System.Drawing.Point(693, 39)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveDate.Properties.Appearance.Options.UseFont = True
        Me.SaveDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SaveDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SaveDate.Size = New System.Drawing.Size(98, 20)
        Me.SaveDate.TabIndex = 11
        Me.SaveDate.TabStop = False
        '
        'EiadaNo
        '
        Me.EiadaNo.Enabled = False
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(433, 39)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EiadaNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(47, 20)
        Me.EiadaNo.TabIndex = 14
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Tag = "CLEAR"
        Me.EiadaNo.Visible = False
        '
        'DocNo
        '
        Me.DocNo.Enabled = False
        Me.DocNo.EnterMoveNextControl = True
        Me.DocNo.Location = New System.Drawing.Point(219, 39)
        Me.DocNo.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.DocNo.Name = "DocNo"
        Me.DocNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DocNo.Properties.Appearance.Options.UseFont = True
        Me.DocNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocNo.Properties.ReadOnly = True
        Me.DocNo.Size = New System.Drawing.Size(47, 20)
        Me.DocNo.TabIndex = 17
        Me.DocNo.TabStop = False
        Me.DocNo.Tag = "CLEAR"
        Me.DocNo.Visible = False
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(351, 39)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EiadaName.Properties.Appearance.Options.UseFont = True
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(129, 20)
        Me.EiadaName.TabIndex = 15
        Me.EiadaName.Tag = "CLEAR"
        '
        'DocName
        '
        Me.DocName.EnterMoveNextControl = True
        Me.DocName.Location = New System.Drawing.Point(86, 39)
        Me.DocName.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.DocName.Name = "DocName"
        Me.DocName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DocName.Properties.Appearance.Options.UseFont = True
        Me.DocName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.DocName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.MaxLength = 50
        Me.DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DocName.Size = New System.Drawing.Size(177, 20)
        Me.DocName.TabIndex = 18
        Me.DocName.Tag = "CLEAR"
        '
        'LabelControl16
        '
        Me.LabelControl16.Enabled = False
        Me.LabelControl16.Location = New System.Drawing.Point(270, 43)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl16.TabIndex = 16
        Me.LabelControl16.Text = "اسـم الـطـبـيـب :"
        '
        'LabelControl17
        '
        Me.LabelControl17.Enabled = False
        Me.LabelControl17.Location = New System.Drawing.Point(485, 43)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl17.TabIndex = 13
        Me.LabelControl17.Text = "اسـم الـقـسـم :"
        '
        'LabelControl25
        '
        Me.LabelControl25.Location = New System.Drawing.Point(628, 43)
        Me.LabelControl25.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.LabelControl25.Name = "LabelControl25"
        Me.LabelControl25.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl25.TabIndex = 10
        Me.LabelControl25.Text = "الـفـتـرة :"
        '
        'VisitFatra
        '
        Me.VisitFatra.EditValue = "الـكـل"
        Me.VisitFatra.Location = New System.Drawing.Point(556, 39)
        Me.VisitFatra.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.VisitFatra.Name = "VisitFatra"
        Me.VisitFatra.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VisitFatra.Properties.Appearance.Options.UseFont = True
        Me.VisitFatra.Properties.Appearance.Options.UseTextOptions = True
        Me.VisitFatra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VisitFatra.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.VisitFatra.Properties.Items.AddRange(New Object() {"الـكـل", "صباحية", "مسائية", "ليلية", "مناوبة"})
        Me.VisitFatra.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.VisitFatra.Size = New System.Drawing.Size(67, 20)
        Me.VisitFatra.TabIndex = 12
        Me.VisitFatra.TabStop = False
        '
        'BtnSearchSick
        '
        Me.BtnSearchSick.AllowFocus = False
        Me.BtnSearchSick.ImageOptions.Image = CType(resources.GetObject("BtnSearchSick.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchSick.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnSearchSick.Location = New System.Drawing.Point(351, 10)
        Me.BtnSearchSick.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.BtnSearchSick.Name = "BtnSearchSick"
        Me.BtnSearchSick.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnSearchSick.Size = New System.Drawing.Size(20, 20)
        Me.BtnSearchSick.TabIndex = 4
        Me.BtnSearchSick.TabStop = False
        '
        'SickNo
        '
        Me.SickNo.EnterMoveNextControl = True
        Me.SickNo.Location = New System.Drawing.Point(693, 10)
        Me.SickNo.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.SickNo.Name = "SickNo"
        Me.SickNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SickNo.Properties.Appearance.Options.UseFont = True
        Me.SickNo.Properties.Appearance.Options.UseTextOptions = True
        Me.SickNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.Size = New System.Drawing.Size(98, 20)
        Me.SickNo.TabIndex = 1
        Me.SickNo.TabStop = False
        Me.SickNo.Tag = ""
        '
        'SickName
        '
        Me.SickName.EnterMoveNextControl = True
        Me.SickName.Location = New System.Drawing.Point(351, 10)
        Me.SickName.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.SickName.Name = "SickName"
        Me.SickName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SickName.Properties.Appearance.Options.UseFont = True
        Me.SickName.Properties.Appearance.Options.UseTextOptions = True
        Me.SickName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.Properties.ReadOnly = True
        Me.SickName.Size = New System.Drawing.Size(272, 20)
        Me.SickName.TabIndex = 3
        Me.SickName.Tag = ""
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(796, 14)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقـم الحـالة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(628, 14)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "اسـم الحـالة :"
        '
        'btn_search_waiting_lab
        '
        Me.btn_search_waiting_lab.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_search_waiting_lab.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_search_waiting_lab.ImageOptions.SvgImage = CType(resources.GetObject("btn_search_waiting_lab.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_search_waiting_lab.Location = New System.Drawing.Point(6, 2)
        Me.btn_search_waiting_lab.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btn_search_waiting_lab.MaximumSize = New System.Drawing.Size(32, 32)
        Me.btn_search_waiting_lab.MinimumSize = New System.Drawing.Size(32, 32)
        Me.btn_search_waiting_lab.Name = "btn_search_waiting_lab"
        Me.btn_search_waiting_lab.Size = New System.Drawing.Size(32, 32)
        Me.btn_search_waiting_lab.TabIndex = 22
        Me.btn_search_waiting_lab.TabStop = False
        Me.btn_search_waiting_lab.ToolTip = "عـــرض كل التحاليل المعلــقــة"
        '
        'PanelControl2
        '
        Me.PanelControl2.Controls.Add(Me.btn_scan)
        Me.PanelControl2.Controls.Add(Me.btn_kashf_hesab)
        Me.PanelControl2.Controls.Add(Me.btn_sick_fatora)
        Me.PanelControl2.Controls.Add(Me.GrpopFeild)
        Me.PanelControl2.Controls.Add(Me.BtnPrint)
        Me.PanelControl2.Controls.Add(Me.BtnNew)
        Me.PanelControl2.Controls.Add(Me.BtnSave)
        Me.PanelControl2.Controls.Add(Me.BtnBack_visit)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl2.Location = New System.Drawing.Point(0, 474)
        Me.PanelControl2.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(860, 50)
        Me.PanelControl2.TabIndex = 1
        '
        'btn_scan
        '
        Me.btn_scan.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_scan.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btn_scan.ImageOptions.SvgImage = CType(resources.GetObject("btn_scan.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_scan.Location = New System.Drawing.Point(498, 2)
        Me.btn_scan.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_scan.Name = "btn_scan"
        Me.btn_scan.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_scan.Size = New System.Drawing.Size(60, 46)
        Me.btn_scan.TabIndex = 19
        Me.btn_scan.ToolTip = "Scan (F5)"
        '
        'btn_kashf_hesab
        '
        Me.btn_kashf_hesab.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_kashf_hesab.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btn_kashf_hesab.ImageOptions.SvgImage = CType(resources.GetObject("btn_kashf_hesab.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_kashf_hesab.Location = New System.Drawing.Point(558, 2)
        Me.btn_kashf_hesab.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_kashf_hesab.Name = "btn_kashf_hesab"
        Me.btn_kashf_hesab.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_kashf_hesab.Size = New System.Drawing.Size(60, 46)
        Me.btn_kashf_hesab.TabIndex = 18
        Me.btn_kashf_hesab.TabStop = False
        Me.btn_kashf_hesab.Tag = ""
        Me.btn_kashf_hesab.ToolTip = "كشف حركة حساب"
        '
        'btn_sick_fatora
        '
        Me.btn_sick_fatora.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_sick_fatora.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btn_sick_fatora.ImageOptions.SvgImage = CType(resources.GetObject("btn_sick_fatora.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_sick_fatora.Location = New System.Drawing.Point(618, 2)
        Me.btn_sick_fatora.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_sick_fatora.Name = "btn_sick_fatora"
        Me.btn_sick_fatora.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_sick_fatora.Size = New System.Drawing.Size(60, 46)
        Me.btn_sick_fatora.TabIndex = 4
        Me.btn_sick_fatora.TabStop = False
        Me.btn_sick_fatora.Tag = ""
        Me.btn_sick_fatora.ToolTip = "فـاتـورة الـخـدمـة"
        '
        'GrpopFeild
        '
        Me.GrpopFeild.Controls.Add(Me.visit_don)
        Me.GrpopFeild.Controls.Add(Me.ori_doc)
        Me.GrpopFeild.Controls.Add(Me.doc_tree_num)
        Me.GrpopFeild.Controls.Add(Me.FatoraID)
        Me.GrpopFeild.Controls.Add(Me.del)
        Me.GrpopFeild.Controls.Add(Me.TreeID)
        Me.GrpopFeild.Controls.Add(Me.sick_barcode)
        Me.GrpopFeild.Dock = System.Windows.Forms.DockStyle.Left
        Me.GrpopFeild.Location = New System.Drawing.Point(62, 2)
        Me.GrpopFeild.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.GrpopFeild.Name = "GrpopFeild"
        Me.GrpopFeild.ShowCaption = False
        Me.GrpopFeild.Size = New System.Drawing.Size(222, 46)
        Me.GrpopFeild.TabIndex = 8
        Me.GrpopFeild.Text = "GrpopFeild"
        Me.GrpopFeild.Visible = False
        '
        'visit_don
        '
        Me.visit_don.Location = New System.Drawing.Point(150, 6)
        Me.visit_don.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.visit_don.Name = "VisitDon"
        Me.visit_don.Size = New System.Drawing.Size(46, 13)
        Me.visit_don.TabIndex = 26
        Me.visit_don.Text = "VisitDon"
        Me.visit_don.Visible = False
        '
        'ori_doc
        '
        Me.ori_doc.AutoSize = True
        Me.ori_doc.Location = New System.Drawing.Point(47, 23)
        Me.ori_doc.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ori_doc.Name = "ori_doc"
        Me.ori_doc.Size = New System.Drawing.Size(45, 13)
        Me.ori_doc.TabIndex = 25
        Me.ori_doc.Tag = ""
        Me.ori_doc.Text = "ori_doc"
        '
        'doc_tree_num
        '
        Me.doc_tree_num.AutoSize = True
        Me.doc_tree_num.Location = New System.Drawing.Point(96, 23)
        Me.doc_tree_num.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.doc_tree_num.Name = "DocTreeID"
        Me.doc_tree_num.Size = New System.Drawing.Size(79, 13)
        Me.doc_tree_num.TabIndex = 24
        Me.doc_tree_num.Tag = ""
        Me.doc_tree_num.Text = "DocTreeID"
        '
        'FatoraID
        '
        Me.FatoraID.AutoSize = True
        Me.FatoraID.Location = New System.Drawing.Point(5, 23)
        Me.FatoraID.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Size = New System.Drawing.Size(40, 13)
        Me.FatoraID.TabIndex = 21
        Me.FatoraID.Tag = ""
        Me.FatoraID.Text = "FatoraID"
        '
        'del
        '
        Me.del.AutoSize = True
        Me.del.Location = New System.Drawing.Point(4, 6)
        Me.del.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.del.Name = "Del"
        Me.del.Size = New System.Drawing.Size(23, 13)
        Me.del.TabIndex = 0
        Me.del.Tag = ""
        Me.del.Text = "Del"
        '
        'TreeID
        '
        Me.TreeID.Location = New System.Drawing.Point(31, 6)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Size = New System.Drawing.Size(48, 13)
        Me.TreeID.TabIndex = 19
        Me.TreeID.Text = "TreeID"
        Me.TreeID.Visible = False
        '
        'sick_barcode
        '
        Me.sick_barcode.Location = New System.Drawing.Point(80, 6)
        Me.sick_barcode.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.sick_barcode.Name = "SickBarcode"
        Me.sick_barcode.Size = New System.Drawing.Size(66, 13)
        Me.sick_barcode.TabIndex = 19
        Me.sick_barcode.Text = "SickBarcode"
        Me.sick_barcode.Visible = False
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(678, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(60, 46)
        Me.BtnPrint.TabIndex = 2
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.Tag = ""
        Me.BtnPrint.ToolTip = "طـبـاعـة (F2)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(738, 2)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(60, 46)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.TabStop = False
        Me.BtnNew.Tag = ""
        Me.BtnNew.ToolTip = "جـديـد (F1)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(798, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 46)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.Tag = ""
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'BtnBack_visit
        '
        Me.BtnBack_visit.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnBack_visit.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnBack_visit.ImageOptions.SvgImage = CType(resources.GetObject("BtnBack_visit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBack_visit.Location = New System.Drawing.Point(2, 2)
        Me.BtnBack_visit.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnBack_visit.Name = "BtnBack_visit"
        Me.BtnBack_visit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBack_visit.Size = New System.Drawing.Size(60, 46)
        Me.BtnBack_visit.TabIndex = 9
        Me.BtnBack_visit.TabStop = False
        Me.BtnBack_visit.Tag = ""
        Me.BtnBack_visit.ToolTip = "رجـوع (ESC)"
        '
        'Group_2
        '
        Me.Group_2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_2.Controls.Add(Me.GridControl2)
        Me.Group_2.Controls.Add(Me.SidePanel1)
        Me.Group_2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_2.Location = New System.Drawing.Point(0, 66)
        Me.Group_2.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.Group_2.Name = "Group_2"
        Me.Group_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Group_2.ShowCaption = False
        Me.Group_2.Size = New System.Drawing.Size(860, 408)
        Me.Group_2.TabIndex = 2
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl2.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl2.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl2.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.GridControl2.Location = New System.Drawing.Point(354, 0)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.G_TxtEdit_nam, Me.G_TxtEdit_cost_nam})
        Me.GridControl2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GridControl2.Size = New System.Drawing.Size(506, 408)
        Me.GridControl2.TabIndex = 1
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Appearance.Row.Options.UseTextOptions = True
        Me.GridView2.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_IDNumber, Me.G_I, Me.colEiadaTypeNo, Me.colEiadaTypeName, Me.colEiadaNo, Me.colEiadaName, Me.colDocNo, Me.colItemID, Me.colItemName, Me.colLabNormalValue, Me.colLabMahlolNo, Me.colLabMahlolName, Me.colLabResult, Me.colItemAltasnef})
        Me.GridView2.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 225, 245)
        Me.GridView2.DetailHeight = 267
        Me.GridView2.FixedLineWidth = 1
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView2.OptionsLayout.Columns.RemoveOldColumns = False
        Me.GridView2.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'G_IDNumber
        '
        Me.G_IDNumber.Caption = "IDNumber"
        Me.G_IDNumber.FieldName = "IDNumber"
        Me.G_IDNumber.Name = "G_IDNumber"
        Me.G_IDNumber.OptionsColumn.AllowShowHide = False
        '
        'G_I
        '
        Me.G_I.AppearanceCell.Options.UseTextOptions = True
        Me.G_I.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_I.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_I.AppearanceHeader.Options.UseTextOptions = True
        Me.G_I.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_I.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_I.Caption = "ت.م"
        Me.G_I.FieldName = "i"
        Me.G_I.MinWidth = 16
        Me.G_I.Name = "G_I"
        Me.G_I.OptionsColumn.AllowEdit = False
        Me.G_I.OptionsColumn.AllowFocus = False
        Me.G_I.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_I.OptionsColumn.AllowMove = False
        Me.G_I.OptionsColumn.AllowShowHide = False
        Me.G_I.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_I.OptionsColumn.ReadOnly = True
        Me.G_I.Visible = True
        Me.G_I.VisibleIndex = 0
        Me.G_I.Width = 42
        '
        'colEiadaTypeNo
        '
        Me.colEiadaTypeNo.Caption = "colEiadaTypeNo"
        Me.colEiadaTypeNo.FieldName = "EiadaTypeNo"
        Me.colEiadaTypeNo.MinWidth = 17
        Me.colEiadaTypeNo.Name = "colEiadaTypeNo"
        Me.colEiadaTypeNo.OptionsColumn.AllowEdit = False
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
        Me.colEiadaTypeName.OptionsColumn.AllowEdit = False
        Me.colEiadaTypeName.OptionsColumn.AllowFocus = False
        Me.colEiadaTypeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaTypeName.OptionsColumn.AllowMove = False
        Me.colEiadaTypeName.OptionsColumn.AllowShowHide = False
        Me.colEiadaTypeName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaTypeName.OptionsColumn.ReadOnly = True
        Me.colEiadaTypeName.Width = 61
        '
        'colEiadaNo
        '
        Me.colEiadaNo.Caption = "EiadaNo"
        Me.colEiadaNo.FieldName = "EiadaNo"
        Me.colEiadaNo.MinWidth = 17
        Me.colEiadaNo.Name = "colEiadaNo"
        Me.colEiadaNo.OptionsColumn.AllowEdit = False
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
        Me.colEiadaName.Caption = "اسـم الـقـسـم"
        Me.colEiadaName.FieldName = "EiadaName"
        Me.colEiadaName.MinWidth = 17
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowEdit = False
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaName.OptionsColumn.AllowMove = False
        Me.colEiadaName.OptionsColumn.AllowShowHide = False
        Me.colEiadaName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        Me.colEiadaName.Width = 67
        '
        'colDocNo
        '
        Me.colDocNo.Caption = "DocNo"
        Me.colDocNo.FieldName = "DocNo"
        Me.colDocNo.MinWidth = 17
        Me.colDocNo.Name = "colDocNo"
        Me.colDocNo.OptionsColumn.AllowEdit = False
        Me.colDocNo.OptionsColumn.AllowFocus = False
        Me.colDocNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocNo.OptionsColumn.AllowMove = False
        Me.colDocNo.OptionsColumn.AllowShowHide = False
        Me.colDocNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocNo.OptionsColumn.ReadOnly = True
        Me.colDocNo.Width = 64
        '
        'colItemID
        '
        Me.colItemID.Caption = "colItemID"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.MinWidth = 17
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowEdit = False
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.AllowMove = False
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.Width = 64
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسم التحليل"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 17
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowEdit = False
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.AllowMove = False
        Me.colItemName.OptionsColumn.AllowShowHide = False
        Me.colItemName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 1
        Me.colItemName.Width = 111
        '
        'colLabNormalValue
        '
        Me.colLabNormalValue.AppearanceCell.Options.UseTextOptions = True
        Me.colLabNormalValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLabNormalValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLabNormalValue.AppearanceHeader.Options.UseTextOptions = True
        Me.colLabNormalValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLabNormalValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLabNormalValue.Caption = "القيمة الطبيعية"
        Me.colLabNormalValue.FieldName = "LabNormalValue"
        Me.colLabNormalValue.MinWidth = 17
        Me.colLabNormalValue.Name = "colLabNormalValue"
        Me.colLabNormalValue.OptionsColumn.AllowEdit = False
        Me.colLabNormalValue.OptionsColumn.AllowFocus = False
        Me.colLabNormalValue.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabNormalValue.OptionsColumn.AllowMove = False
        Me.colLabNormalValue.OptionsColumn.AllowShowHide = False
        Me.colLabNormalValue.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabNormalValue.OptionsColumn.ReadOnly = True
        Me.colLabNormalValue.Visible = True
        Me.colLabNormalValue.VisibleIndex = 5
        Me.colLabNormalValue.Width = 110
        '
        'colLabMahlolNo
        '
        Me.colLabMahlolNo.Caption = "LabMahlolNo"
        Me.colLabMahlolNo.FieldName = "LabMahlolNo"
        Me.colLabMahlolNo.Name = "colLabMahlolNo"
        Me.colLabMahlolNo.OptionsColumn.AllowEdit = False
        Me.colLabMahlolNo.OptionsColumn.AllowFocus = False
        Me.colLabMahlolNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabMahlolNo.OptionsColumn.AllowMove = False
        Me.colLabMahlolNo.OptionsColumn.AllowShowHide = False
        Me.colLabMahlolNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabMahlolNo.OptionsColumn.ReadOnly = True
        '
        'colLabMahlolName
        '
        Me.colLabMahlolName.AppearanceCell.Options.UseTextOptions = True
        Me.colLabMahlolName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLabMahlolName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLabMahlolName.AppearanceHeader.Options.UseTextOptions = True
        Me.colLabMahlolName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLabMahlolName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLabMahlolName.Caption = "اسم المحلول"
        Me.colLabMahlolName.FieldName = "LabMahlolName"
        Me.colLabMahlolName.Name = "colLabMahlolName"
        Me.colLabMahlolName.OptionsColumn.AllowEdit = False
        Me.colLabMahlolName.OptionsColumn.AllowFocus = False
        Me.colLabMahlolName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabMahlolName.OptionsColumn.AllowMove = False
        Me.colLabMahlolName.OptionsColumn.AllowShowHide = False
        Me.colLabMahlolName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabMahlolName.OptionsColumn.ReadOnly = True
        Me.colLabMahlolName.Visible = True
        Me.colLabMahlolName.VisibleIndex = 2
        Me.colLabMahlolName.Width = 116
        '
        'colLabResult
        '
        Me.colLabResult.AppearanceCell.Options.UseTextOptions = True
        Me.colLabResult.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLabResult.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLabResult.AppearanceHeader.Options.UseTextOptions = True
        Me.colLabResult.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLabResult.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLabResult.Caption = "النتيجة"
        Me.colLabResult.FieldName = "LabResult"
        Me.colLabResult.Name = "colLabResult"
        Me.colLabResult.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabResult.OptionsColumn.AllowMove = False
        Me.colLabResult.OptionsColumn.AllowShowHide = False
        Me.colLabResult.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLabResult.Visible = True
        Me.colLabResult.VisibleIndex = 3
        Me.colLabResult.Width = 83
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.Caption = "الوحدة"
        Me.colItemAltasnef.FieldName = "ItemAltasnef"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        Me.colItemAltasnef.OptionsColumn.AllowEdit = False
        Me.colItemAltasnef.OptionsColumn.AllowFocus = False
        Me.colItemAltasnef.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAltasnef.OptionsColumn.AllowMove = False
        Me.colItemAltasnef.OptionsColumn.AllowShowHide = False
        Me.colItemAltasnef.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemAltasnef.OptionsColumn.ReadOnly = True
        Me.colItemAltasnef.Visible = True
        Me.colItemAltasnef.VisibleIndex = 4
        Me.colItemAltasnef.Width = 51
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
        'SidePanel1
        '
        Me.SidePanel1.Controls.Add(Me.GroupControl2)
        Me.SidePanel1.Controls.Add(Me.GridControl1)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanel1.Location = New System.Drawing.Point(0, 0)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(354, 408)
        Me.SidePanel1.TabIndex = 2
        Me.SidePanel1.Text = "SidePanel1"
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.btn_search_waiting_lab)
        Me.GroupControl2.Controls.Add(Me.ch_show_wait_list)
        Me.GroupControl2.Controls.Add(Me.ch_show_lab_don_list)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(353, 37)
        Me.GroupControl2.TabIndex = 70
        '
        'ch_show_wait_list
        '
        Me.ch_show_wait_list.Location = New System.Drawing.Point(188, 9)
        Me.ch_show_wait_list.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.ch_show_wait_list.Name = "ch_show_wait_list"
        Me.ch_show_wait_list.Properties.AutoWidth = True
        Me.ch_show_wait_list.Properties.OffText = "التحاليل المعلقة"
        Me.ch_show_wait_list.Properties.OnText = "التحاليل المعلقة"
        Me.ch_show_wait_list.Size = New System.Drawing.Size(130, 19)
        Me.ch_show_wait_list.TabIndex = 9
        '
        'ch_show_lab_don_list
        '
        Me.ch_show_lab_don_list.Location = New System.Drawing.Point(50, 9)
        Me.ch_show_lab_don_list.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.ch_show_lab_don_list.Name = "ch_show_lab_don_list"
        Me.ch_show_lab_don_list.Properties.AutoWidth = True
        Me.ch_show_lab_don_list.Properties.OffText = "التحاليل المدخلة"
        Me.ch_show_lab_don_list.Properties.OnText = "التحاليل المدخلة"
        Me.ch_show_lab_don_list.Size = New System.Drawing.Size(130, 19)
        Me.ch_show_lab_don_list.TabIndex = 8
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(353, 408)
        Me.GridControl1.TabIndex = 69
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSickNo, Me.colFatoraID, Me.colSickName, Me.G_HajezNo, Me.colSaveDate, Me.G_visit_don})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 200, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'colSickNo
        '
        Me.colSickNo.AppearanceCell.Options.UseTextOptions = True
        Me.colSickNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickNo.Caption = "رقم الـمـريض"
        Me.colSickNo.FieldName = "SickNo"
        Me.colSickNo.MinWidth = 16
        Me.colSickNo.Name = "colSickNo"
        Me.colSickNo.OptionsColumn.AllowEdit = False
        Me.colSickNo.OptionsColumn.AllowFocus = False
        Me.colSickNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSickNo.Width = 68
        '
        'colFatoraID
        '
        Me.colFatoraID.Caption = "FatoraID"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.MinWidth = 17
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowShowHide = False
        Me.colFatoraID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraID.Width = 64
        '
        'colSickName
        '
        Me.colSickName.AppearanceCell.Options.UseTextOptions = True
        Me.colSickName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickName.Caption = "اسـم الـمـريض"
        Me.colSickName.FieldName = "SickName"
        Me.colSickName.MinWidth = 16
        Me.colSickName.Name = "colSickName"
        Me.colSickName.OptionsColumn.AllowEdit = False
        Me.colSickName.OptionsColumn.AllowFocus = False
        Me.colSickName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSickName.Visible = True
        Me.colSickName.VisibleIndex = 1
        Me.colSickName.Width = 194
        '
        'G_HajezNo
        '
        Me.G_HajezNo.AppearanceCell.Options.UseTextOptions = True
        Me.G_HajezNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_HajezNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_HajezNo.AppearanceHeader.Options.UseTextOptions = True
        Me.G_HajezNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_HajezNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_HajezNo.Caption = "رقـم الـحجز"
        Me.G_HajezNo.FieldName = "HajezNo"
        Me.G_HajezNo.MinWidth = 17
        Me.G_HajezNo.Name = "G_HajezNo"
        Me.G_HajezNo.OptionsColumn.AllowFocus = False
        Me.G_HajezNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_HajezNo.OptionsColumn.ReadOnly = True
        Me.G_HajezNo.Width = 64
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
        Me.colSaveDate.OptionsColumn.AllowFocus = False
        Me.colSaveDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSaveDate.OptionsColumn.ReadOnly = True
        Me.colSaveDate.Visible = True
        Me.colSaveDate.VisibleIndex = 0
        Me.colSaveDate.Width = 70
        '
        'G_visit_don
        '
        Me.G_visit_don.Caption = "VisitDon"
        Me.G_visit_don.FieldName = "VisitDon"
        Me.G_visit_don.MinWidth = 17
        Me.G_visit_don.Name = "G_visit_don"
        Me.G_visit_don.OptionsColumn.AllowShowHide = False
        Me.G_visit_don.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_visit_don.Width = 64
        '
        'GetSickTimer
        '
        Me.GetSickTimer.Enabled = True
        Me.GetSickTimer.Interval = 30000
        '
        'FrmLabResult
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(860, 524)
        Me.Controls.Add(Me.Group_2)
        Me.Controls.Add(Me.PanelControl2)
        Me.Controls.Add(Me.SideTop)
        Me.ServiceResultHeader = New DevExpress.XtraEditors.LabelControl()
        Me.ServiceResultHeader.Name = "ServiceResultHeader"
        Me.ServiceResultHeader.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ServiceResultHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ServiceResultHeader.Height = 60
        Me.ServiceResultHeader.Padding = New System.Windows.Forms.Padding(8)
        Me.ServiceResultHeader.Appearance.Options.UseTextOptions = True
        Me.ServiceResultHeader.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceResultHeader.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ServiceResultHeader.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ServiceResultHeader.Text = ""
        Me.ServiceResultHeader.Visible = False
        Me.Controls.Add(Me.ServiceResultHeader)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.Name = "FrmLabResult"
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "إدخال النتيجة"
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideTop.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VisitFatra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        CType(Me.GrpopFeild, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpopFeild.ResumeLayout(False)
        Me.GrpopFeild.PerformLayout()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_2.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.G_TxtEdit_nam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.G_TxtEdit_cost_nam, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.ch_show_wait_list.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ch_show_lab_don_list.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
