<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmNisba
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNisba))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_IDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_price_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_alnisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.Group_2 = New DevExpress.XtraEditors.GroupControl()
        Me.btn_nisba = New DevExpress.XtraEditors.SimpleButton()
        Me.PriceNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.PriceName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.exam_no = New DevExpress.XtraEditors.TextEdit()
        Me.IDNumber = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.alnisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.DocNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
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
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_2.SuspendLayout()
        CType(Me.PriceNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.exam_no.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alnisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = CType(0, Byte)
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(375, 0)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(488, 472)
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
        Me.GridControl1.Size = New System.Drawing.Size(488, 472)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_IDNumber, Me.colDocName, Me.colEiadaName, Me.colItemName, Me.G_price_name, Me.G_alnisba})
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
        'G_IDNumber
        '
        Me.G_IDNumber.AppearanceCell.Options.UseTextOptions = True
        Me.G_IDNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_IDNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_IDNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.G_IDNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_IDNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_IDNumber.Caption = "ر. الـتـسـعـيـرة"
        Me.G_IDNumber.FieldName = "IDNumber"
        Me.G_IDNumber.MinWidth = 17
        Me.G_IDNumber.Name = "G_IDNumber"
        Me.G_IDNumber.OptionsColumn.AllowFocus = False
        Me.G_IDNumber.OptionsColumn.ReadOnly = True
        Me.G_IDNumber.Visible = True
        Me.G_IDNumber.VisibleIndex = 0
        Me.G_IDNumber.Width = 79
        '
        'colDocName
        '
        Me.colDocName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.Caption = "اسـم الـطبـيـب / الـفـنـي"
        Me.colDocName.FieldName = "DocName"
        Me.colDocName.MinWidth = 16
        Me.colDocName.Name = "colDocName"
        Me.colDocName.OptionsColumn.AllowEdit = False
        Me.colDocName.OptionsColumn.AllowFocus = False
        Me.colDocName.OptionsColumn.ReadOnly = True
        Me.colDocName.Visible = True
        Me.colDocName.VisibleIndex = 2
        Me.colDocName.Width = 142
        '
        'colEiadaName
        '
        Me.colEiadaName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.Caption = "اسم القـسـم"
        Me.colEiadaName.FieldName = "EiadaName"
        Me.colEiadaName.MinWidth = 17
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 1
        Me.colEiadaName.Width = 92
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
        Me.colItemName.MinWidth = 17
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 3
        Me.colItemName.Width = 84
        '
        'G_price_name
        '
        Me.G_price_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_price_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_price_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_price_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_price_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_price_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_price_name.Caption = "الفئة السعرية"
        Me.G_price_name.FieldName = "PriceName"
        Me.G_price_name.MinWidth = 17
        Me.G_price_name.Name = "G_price_name"
        Me.G_price_name.OptionsColumn.AllowFocus = False
        Me.G_price_name.OptionsColumn.ReadOnly = True
        Me.G_price_name.Visible = True
        Me.G_price_name.VisibleIndex = 4
        Me.G_price_name.Width = 87
        '
        'G_alnisba
        '
        Me.G_alnisba.AppearanceCell.Options.UseTextOptions = True
        Me.G_alnisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alnisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alnisba.AppearanceHeader.Options.UseTextOptions = True
        Me.G_alnisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alnisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alnisba.Caption = "الـنسـبـة"
        Me.G_alnisba.FieldName = "Alnisba"
        Me.G_alnisba.MinWidth = 17
        Me.G_alnisba.Name = "G_alnisba"
        Me.G_alnisba.OptionsColumn.AllowFocus = False
        Me.G_alnisba.OptionsColumn.ReadOnly = True
        Me.G_alnisba.Visible = True
        Me.G_alnisba.VisibleIndex = 5
        Me.G_alnisba.Width = 68
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = CType(0, Byte)
        Me.SideRight.Controls.Add(Me.Group_1)
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 0)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(375, 472)
        Me.SideRight.TabIndex = 12
        Me.SideRight.TabStop = False
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Group_1.Controls.Add(Me.Group_2)
        Me.Group_1.Controls.Add(Me.EiadaTypeNo)
        Me.Group_1.Controls.Add(Me.LabelControl37)
        Me.Group_1.Controls.Add(Me.DocNo)
        Me.Group_1.Controls.Add(Me.EiadaTypeName)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.LabelControl6)
        Me.Group_1.Controls.Add(Me.EiadaNo)
        Me.Group_1.Controls.Add(Me.EiadaName)
        Me.Group_1.Controls.Add(Me.DocName)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(375, 472)
        Me.Group_1.TabIndex = 1
        Me.Group_1.Text = "بـيـانـات الـقـسـم"
        '
        'Group_2
        '
        Me.Group_2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Group_2.Controls.Add(Me.btn_nisba)
        Me.Group_2.Controls.Add(Me.PriceNo)
        Me.Group_2.Controls.Add(Me.LabelControl5)
        Me.Group_2.Controls.Add(Me.PriceName)
        Me.Group_2.Controls.Add(Me.exam_no)
        Me.Group_2.Controls.Add(Me.IDNumber)
        Me.Group_2.Controls.Add(Me.ItemName)
        Me.Group_2.Controls.Add(Me.LabelControl8)
        Me.Group_2.Controls.Add(Me.LabelControl4)
        Me.Group_2.Controls.Add(Me.alnisba)
        Me.Group_2.Controls.Add(Me.LabelControl3)
        Me.Group_2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Group_2.Location = New System.Drawing.Point(2, 137)
        Me.Group_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_2.Name = "Group_2"
        Me.Group_2.Size = New System.Drawing.Size(371, 333)
        Me.Group_2.TabIndex = 0
        Me.Group_2.TabStop = True
        Me.Group_2.Text = "تـسـعيرة الـعلاج"
        '
        'btn_nisba
        '
        Me.btn_nisba.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_nisba.ImageOptions.SvgImage = CType(resources.GetObject("btn_nisba.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_nisba.Location = New System.Drawing.Point(87, 125)
        Me.btn_nisba.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_nisba.Name = "btn_nisba"
        Me.btn_nisba.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_nisba.Size = New System.Drawing.Size(32, 32)
        Me.btn_nisba.TabIndex = 10
        Me.btn_nisba.TabStop = False
        '
        'PriceNo
        '
        Me.PriceNo.EnterMoveNextControl = True
        Me.PriceNo.Location = New System.Drawing.Point(203, 100)
        Me.PriceNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceNo.Name = "PriceNo"
        Me.PriceNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceNo.Properties.Appearance.Options.UseFont = True
        Me.PriceNo.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceNo.Properties.ReadOnly = True
        Me.PriceNo.Size = New System.Drawing.Size(46, 20)
        Me.PriceNo.TabIndex = 6
        Me.PriceNo.TabStop = False
        Me.PriceNo.Visible = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(254, 104)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(84, 13)
        Me.LabelControl5.TabIndex = 5
        Me.LabelControl5.Text = "الـفـئـة الـسـعـريـة :"
        '
        'PriceName
        '
        Me.PriceName.EnterMoveNextControl = True
        Me.PriceName.Location = New System.Drawing.Point(14, 100)
        Me.PriceName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceName.Name = "PriceName"
        Me.PriceName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceName.Properties.Appearance.Options.UseFont = True
        Me.PriceName.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Ellipsis])})
        Me.PriceName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceName.Properties.MaxLength = 50
        Me.PriceName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PriceName.Size = New System.Drawing.Size(235, 20)
        Me.PriceName.TabIndex = 7
        '
        'exam_no
        '
        Me.exam_no.EnterMoveNextControl = True
        Me.exam_no.Location = New System.Drawing.Point(203, 68)
        Me.exam_no.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.exam_no.Name = "ExamNo"
        Me.exam_no.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.exam_no.Properties.Appearance.Options.UseFont = True
        Me.exam_no.Properties.Appearance.Options.UseTextOptions = True
        Me.exam_no.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.exam_no.Properties.ReadOnly = True
        Me.exam_no.Size = New System.Drawing.Size(46, 20)
        Me.exam_no.TabIndex = 3
        Me.exam_no.TabStop = False
        Me.exam_no.Visible = False
        '
        'IDNumber
        '
        Me.IDNumber.EnterMoveNextControl = True
        Me.IDNumber.Location = New System.Drawing.Point(125, 35)
        Me.IDNumber.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.IDNumber.Name = "IDNumber"
        Me.IDNumber.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IDNumber.Properties.Appearance.Options.UseFont = True
        Me.IDNumber.Properties.Appearance.Options.UseTextOptions = True
        Me.IDNumber.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.IDNumber.Properties.ReadOnly = True
        Me.IDNumber.Size = New System.Drawing.Size(123, 20)
        Me.IDNumber.TabIndex = 1
        Me.IDNumber.TabStop = False
        '
        'ItemName
        '
        Me.ItemName.EnterMoveNextControl = True
        Me.ItemName.Location = New System.Drawing.Point(13, 68)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ItemName.Properties.Appearance.Options.UseFont = True
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Ellipsis])})
        Me.ItemName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemName.Properties.MaxLength = 50
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.Size = New System.Drawing.Size(236, 20)
        Me.ItemName.TabIndex = 4
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(254, 40)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(77, 13)
        Me.LabelControl8.TabIndex = 0
        Me.LabelControl8.Text = "رقـم الـتـسـعـيـرة :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(254, 135)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(44, 13)
        Me.LabelControl4.TabIndex = 8
        Me.LabelControl4.Text = "الـنـسـبـة :"
        '
        'alnisba
        '
        Me.alnisba.Location = New System.Drawing.Point(125, 131)
        Me.alnisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.alnisba.Name = "Alnisba"
        Me.alnisba.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.alnisba.Properties.Appearance.Options.UseFont = True
        Me.alnisba.Properties.Appearance.Options.UseTextOptions = True
        Me.alnisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.alnisba.Size = New System.Drawing.Size(123, 20)
        Me.alnisba.TabIndex = 9
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(254, 72)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl3.TabIndex = 2
        Me.LabelControl3.Text = "الـخـدمـة :"
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EditValue = ""
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(203, 32)
        Me.EiadaTypeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(47, 20)
        Me.EiadaTypeNo.TabIndex = 3
        Me.EiadaTypeNo.TabStop = False
        Me.EiadaTypeNo.Tag = ""
        Me.EiadaTypeNo.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(255, 36)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl37.TabIndex = 2
        Me.LabelControl37.Text = "نـوع الـقـسـم :"
        '
        'DocNo
        '
        Me.DocNo.EnterMoveNextControl = True
        Me.DocNo.Location = New System.Drawing.Point(204, 93)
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
        Me.DocNo.Tag = ""
        Me.DocNo.Visible = False
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(126, 32)
        Me.EiadaTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeName.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Ellipsis])})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EiadaTypeName.Size = New System.Drawing.Size(124, 20)
        Me.EiadaTypeName.TabIndex = 4
        Me.EiadaTypeName.Tag = ""
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(255, 66)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl1.TabIndex = 5
        Me.LabelControl1.Text = "اسـم الـقـسـم :"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(255, 97)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(111, 13)
        Me.LabelControl6.TabIndex = 8
        Me.LabelControl6.Text = "اسـم الـطبـيـب / الـفـنـي :"
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(205, 62)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(45, 20)
        Me.EiadaNo.TabIndex = 6
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Tag = "CLEAR"
        Me.EiadaNo.Visible = False
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(15, 62)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaName.Properties.Appearance.Options.UseFont = True
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Ellipsis])})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(235, 20)
        Me.EiadaName.TabIndex = 7
        Me.EiadaName.Tag = "CLEAR"
        '
        'DocName
        '
        Me.DocName.Location = New System.Drawing.Point(15, 93)
        Me.DocName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocName.Name = "DocName"
        Me.DocName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.DocName.Properties.Appearance.Options.UseFont = True
        Me.DocName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Ellipsis])})
        Me.DocName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.MaxLength = 50
        Me.DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DocName.Size = New System.Drawing.Size(235, 20)
        Me.DocName.TabIndex = 10
        Me.DocName.Tag = ""
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = CType(0, Byte)
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 472)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(866, 54)
        Me.SideBottom.TabIndex = 11
        Me.SideBottom.TabStop = False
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
        Me.PanelControl1.Size = New System.Drawing.Size(866, 54)
        Me.PanelControl1.TabIndex = 11
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(624, 2)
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
        Me.BtnNew.Location = New System.Drawing.Point(684, 2)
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
        Me.BtnDelete.Location = New System.Drawing.Point(744, 2)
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
        Me.BtnSave.Location = New System.Drawing.Point(804, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = CType(0, Byte)
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(863, 0)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 472)
        Me.SideLeft.TabIndex = 13
        Me.SideLeft.TabStop = False
        '
        'FrmNisba
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(866, 526)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmNisba"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "نسبة الطبيب حسب الخدمة"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideRight.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_2.ResumeLayout(False)
        Me.Group_2.PerformLayout()
        CType(Me.PriceNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.exam_no.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alnisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EiadaTypeNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl37 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Group_2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents exam_no As DevExpress.XtraEditors.TextEdit
    Friend WithEvents IDNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents alnisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DocName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_IDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_alnisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PriceNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriceName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents G_price_name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btn_nisba As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
End Class
