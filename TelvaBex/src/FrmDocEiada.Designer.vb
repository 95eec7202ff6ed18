<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDocEiada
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDocEiada))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_IDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_doc_nisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_TxtEdit_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.G_TxtEdit_cost_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.Group_2 = New DevExpress.XtraEditors.GroupControl()
        Me.btn_add_doc = New DevExpress.XtraEditors.SimpleButton()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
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
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(3, 56)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(672, 334)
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
        Me.GridControl1.Size = New System.Drawing.Size(672, 334)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_IDNumber, Me.colEiadaTypeNo, Me.colEiadaTypeName, Me.colEiadaNo, Me.colEiadaName, Me.colDocNo, Me.G_doc_nisba, Me.colItemID, Me.colItemName})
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
        Me.G_IDNumber.MinWidth = 16
        Me.G_IDNumber.Name = "G_IDNumber"
        Me.G_IDNumber.OptionsColumn.AllowEdit = False
        Me.G_IDNumber.OptionsColumn.AllowFocus = False
        Me.G_IDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_IDNumber.OptionsColumn.AllowMove = False
        Me.G_IDNumber.OptionsColumn.AllowShowHide = False
        Me.G_IDNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_IDNumber.OptionsColumn.ReadOnly = True
        Me.G_IDNumber.Visible = True
        Me.G_IDNumber.VisibleIndex = 0
        Me.G_IDNumber.Width = 44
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
        Me.colEiadaTypeName.Visible = True
        Me.colEiadaTypeName.VisibleIndex = 1
        Me.colEiadaTypeName.Width = 193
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
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 2
        Me.colEiadaName.Width = 201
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
        'G_doc_nisba
        '
        Me.G_doc_nisba.AppearanceCell.Options.UseTextOptions = True
        Me.G_doc_nisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_nisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_nisba.AppearanceHeader.Options.UseTextOptions = True
        Me.G_doc_nisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_nisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_nisba.Caption = "اسم الطبيب"
        Me.G_doc_nisba.FieldName = "DocName"
        Me.G_doc_nisba.MinWidth = 17
        Me.G_doc_nisba.Name = "G_doc_nisba"
        Me.G_doc_nisba.OptionsColumn.AllowEdit = False
        Me.G_doc_nisba.OptionsColumn.AllowFocus = False
        Me.G_doc_nisba.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_doc_nisba.OptionsColumn.AllowMove = False
        Me.G_doc_nisba.OptionsColumn.AllowShowHide = False
        Me.G_doc_nisba.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_doc_nisba.OptionsColumn.ReadOnly = True
        Me.G_doc_nisba.Visible = True
        Me.G_doc_nisba.VisibleIndex = 3
        Me.G_doc_nisba.Width = 321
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
        Me.colItemName.Caption = "نوع كشف الطبيب"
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
        Me.colItemName.VisibleIndex = 4
        Me.colItemName.Width = 237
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
        Me.SideRight.Location = New System.Drawing.Point(0, 56)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(3, 334)
        Me.SideRight.TabIndex = 12
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 390)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(678, 54)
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
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(678, 54)
        Me.PanelControl1.TabIndex = 1
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(436, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(60, 50)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طـبـاعـة (F2)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(496, 2)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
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
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(556, 2)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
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
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(616, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(675, 56)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 334)
        Me.SideLeft.TabIndex = 13
        '
        'SideTop
        '
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.Group_2)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(678, 56)
        Me.SideTop.TabIndex = 10
        '
        'Group_2
        '
        Me.Group_2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_2.Controls.Add(Me.btn_add_doc)
        Me.Group_2.Controls.Add(Me.EiadaTypeNo)
        Me.Group_2.Controls.Add(Me.LabelControl45)
        Me.Group_2.Controls.Add(Me.EiadaTypeName)
        Me.Group_2.Controls.Add(Me.EiadaNo)
        Me.Group_2.Controls.Add(Me.EiadaName)
        Me.Group_2.Controls.Add(Me.LabelControl17)
        Me.Group_2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Group_2.Location = New System.Drawing.Point(2, 0)
        Me.Group_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_2.Name = "Group_2"
        Me.Group_2.Size = New System.Drawing.Size(676, 56)
        Me.Group_2.TabIndex = 0
        '
        'btn_add_doc
        '
        Me.btn_add_doc.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_add_doc.ImageOptions.SvgImage = CType(resources.GetObject("btn_add_doc.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_add_doc.Location = New System.Drawing.Point(9, 12)
        Me.btn_add_doc.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_add_doc.Name = "btn_add_doc"
        Me.btn_add_doc.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_add_doc.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.btn_add_doc.Size = New System.Drawing.Size(32, 32)
        Me.btn_add_doc.TabIndex = 6
        Me.btn_add_doc.ToolTip = "إضافـة طـبيـب"
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(554, 18)
        Me.EiadaTypeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(46, 20)
        Me.EiadaTypeNo.TabIndex = 1
        Me.EiadaTypeNo.TabStop = False
        Me.EiadaTypeNo.Tag = ""
        Me.EiadaTypeNo.Visible = False
        '
        'LabelControl45
        '
        Me.LabelControl45.Location = New System.Drawing.Point(605, 22)
        Me.LabelControl45.Name = "LabelControl45"
        Me.LabelControl45.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl45.TabIndex = 0
        Me.LabelControl45.Text = "نـوع الـقـسـم :"
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(438, 18)
        Me.EiadaTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeName.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaTypeName.Size = New System.Drawing.Size(162, 20)
        Me.EiadaTypeName.TabIndex = 2
        Me.EiadaTypeName.Tag = ""
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(318, 18)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(46, 20)
        Me.EiadaNo.TabIndex = 4
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Visible = False
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(48, 18)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaName.Properties.Appearance.Options.UseFont = True
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(316, 20)
        Me.EiadaName.TabIndex = 5
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(369, 22)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl17.TabIndex = 3
        Me.LabelControl17.Text = "اسـم الـقـسـم :"
        '
        'FrmDocEiada
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 444)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.Controls.Add(Me.SideTop)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmDocEiada"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الأطـبـاء والأقسـام"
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
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Group_2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_IDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_doc_nisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_TxtEdit_nam As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents G_TxtEdit_cost_nam As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents colEiadaNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EiadaTypeNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl45 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EiadaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btn_add_doc As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
End Class
