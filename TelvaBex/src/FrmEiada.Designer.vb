<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEiada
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEiada))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colEiadaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControlStore = New DevExpress.XtraEditors.LabelControl()
        Me.BtnCreateStore = New DevExpress.XtraEditors.SimpleButton()
        Me.StoreName = New DevExpress.XtraEditors.ButtonEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.mostatmer_nisba = New DevExpress.XtraEditors.TextEdit()
        Me.mostatmer_num = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.MostathmerTreeName = New DevExpress.XtraEditors.ButtonEdit()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SideTop.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mostatmer_nisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mostatmer_num.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MostathmerTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(3, 162)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(614, 244)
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
        Me.GridControl1.Size = New System.Drawing.Size(614, 244)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEiadaNo, Me.colEiadaName, Me.colEiadaTypeName, Me.colStoreName, Me.colStoreID})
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
        'colEiadaNo
        '
        Me.colEiadaNo.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaNo.Caption = "رقم الـقـسـم"
        Me.colEiadaNo.FieldName = "EiadaNo"
        Me.colEiadaNo.MinWidth = 16
        Me.colEiadaNo.Name = "colEiadaNo"
        Me.colEiadaNo.OptionsColumn.AllowEdit = False
        Me.colEiadaNo.OptionsColumn.AllowFocus = False
        Me.colEiadaNo.Visible = True
        Me.colEiadaNo.VisibleIndex = 0
        Me.colEiadaNo.Width = 77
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
        Me.colEiadaName.MinWidth = 16
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowEdit = False
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 1
        Me.colEiadaName.Width = 322
        '
        'colEiadaTypeName
        '
        Me.colEiadaTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaTypeName.Caption = "نـوع الـقـسـم"
        Me.colEiadaTypeName.FieldName = "EiadaTypeName"
        Me.colEiadaTypeName.MinWidth = 17
        Me.colEiadaTypeName.Name = "colEiadaTypeName"
        Me.colEiadaTypeName.OptionsColumn.AllowFocus = False
        Me.colEiadaTypeName.OptionsColumn.ReadOnly = True
        Me.colEiadaTypeName.Visible = True
        Me.colEiadaTypeName.VisibleIndex = 2
        Me.colEiadaTypeName.Width = 135
        '
        'colStoreName
        '
        Me.colStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.OptionsColumn.AllowEdit = False
        Me.colStoreName.OptionsColumn.AllowFocus = False
        Me.colStoreName.OptionsColumn.ReadOnly = True
        Me.colStoreName.Visible = True
        Me.colStoreName.VisibleIndex = 3
        Me.colStoreName.Width = 160
        '
        'colStoreID
        '
        Me.colStoreID.Caption = "StoreID"
        Me.colStoreID.FieldName = "StoreID"
        Me.colStoreID.Name = "colStoreID"
        Me.colStoreID.OptionsColumn.AllowShowHide = False
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 162)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(3, 244)
        Me.SideRight.TabIndex = 12
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 406)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(620, 54)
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
        Me.PanelControl1.Size = New System.Drawing.Size(620, 54)
        Me.PanelControl1.TabIndex = 11
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(378, 2)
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
        Me.BtnNew.Location = New System.Drawing.Point(438, 2)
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
        Me.BtnDelete.Location = New System.Drawing.Point(498, 2)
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
        Me.BtnSave.Location = New System.Drawing.Point(558, 2)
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
        Me.SideLeft.Location = New System.Drawing.Point(617, 162)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 244)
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
        Me.SideTop.Size = New System.Drawing.Size(620, 162)
        Me.SideTop.TabIndex = 10
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.LabelControl5)
        Me.Group_1.Controls.Add(Me.LabelControlStore)
        Me.Group_1.Controls.Add(Me.BtnCreateStore)
        Me.Group_1.Controls.Add(Me.StoreName)
        Me.Group_1.Controls.Add(Me.StoreID)
        Me.Group_1.Controls.Add(Me.mostatmer_nisba)
        Me.Group_1.Controls.Add(Me.mostatmer_num)
        Me.Group_1.Controls.Add(Me.LabelControl4)
        Me.Group_1.Controls.Add(Me.MostathmerTreeName)
        Me.Group_1.Controls.Add(Me.EiadaTypeNo)
        Me.Group_1.Controls.Add(Me.LabelControl37)
        Me.Group_1.Controls.Add(Me.EiadaTypeName)
        Me.Group_1.Controls.Add(Me.TreeID)
        Me.Group_1.Controls.Add(Me.LabelControl3)
        Me.Group_1.Controls.Add(Me.LabelControl2)
        Me.Group_1.Controls.Add(Me.EiadaNo)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.EiadaName)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(620, 162)
        Me.Group_1.TabIndex = 0
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(198, 105)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(108, 13)
        Me.LabelControl5.TabIndex = 15
        Me.LabelControl5.Text = "الـنسبة من إيراد القسم :"
        '
        'LabelControlStore
        '
        Me.LabelControlStore.Location = New System.Drawing.Point(535, 135)
        Me.LabelControlStore.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControlStore.Name = "LabelControlStore"
        Me.LabelControlStore.Size = New System.Drawing.Size(58, 13)
        Me.LabelControlStore.TabIndex = 18
        Me.LabelControlStore.Text = "اسم المخزن :"
        '
        'BtnCreateStore
        '
        Me.BtnCreateStore.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCreateStore.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCreateStore.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCreateStore.Location = New System.Drawing.Point(18, 128)
        Me.BtnCreateStore.Name = "BtnCreateStore"
        Me.BtnCreateStore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCreateStore.Size = New System.Drawing.Size(26, 26)
        Me.BtnCreateStore.TabIndex = 17
        Me.BtnCreateStore.TabStop = False
        Me.BtnCreateStore.ToolTip = "إنشاء / ربط مخزن للعيادة"
        '
        'StoreName
        '
        Me.StoreName.EnterMoveNextControl = True
        Me.StoreName.Location = New System.Drawing.Point(50, 130)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.StoreName.Properties.Appearance.Options.UseFont = True
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.Size = New System.Drawing.Size(480, 22)
        Me.StoreName.TabIndex = 16
        Me.StoreName.TabStop = False
        '
        'StoreID
        '
        Me.StoreID.EnterMoveNextControl = True
        Me.StoreID.Location = New System.Drawing.Point(480, 130)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.StoreID.Properties.Appearance.Options.UseFont = True
        Me.StoreID.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(50, 22)
        Me.StoreID.TabIndex = 19
        Me.StoreID.TabStop = False
        Me.StoreID.Visible = False
        '
        'mostatmer_nisba
        '
        Me.mostatmer_nisba.EnterMoveNextControl = True
        Me.mostatmer_nisba.Location = New System.Drawing.Point(110, 101)
        Me.mostatmer_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.mostatmer_nisba.Name = "MostatmerNisba"
        Me.mostatmer_nisba.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.mostatmer_nisba.Properties.Appearance.Options.UseFont = True
        Me.mostatmer_nisba.Properties.Appearance.Options.UseTextOptions = True
        Me.mostatmer_nisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.mostatmer_nisba.Size = New System.Drawing.Size(83, 22)
        Me.mostatmer_nisba.TabIndex = 0
        '
        'mostatmer_num
        '
        Me.mostatmer_num.Location = New System.Drawing.Point(480, 101)
        Me.mostatmer_num.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.mostatmer_num.Name = "MostatmerNum"
        Me.mostatmer_num.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.mostatmer_num.Properties.Appearance.Options.UseFont = True
        Me.mostatmer_num.Properties.Appearance.Options.UseTextOptions = True
        Me.mostatmer_num.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.mostatmer_num.Size = New System.Drawing.Size(51, 22)
        Me.mostatmer_num.TabIndex = 11
        Me.mostatmer_num.TabStop = False
        Me.mostatmer_num.Visible = False
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Options.UseFont = True
        Me.LabelControl4.Location = New System.Drawing.Point(535, 105)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(80, 13)
        Me.LabelControl4.TabIndex = 10
        Me.LabelControl4.Text = "حساب المستـثمر :"
        '
        'MostathmerTreeName
        '
        Me.MostathmerTreeName.EnterMoveNextControl = True
        Me.MostathmerTreeName.Location = New System.Drawing.Point(302, 101)
        Me.MostathmerTreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MostathmerTreeName.Name = "MostathmerTreeName"
        Me.MostathmerTreeName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.MostathmerTreeName.Properties.Appearance.Options.UseFont = True
        Me.MostathmerTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.MostathmerTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MostathmerTreeName.Size = New System.Drawing.Size(228, 22)
        Me.MostathmerTreeName.TabIndex = 13
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(497, 40)
        Me.EiadaTypeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(33, 22)
        Me.EiadaTypeNo.TabIndex = 5
        Me.EiadaTypeNo.TabStop = False
        Me.EiadaTypeNo.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(535, 44)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl37.TabIndex = 4
        Me.LabelControl37.Text = "نـوع الـقـسـم :"
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(302, 40)
        Me.EiadaTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeName.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Size = New System.Drawing.Size(228, 22)
        Me.EiadaTypeName.TabIndex = 6
        Me.EiadaTypeName.Tag = ""
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(302, 11)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TreeID.Properties.Appearance.Options.UseFont = True
        Me.TreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(83, 22)
        Me.TreeID.TabIndex = 3
        Me.TreeID.TabStop = False
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(392, 15)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl3.TabIndex = 2
        Me.LabelControl3.Text = "رقـم الـدلـيـل :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(535, 75)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl2.TabIndex = 8
        Me.LabelControl2.Text = "اسـم الـقـسـم :"
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(453, 11)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(77, 22)
        Me.EiadaNo.TabIndex = 1
        Me.EiadaNo.TabStop = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(535, 15)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقـم الـقـسـم :"
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(50, 71)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaName.Properties.Appearance.Options.UseFont = True
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.ImmediatePopup = True
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Size = New System.Drawing.Size(480, 22)
        Me.EiadaName.TabIndex = 9
        '
        'FrmEiada
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 460)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.Controls.Add(Me.SideTop)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmEiada"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الأقـسـام والـعـيـادات"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SideTop.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mostatmer_nisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mostatmer_num.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MostathmerTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colEiadaNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStoreID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EiadaTypeNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl37 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents mostatmer_num As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MostathmerTreeName As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControlStore As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnCreateStore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StoreName As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents StoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents mostatmer_nisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
End Class
