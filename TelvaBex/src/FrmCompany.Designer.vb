<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCompany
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCompany))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_com_tamen_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_com_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_com_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_mandob_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_mandob_mobile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.com_tamen_name = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.mandob_name = New DevExpress.XtraEditors.TextEdit()
        Me.mandob_mobile = New DevExpress.XtraEditors.TextEdit()
        Me.mobile = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ComNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideRight.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mandob_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mandob_mobile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mobile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(334, 0)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(453, 433)
        Me.SideFill.TabIndex = 14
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
        Me.GridControl1.Size = New System.Drawing.Size(453, 433)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_com_tamen_name, Me.G_com_no, Me.G_com_name, Me.G_mandob_name, Me.G_mandob_mobile})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'G_com_tamen_name
        '
        Me.G_com_tamen_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_com_tamen_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_tamen_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_tamen_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_com_tamen_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_tamen_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_tamen_name.Caption = "اسـم شركة التأمين"
        Me.G_com_tamen_name.FieldName = "ComTamenName"
        Me.G_com_tamen_name.MinWidth = 17
        Me.G_com_tamen_name.Name = "G_com_tamen_name"
        Me.G_com_tamen_name.OptionsColumn.AllowEdit = False
        Me.G_com_tamen_name.OptionsColumn.AllowFocus = False
        Me.G_com_tamen_name.Visible = True
        Me.G_com_tamen_name.VisibleIndex = 0
        Me.G_com_tamen_name.Width = 91
        '
        'G_com_no
        '
        Me.G_com_no.AppearanceCell.Options.UseTextOptions = True
        Me.G_com_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_no.AppearanceHeader.Options.UseTextOptions = True
        Me.G_com_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_no.Caption = "رقـم الشركة المؤمنة"
        Me.G_com_no.FieldName = "ComNo"
        Me.G_com_no.MinWidth = 16
        Me.G_com_no.Name = "G_com_no"
        Me.G_com_no.OptionsColumn.AllowEdit = False
        Me.G_com_no.OptionsColumn.AllowFocus = False
        Me.G_com_no.Width = 104
        '
        'G_com_name
        '
        Me.G_com_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_com_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_com_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_com_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_com_name.Caption = "اسـم الشركة المؤمنة"
        Me.G_com_name.FieldName = "ComName"
        Me.G_com_name.MinWidth = 16
        Me.G_com_name.Name = "G_com_name"
        Me.G_com_name.OptionsColumn.AllowEdit = False
        Me.G_com_name.OptionsColumn.AllowFocus = False
        Me.G_com_name.OptionsColumn.ReadOnly = True
        Me.G_com_name.Visible = True
        Me.G_com_name.VisibleIndex = 1
        Me.G_com_name.Width = 141
        '
        'G_mandob_name
        '
        Me.G_mandob_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_mandob_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_mandob_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_mandob_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_mandob_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_mandob_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_mandob_name.Caption = "اسـم الـمـنـدوب"
        Me.G_mandob_name.FieldName = "MandobName"
        Me.G_mandob_name.MinWidth = 17
        Me.G_mandob_name.Name = "G_mandob_name"
        Me.G_mandob_name.OptionsColumn.AllowFocus = False
        Me.G_mandob_name.OptionsColumn.ReadOnly = True
        Me.G_mandob_name.Visible = True
        Me.G_mandob_name.VisibleIndex = 2
        Me.G_mandob_name.Width = 82
        '
        'G_mandob_mobile
        '
        Me.G_mandob_mobile.AppearanceCell.Options.UseTextOptions = True
        Me.G_mandob_mobile.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_mandob_mobile.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_mandob_mobile.AppearanceHeader.Options.UseTextOptions = True
        Me.G_mandob_mobile.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_mandob_mobile.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_mandob_mobile.Caption = "هـاتف المندوب"
        Me.G_mandob_mobile.FieldName = "MandobMobile"
        Me.G_mandob_mobile.MinWidth = 17
        Me.G_mandob_mobile.Name = "G_mandob_mobile"
        Me.G_mandob_mobile.OptionsColumn.AllowFocus = False
        Me.G_mandob_mobile.OptionsColumn.ReadOnly = True
        Me.G_mandob_mobile.Visible = True
        Me.G_mandob_mobile.VisibleIndex = 3
        Me.G_mandob_mobile.Width = 81
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Controls.Add(Me.Group_1)
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 0)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(334, 433)
        Me.SideRight.TabIndex = 12
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.LabelControl9)
        Me.Group_1.Controls.Add(Me.com_tamen_name)
        Me.Group_1.Controls.Add(Me.TreeID)
        Me.Group_1.Controls.Add(Me.LabelControl8)
        Me.Group_1.Controls.Add(Me.mandob_name)
        Me.Group_1.Controls.Add(Me.mandob_mobile)
        Me.Group_1.Controls.Add(Me.mobile)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.LabelControl3)
        Me.Group_1.Controls.Add(Me.LabelControl4)
        Me.Group_1.Controls.Add(Me.LabelControl6)
        Me.Group_1.Controls.Add(Me.ComNo)
        Me.Group_1.Controls.Add(Me.LabelControl5)
        Me.Group_1.Controls.Add(Me.ComName)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(334, 433)
        Me.Group_1.TabIndex = 0
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(216, 73)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(96, 13)
        Me.LabelControl9.TabIndex = 4
        Me.LabelControl9.Text = "اسـم شـركـة التأمـيـن :"
        '
        'com_tamen_name
        '
        Me.com_tamen_name.EnterMoveNextControl = True
        Me.com_tamen_name.Location = New System.Drawing.Point(8, 69)
        Me.com_tamen_name.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.com_tamen_name.Name = "ComTamenName"
        Me.com_tamen_name.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.com_tamen_name.Properties.Appearance.Options.UseFont = True
        Me.com_tamen_name.Properties.Appearance.Options.UseTextOptions = True
        Me.com_tamen_name.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.com_tamen_name.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.com_tamen_name.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.ImmediatePopup = True
        Me.com_tamen_name.Properties.MaxLength = 50
        Me.com_tamen_name.Size = New System.Drawing.Size(203, 20)
        Me.com_tamen_name.TabIndex = 5
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(8, 27)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TreeID.Properties.Appearance.Options.UseFont = True
        Me.TreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(77, 20)
        Me.TreeID.TabIndex = 3
        Me.TreeID.TabStop = False
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(90, 31)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl8.TabIndex = 2
        Me.LabelControl8.Text = "رقـم الـدلـيـل :"
        '
        'mandob_name
        '
        Me.mandob_name.EnterMoveNextControl = True
        Me.mandob_name.Location = New System.Drawing.Point(8, 187)
        Me.mandob_name.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.mandob_name.Name = "MandobName"
        Me.mandob_name.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.mandob_name.Properties.Appearance.Options.UseFont = True
        Me.mandob_name.Properties.Appearance.Options.UseTextOptions = True
        Me.mandob_name.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.mandob_name.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mandob_name.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mandob_name.Size = New System.Drawing.Size(203, 20)
        Me.mandob_name.TabIndex = 11
        '
        'mandob_mobile
        '
        Me.mandob_mobile.EnterMoveNextControl = True
        Me.mandob_mobile.Location = New System.Drawing.Point(62, 228)
        Me.mandob_mobile.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.mandob_mobile.Name = "MandobMobile"
        Me.mandob_mobile.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.mandob_mobile.Properties.Appearance.Options.UseFont = True
        Me.mandob_mobile.Properties.Appearance.Options.UseTextOptions = True
        Me.mandob_mobile.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.mandob_mobile.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mandob_mobile.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mandob_mobile.Properties.MaxLength = 12
        Me.mandob_mobile.Size = New System.Drawing.Size(148, 20)
        Me.mandob_mobile.TabIndex = 13
        '
        'mobile
        '
        Me.mobile.EnterMoveNextControl = True
        Me.mobile.Location = New System.Drawing.Point(62, 148)
        Me.mobile.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.mobile.Name = "Mobile"
        Me.mobile.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.mobile.Properties.Appearance.Options.UseFont = True
        Me.mobile.Properties.Appearance.Options.UseTextOptions = True
        Me.mobile.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.mobile.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mobile.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mobile.Properties.MaxLength = 12
        Me.mobile.Size = New System.Drawing.Size(148, 20)
        Me.mobile.TabIndex = 9
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(216, 232)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(98, 13)
        Me.LabelControl1.TabIndex = 12
        Me.LabelControl1.Text = "رقـم هـاتـف المندوب :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(216, 152)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl3.TabIndex = 8
        Me.LabelControl3.Text = "رقـم الـهـاتـف :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(216, 191)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(74, 13)
        Me.LabelControl4.TabIndex = 10
        Me.LabelControl4.Text = "اسـم الـمـنـدوب :"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(216, 112)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(107, 13)
        Me.LabelControl6.TabIndex = 6
        Me.LabelControl6.Text = "اسـم الـشـركـة الـمؤمنة :"
        '
        'ComNo
        '
        Me.ComNo.EnterMoveNextControl = True
        Me.ComNo.Location = New System.Drawing.Point(157, 27)
        Me.ComNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComNo.Name = "ComNo"
        Me.ComNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ComNo.Properties.Appearance.Options.UseFont = True
        Me.ComNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ComNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComNo.Properties.ReadOnly = True
        Me.ComNo.Size = New System.Drawing.Size(54, 20)
        Me.ComNo.TabIndex = 1
        Me.ComNo.TabStop = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(216, 31)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(96, 13)
        Me.LabelControl5.TabIndex = 0
        Me.LabelControl5.Text = "رقـم الشركة المؤمنة :"
        '
        'ComName
        '
        Me.ComName.EnterMoveNextControl = True
        Me.ComName.Location = New System.Drawing.Point(8, 108)
        Me.ComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComName.Name = "ComName"
        Me.ComName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ComName.Properties.Appearance.Options.UseFont = True
        Me.ComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.ImmediatePopup = True
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Size = New System.Drawing.Size(203, 20)
        Me.ComName.TabIndex = 7
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 433)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(790, 54)
        Me.SideBottom.TabIndex = 11
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(790, 54)
        Me.PanelControl1.TabIndex = 10
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(548, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(60, 50)
        Me.BtnPrint.TabIndex = 12
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طـبـاعـة (F2)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(608, 2)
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
        Me.BtnDelete.Location = New System.Drawing.Point(668, 2)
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
        Me.BtnSave.Location = New System.Drawing.Point(728, 2)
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
        Me.SideLeft.Location = New System.Drawing.Point(787, 0)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 433)
        Me.SideLeft.TabIndex = 15
        '
        'FrmCompany
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 487)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideBottom)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmCompany"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "شـركـات الـتـأمـيـن"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideRight.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mandob_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mandob_mobile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mobile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_com_no As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_com_name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_mandob_name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_mandob_mobile As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents mandob_name As DevExpress.XtraEditors.TextEdit
    Friend WithEvents mandob_mobile As DevExpress.XtraEditors.TextEdit
    Friend WithEvents mobile As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents com_tamen_name As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents G_com_tamen_name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
End Class
