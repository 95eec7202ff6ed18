<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCompanyCard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCompanyCard))
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.Group_Tree = New DevExpress.XtraEditors.GroupControl()
        Me.ch_private = New DevExpress.XtraEditors.CheckEdit()
        Me.ch_company = New DevExpress.XtraEditors.CheckEdit()
        Me.lbl_price_exam = New DevExpress.XtraEditors.LabelControl()
        Me.PriceExamNo = New DevExpress.XtraEditors.TextEdit()
        Me.PriceExamName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.nat_id = New DevExpress.XtraEditors.TextEdit()
        Me.SickNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.emp_id = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.lbl_line = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.card_type = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lbl_max_dean = New DevExpress.XtraEditors.LabelControl()
        Me.sick_com_id = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.max_melsavel = New DevExpress.XtraEditors.TextEdit()
        Me.SickName = New DevExpress.XtraEditors.TextEdit()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl50 = New DevExpress.XtraEditors.LabelControl()
        Me.ComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComNo = New DevExpress.XtraEditors.TextEdit()
        Me.com_tamen_name = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SideRight.SuspendLayout()
        CType(Me.Group_Tree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_Tree.SuspendLayout()
        CType(Me.ch_private.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ch_company.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceExamNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceExamName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nat_id.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.emp_id.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.card_type.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sick_com_id.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.max_melsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Controls.Add(Me.Group_Tree)
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideRight.Location = New System.Drawing.Point(0, 0)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(605, 273)
        Me.SideRight.TabIndex = 12
        '
        'Group_Tree
        '
        Me.Group_Tree.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_Tree.Controls.Add(Me.ch_private)
        Me.Group_Tree.Controls.Add(Me.ch_company)
        Me.Group_Tree.Controls.Add(Me.com_tamen_name)
        Me.Group_Tree.Controls.Add(Me.ComNo)
        Me.Group_Tree.Controls.Add(Me.ComName)
        Me.Group_Tree.Controls.Add(Me.lbl_price_exam)
        Me.Group_Tree.Controls.Add(Me.PriceExamNo)
        Me.Group_Tree.Controls.Add(Me.PriceExamName)
        Me.Group_Tree.Controls.Add(Me.LabelControl2)
        Me.Group_Tree.Controls.Add(Me.LabelControl9)
        Me.Group_Tree.Controls.Add(Me.nat_id)
        Me.Group_Tree.Controls.Add(Me.SickNo)
        Me.Group_Tree.Controls.Add(Me.LabelControl7)
        Me.Group_Tree.Controls.Add(Me.LabelControl6)
        Me.Group_Tree.Controls.Add(Me.emp_id)
        Me.Group_Tree.Controls.Add(Me.LabelControl3)
        Me.Group_Tree.Controls.Add(Me.lbl_line)
        Me.Group_Tree.Controls.Add(Me.LabelControl5)
        Me.Group_Tree.Controls.Add(Me.LabelControl50)
        Me.Group_Tree.Controls.Add(Me.LabelControl21)
        Me.Group_Tree.Controls.Add(Me.card_type)
        Me.Group_Tree.Controls.Add(Me.lbl_max_dean)
        Me.Group_Tree.Controls.Add(Me.sick_com_id)
        Me.Group_Tree.Controls.Add(Me.LabelControl22)
        Me.Group_Tree.Controls.Add(Me.max_melsavel)
        Me.Group_Tree.Controls.Add(Me.SickName)
        Me.Group_Tree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_Tree.Location = New System.Drawing.Point(0, 0)
        Me.Group_Tree.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_Tree.Name = "Group_Tree"
        Me.Group_Tree.Size = New System.Drawing.Size(605, 273)
        Me.Group_Tree.TabIndex = 3
        '
        'ch_private
        '
        Me.ch_private.Location = New System.Drawing.Point(207, 238)
        Me.ch_private.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_private.Name = "ChPrivate"
        Me.ch_private.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ch_private.Properties.Appearance.Options.UseFont = True
        Me.ch_private.Properties.AutoWidth = True
        Me.ch_private.Properties.Caption = "خـــــاص"
        Me.ch_private.Size = New System.Drawing.Size(55, 18)
        Me.ch_private.TabIndex = 60
        Me.ch_private.Tag = "CLEAR"
        Me.ch_private.Visible = False
        '
        'ch_company
        '
        Me.ch_company.Location = New System.Drawing.Point(142, 238)
        Me.ch_company.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ch_company.Name = "ChCompany"
        Me.ch_company.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ch_company.Properties.Appearance.Options.UseFont = True
        Me.ch_company.Properties.AutoWidth = True
        Me.ch_company.Properties.Caption = "شــركـــة"
        Me.ch_company.Size = New System.Drawing.Size(56, 18)
        Me.ch_company.TabIndex = 61
        Me.ch_company.Tag = "CLEAR"
        Me.ch_company.Visible = False
        '
        'lbl_price_exam
        '
        Me.lbl_price_exam.Location = New System.Drawing.Point(511, 240)
        Me.lbl_price_exam.Name = "lbl_price_exam"
        Me.lbl_price_exam.Size = New System.Drawing.Size(85, 13)
        Me.lbl_price_exam.TabIndex = 53
        Me.lbl_price_exam.Text = "القـائـمة الـسعرية :"
        '
        'PriceExamNo
        '
        Me.PriceExamNo.EnterMoveNextControl = True
        Me.PriceExamNo.Location = New System.Drawing.Point(459, 236)
        Me.PriceExamNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceExamNo.Name = "PriceExamNo"
        Me.PriceExamNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceExamNo.Properties.Appearance.Options.UseFont = True
        Me.PriceExamNo.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceExamNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceExamNo.Properties.ReadOnly = True
        Me.PriceExamNo.Size = New System.Drawing.Size(46, 20)
        Me.PriceExamNo.TabIndex = 54
        Me.PriceExamNo.TabStop = False
        Me.PriceExamNo.Tag = ""
        Me.PriceExamNo.Visible = False
        '
        'PriceExamName
        '
        Me.PriceExamName.EnterMoveNextControl = True
        Me.PriceExamName.Location = New System.Drawing.Point(358, 236)
        Me.PriceExamName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceExamName.Name = "PriceExamName"
        Me.PriceExamName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceExamName.Properties.Appearance.Options.UseFont = True
        Me.PriceExamName.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceExamName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceExamName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PriceExamName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceExamName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceExamName.Properties.ImmediatePopup = True
        Me.PriceExamName.Properties.MaxLength = 50
        Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PriceExamName.Size = New System.Drawing.Size(147, 20)
        Me.PriceExamName.TabIndex = 55
        Me.PriceExamName.Tag = ""
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(344, 40)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "اسـم الـحـالة :"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(344, 113)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(77, 13)
        Me.LabelControl9.TabIndex = 51
        Me.LabelControl9.Text = "الـرقـم الـوطـنـي :"
        '
        'nat_id
        '
        Me.nat_id.EnterMoveNextControl = True
        Me.nat_id.Location = New System.Drawing.Point(229, 109)
        Me.nat_id.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.nat_id.Name = "NatID"
        Me.nat_id.Properties.Appearance.Options.UseTextOptions = True
        Me.nat_id.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.nat_id.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.nat_id.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.nat_id.Properties.MaxLength = 12
        Me.nat_id.Size = New System.Drawing.Size(109, 20)
        Me.nat_id.TabIndex = 52
        Me.nat_id.Tag = ""
        '
        'SickNo
        '
        Me.SickNo.EnterMoveNextControl = True
        Me.SickNo.Location = New System.Drawing.Point(427, 36)
        Me.SickNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickNo.Name = "SickNo"
        Me.SickNo.Properties.Appearance.Options.UseTextOptions = True
        Me.SickNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.Size = New System.Drawing.Size(78, 20)
        Me.SickNo.TabIndex = 40
        Me.SickNo.TabStop = False
        Me.SickNo.Tag = "CLEAR"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(510, 40)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl7.TabIndex = 39
        Me.LabelControl7.Text = "رقـم الحـالة :"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(138, 76)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(85, 13)
        Me.LabelControl6.TabIndex = 37
        Me.LabelControl6.Text = "الـرقـم الـوظـيـفـي :"
        '
        'emp_id
        '
        Me.emp_id.EnterMoveNextControl = True
        Me.emp_id.Location = New System.Drawing.Point(18, 72)
        Me.emp_id.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.emp_id.Name = "EmpID"
        Me.emp_id.Properties.Appearance.Options.UseTextOptions = True
        Me.emp_id.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.emp_id.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.emp_id.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.emp_id.Size = New System.Drawing.Size(114, 20)
        Me.emp_id.TabIndex = 38
        Me.emp_id.Tag = ""
        '
        'LabelControl3
        '
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelControl3.LineVisible = True
        Me.LabelControl3.Location = New System.Drawing.Point(11, 158)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(562, 20)
        Me.LabelControl3.TabIndex = 17
        Me.LabelControl3.Text = "بـيـانـات شـركـة التـأمـيـن "
        '
        'lbl_line
        '
        Me.lbl_line.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lbl_line.LineVisible = True
        Me.lbl_line.Location = New System.Drawing.Point(11, 12)
        Me.lbl_line.Name = "lbl_line"
        Me.lbl_line.Size = New System.Drawing.Size(562, 20)
        Me.lbl_line.TabIndex = 16
        Me.lbl_line.Text = "مـلـف الـحالة"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(510, 76)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 11
        Me.LabelControl5.Text = "صلة القرابة :"
        '
        'card_type
        '
        Me.card_type.EditValue = ""
        Me.card_type.Location = New System.Drawing.Point(427, 72)
        Me.card_type.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.card_type.Name = "CardType"
        Me.card_type.Properties.Appearance.Options.UseFont = True
        Me.card_type.Properties.Appearance.Options.UseTextOptions = True
        Me.card_type.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.card_type.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.card_type.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.card_type.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.card_type.Properties.Items.AddRange(New Object() {"الموظف", "الأب", "الأم", "زوجة", "ابن", "ابنة"})
        Me.card_type.Properties.MaxLength = 10
        Me.card_type.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.card_type.Size = New System.Drawing.Size(78, 20)
        Me.card_type.TabIndex = 9
        Me.card_type.Tag = ""
        '
        'lbl_max_dean
        '
        Me.lbl_max_dean.Location = New System.Drawing.Point(510, 113)
        Me.lbl_max_dean.Name = "lbl_max_dean"
        Me.lbl_max_dean.Size = New System.Drawing.Size(61, 13)
        Me.lbl_max_dean.TabIndex = 2
        Me.lbl_max_dean.Text = "الحد الأقصى :"
        '
        'sick_com_id
        '
        Me.sick_com_id.EnterMoveNextControl = True
        Me.sick_com_id.Location = New System.Drawing.Point(229, 72)
        Me.sick_com_id.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.sick_com_id.Name = "SickComID"
        Me.sick_com_id.Properties.Appearance.Options.UseTextOptions = True
        Me.sick_com_id.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.sick_com_id.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.sick_com_id.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.sick_com_id.Size = New System.Drawing.Size(109, 20)
        Me.sick_com_id.TabIndex = 6
        Me.sick_com_id.Tag = ""
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(344, 76)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl22.TabIndex = 5
        Me.LabelControl22.Text = "رقـم الـبطاقة :"
        '
        'max_melsavel
        '
        Me.max_melsavel.EnterMoveNextControl = True
        Me.max_melsavel.Location = New System.Drawing.Point(427, 109)
        Me.max_melsavel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.max_melsavel.Name = "MaxMelsavel"
        Me.max_melsavel.Properties.Appearance.Options.UseTextOptions = True
        Me.max_melsavel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.max_melsavel.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.max_melsavel.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.max_melsavel.Size = New System.Drawing.Size(78, 20)
        Me.max_melsavel.TabIndex = 3
        Me.max_melsavel.Tag = ""
        '
        'SickName
        '
        Me.SickName.EnterMoveNextControl = True
        Me.SickName.Location = New System.Drawing.Point(18, 36)
        Me.SickName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickName.Name = "SickName"
        Me.SickName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SickName.Properties.Appearance.Options.UseFont = True
        Me.SickName.Properties.Appearance.Options.UseTextOptions = True
        Me.SickName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.Properties.ReadOnly = True
        Me.SickName.Size = New System.Drawing.Size(320, 20)
        Me.SickName.TabIndex = 5
        Me.SickName.Tag = "CLEAR"
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 273)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(605, 54)
        Me.SideBottom.TabIndex = 11
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(605, 54)
        Me.PanelControl1.TabIndex = 9
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(423, 2)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(60, 50)
        Me.BtnNew.TabIndex = 23
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جـديـد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(483, 2)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(60, 50)
        Me.BtnDelete.TabIndex = 26
        Me.BtnDelete.ToolTip = "حـذف (F12)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(543, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 21
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(602, 0)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 273)
        Me.SideLeft.TabIndex = 13
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(268, 199)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(84, 13)
        Me.LabelControl21.TabIndex = 13
        Me.LabelControl21.Text = "الـشـركـة الـمؤمنة :"
        '
        'LabelControl50
        '
        Me.LabelControl50.Location = New System.Drawing.Point(511, 199)
        Me.LabelControl50.Name = "LabelControl50"
        Me.LabelControl50.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl50.TabIndex = 11
        Me.LabelControl50.Text = "شـركـة التأمـيـن :"
        '
        'ComName
        '
        Me.ComName.EnterMoveNextControl = True
        Me.ComName.Location = New System.Drawing.Point(18, 195)
        Me.ComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComName.Name = "ComName"
        Me.ComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComName.Size = New System.Drawing.Size(244, 20)
        Me.ComName.TabIndex = 59
        Me.ComName.Tag = ""
        '
        'ComNo
        '
        Me.ComNo.EnterMoveNextControl = True
        Me.ComNo.Location = New System.Drawing.Point(216, 195)
        Me.ComNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComNo.Name = "ComNo"
        Me.ComNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ComNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComNo.Properties.ReadOnly = True
        Me.ComNo.Size = New System.Drawing.Size(46, 20)
        Me.ComNo.TabIndex = 58
        Me.ComNo.TabStop = False
        Me.ComNo.Tag = ""
        Me.ComNo.Visible = False
        '
        'com_tamen_name
        '
        Me.com_tamen_name.EnterMoveNextControl = True
        Me.com_tamen_name.Location = New System.Drawing.Point(358, 195)
        Me.com_tamen_name.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.com_tamen_name.Name = "ComTamenName"
        Me.com_tamen_name.Properties.Appearance.Options.UseTextOptions = True
        Me.com_tamen_name.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.com_tamen_name.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.com_tamen_name.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.com_tamen_name.Properties.DisplayFormat.FormatString = "d"
        Me.com_tamen_name.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.EditFormat.FormatString = "d"
        Me.com_tamen_name.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.com_tamen_name.Size = New System.Drawing.Size(147, 20)
        Me.com_tamen_name.TabIndex = 57
        Me.com_tamen_name.Tag = ""
        '
        'FrmCompanyCard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(605, 327)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1290, 793)
        Me.Name = "FrmCompanyCard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "بـطـاقـة تـأمـيـن"
        Me.SideRight.ResumeLayout(False)
        CType(Me.Group_Tree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_Tree.ResumeLayout(False)
        Me.Group_Tree.PerformLayout()
        CType(Me.ch_private.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ch_company.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceExamNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceExamName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nat_id.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.emp_id.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.card_type.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sick_com_id.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.max_melsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Group_Tree As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lbl_max_dean As DevExpress.XtraEditors.LabelControl
    Friend WithEvents max_melsavel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SaveDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents card_type As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl23 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents com_nisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents sick_com_id As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lbl_line As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents sick_image As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents emp_id As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SickNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents birth_date As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents nat_id As DevExpress.XtraEditors.TextEdit
    Friend WithEvents sick_place As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl29 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents mobile As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lbl_price_exam As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriceExamNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PriceExamName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ch_private As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ch_company As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents com_tamen_name As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl50 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
End Class
