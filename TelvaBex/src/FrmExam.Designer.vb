<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExam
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmExam))
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_exam_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_ItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_ItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_ItemSarJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.Group_2 = New DevExpress.XtraEditors.GroupControl()
        Me.ReportGroupName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ReportGroupLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCurrID = New DevExpress.XtraEditors.LabelControl()
        Me.Group_4 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemSarJ = New DevExpress.XtraEditors.TextEdit()
        Me.is_morajaa = New DevExpress.XtraEditors.CheckEdit()
        Me.is_kashf = New DevExpress.XtraEditors.CheckEdit()
        Me.ItemID = New DevExpress.XtraEditors.LabelControl()
        Me.Group_3 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemSar = New DevExpress.XtraEditors.TextEdit()
        Me.ItemType = New DevExpress.XtraEditors.TextEdit()
        Me.ExamNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemSecondName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelEnglishName = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupLab = New DevExpress.XtraEditors.GroupControl()
        Me.lab_mahlol_no = New DevExpress.XtraEditors.TextEdit()
        Me.ItemGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lab_mahlol_name = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemAltasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SideRight.SuspendLayout()
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_2.SuspendLayout()
        CType(Me.Group_4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_4.SuspendLayout()
        CType(Me.ItemSarJ.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.is_morajaa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.is_kashf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_3.SuspendLayout()
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExamNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemSecondName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupLab, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupLab.SuspendLayout()
        CType(Me.lab_mahlol_no.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lab_mahlol_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(795, 0)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 475)
        Me.SideLeft.TabIndex = 0
        Me.SideLeft.TabStop = False
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(323, 0)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(472, 475)
        Me.SideFill.TabIndex = 14
        Me.SideFill.TabStop = False
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(472, 475)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemID, Me.G_exam_no, Me.G_ItemName, Me.colEiadaName, Me.G_ItemSar, Me.G_ItemSarJ})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 244)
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
        Me.G_exam_no.OptionsColumn.AllowFocus = False
        Me.G_exam_no.OptionsColumn.ReadOnly = True
        Me.G_exam_no.Visible = True
        Me.G_exam_no.VisibleIndex = 0
        Me.G_exam_no.Width = 74
        '
        'G_ItemName
        '
        Me.G_ItemName.AppearanceCell.Options.UseTextOptions = True
        Me.G_ItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemName.Caption = "اسـم الـخـدمـة"
        Me.G_ItemName.FieldName = "ItemName"
        Me.G_ItemName.MinWidth = 16
        Me.G_ItemName.Name = "G_ItemName"
        Me.G_ItemName.OptionsColumn.AllowFocus = False
        Me.G_ItemName.OptionsColumn.ReadOnly = True
        Me.G_ItemName.Visible = True
        Me.G_ItemName.VisibleIndex = 1
        Me.G_ItemName.Width = 169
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
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 2
        Me.colEiadaName.Width = 116
        '
        'G_ItemSar
        '
        Me.G_ItemSar.AppearanceCell.Options.UseTextOptions = True
        Me.G_ItemSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemSar.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ItemSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemSar.Caption = "الـسـعـر الأول"
        Me.G_ItemSar.FieldName = "ItemSar"
        Me.G_ItemSar.MinWidth = 17
        Me.G_ItemSar.Name = "G_ItemSar"
        Me.G_ItemSar.OptionsColumn.AllowFocus = False
        Me.G_ItemSar.OptionsColumn.ReadOnly = True
        Me.G_ItemSar.Visible = True
        Me.G_ItemSar.VisibleIndex = 3
        Me.G_ItemSar.Width = 88
        '
        'G_ItemSarJ
        '
        Me.G_ItemSarJ.AppearanceCell.Options.UseTextOptions = True
        Me.G_ItemSarJ.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemSarJ.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemSarJ.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ItemSarJ.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_ItemSarJ.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_ItemSarJ.Caption = "السعر الثاني"
        Me.G_ItemSarJ.FieldName = "ItemSarJ"
        Me.G_ItemSarJ.MinWidth = 17
        Me.G_ItemSarJ.Name = "G_ItemSarJ"
        Me.G_ItemSarJ.OptionsColumn.AllowFocus = False
        Me.G_ItemSarJ.OptionsColumn.ReadOnly = True
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 475)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(798, 54)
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
        Me.PanelControl1.Size = New System.Drawing.Size(798, 54)
        Me.PanelControl1.TabIndex = 0
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(556, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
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
        Me.BtnNew.Location = New System.Drawing.Point(616, 2)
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
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(676, 2)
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
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(736, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Controls.Add(Me.Group_2)
        Me.SideRight.Controls.Add(Me.GroupLab)
        Me.SideRight.Controls.Add(Me.Group_1)
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 0)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(323, 475)
        Me.SideRight.TabIndex = 12
        Me.SideRight.TabStop = False
        '
        'Group_2
        '
        Me.Group_2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_2.Controls.Add(Me.ItemCurrID)
        Me.Group_2.Controls.Add(Me.ReportGroupName)
        Me.Group_2.Controls.Add(Me.ReportGroupLabel)
        Me.ReportGroupName.Name = "ReportGroupName"
        Me.ReportGroupName.Location = New System.Drawing.Point(12, 130)
        Me.ReportGroupName.Size = New System.Drawing.Size(210, 22)
        Me.ReportGroupName.TabIndex = 9
        CType(Me.ReportGroupName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        CType(Me.ReportGroupName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.Clear()
        CType(Me.ReportGroupName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ReportGroupName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportGroupName.Properties.Appearance.Options.UseTextOptions = True
        Me.ReportGroupLabel.Name = "ReportGroupLabel"
        Me.ReportGroupLabel.Location = New System.Drawing.Point(227, 134)
        Me.ReportGroupLabel.Text = "المجموعة:"
        Me.Group_2.Controls.Add(Me.Group_4)
        Me.Group_2.Controls.Add(Me.is_morajaa)
        Me.Group_2.Controls.Add(Me.is_kashf)
        Me.Group_2.Controls.Add(Me.ItemID)
        Me.Group_2.Controls.Add(Me.Group_3)
        Me.Group_2.Controls.Add(Me.ItemType)
        Me.Group_2.Controls.Add(Me.ExamNo)
        Me.Group_2.Controls.Add(Me.LabelControl6)
        Me.Group_2.Controls.Add(Me.ItemName)
        Me.Group_2.Controls.Add(Me.ItemSecondName)
        Me.Group_2.Controls.Add(Me.LabelEnglishName)
        Me.Group_2.Controls.Add(Me.LabelControl5)
        Me.Group_2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_2.Location = New System.Drawing.Point(0, 215)
        Me.Group_2.Name = "Group_2"
        Me.Group_2.Size = New System.Drawing.Size(323, 260)
        Me.Group_2.TabIndex = 2
        Me.Group_2.Text = "بيانات الـخـدمـة"
        '
        'ItemCurrID
        '
        Me.ItemCurrID.Location = New System.Drawing.Point(128, 22)
        Me.ItemCurrID.Name = "ItemCurrID"
        Me.ItemCurrID.Size = New System.Drawing.Size(55, 13)
        Me.ItemCurrID.TabIndex = 10
        Me.ItemCurrID.Text = "ItemCurrID"
        Me.ItemCurrID.Visible = False
        '
        'Group_4
        '
        Me.Group_4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_4.Controls.Add(Me.ItemSarJ)
        Me.Group_4.Location = New System.Drawing.Point(12, 218)
        Me.Group_4.Name = "Group_4"
        Me.Group_4.Size = New System.Drawing.Size(210, 55)
        Me.Group_4.TabIndex = 9
        Me.Group_4.TabStop = True
        Me.Group_4.Text = "الـسـعـر الثـاني"
        '
        'ItemSarJ
        '
        Me.ItemSarJ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemSarJ.EnterMoveNextControl = True
        Me.ItemSarJ.Location = New System.Drawing.Point(2, 22)
        Me.ItemSarJ.Name = "ItemSarJ"
        Me.ItemSarJ.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.ItemSarJ.Properties.Appearance.Options.UseFont = True
        Me.ItemSarJ.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemSarJ.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemSarJ.Properties.AutoHeight = False
        Me.ItemSarJ.Size = New System.Drawing.Size(206, 31)
        Me.ItemSarJ.TabIndex = 0
        '
        'is_morajaa
        '
        Me.is_morajaa.Location = New System.Drawing.Point(12, 42)
        Me.is_morajaa.Name = "is_morajaa"
        CType(Me.is_morajaa.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).AutoWidth = True
        Me.is_morajaa.Properties.Caption = "مـراجـعـة"
        Me.is_morajaa.Size = New System.Drawing.Size(61, 20)
        Me.is_morajaa.TabIndex = 5
        Me.is_morajaa.TabStop = False
        Me.is_morajaa.ToolTip = "نوع الخدمة مراجعة"
        '
        'is_kashf
        '
        Me.is_kashf.Location = New System.Drawing.Point(76, 42)
        Me.is_kashf.Name = "is_kashf"
        CType(Me.is_kashf.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).AutoWidth = True
        Me.is_kashf.Properties.Caption = "كشف"
        Me.is_kashf.Size = New System.Drawing.Size(50, 20)
        Me.is_kashf.TabIndex = 4
        Me.is_kashf.TabStop = False
        Me.is_kashf.ToolTip = "نوع الخدمة كشف"
        '
        'ItemID
        '
        Me.ItemID.Location = New System.Drawing.Point(189, 23)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Size = New System.Drawing.Size(33, 13)
        Me.ItemID.TabIndex = 0
        Me.ItemID.Text = "ItemID"
        Me.ItemID.Visible = False
        '
        'Group_3
        '
        Me.Group_3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_3.Controls.Add(Me.ItemSar)
        Me.Group_3.Location = New System.Drawing.Point(12, 158)
        Me.Group_3.Name = "Group_3"
        Me.Group_3.Size = New System.Drawing.Size(210, 55)
        Me.Group_3.TabIndex = 8
        Me.Group_3.TabStop = True
        Me.Group_3.Text = "الـسـعـر الأول"
        '
        'ItemSar
        '
        Me.ItemSar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemSar.EditValue = ""
        Me.ItemSar.EnterMoveNextControl = True
        Me.ItemSar.Location = New System.Drawing.Point(2, 22)
        Me.ItemSar.Name = "ItemSar"
        Me.ItemSar.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.ItemSar.Properties.Appearance.Options.UseFont = True
        Me.ItemSar.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemSar.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemSar.Properties.AutoHeight = False
        Me.ItemSar.Size = New System.Drawing.Size(206, 31)
        Me.ItemSar.TabIndex = 0
        '
        'ItemType
        '
        Me.ItemType.EditValue = "خدمية"
        Me.ItemType.EnterMoveNextControl = True
        Me.ItemType.Location = New System.Drawing.Point(2, 41)
        Me.ItemType.Name = "ItemType"
        Me.ItemType.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemType.Properties.ReadOnly = True
        Me.ItemType.Size = New System.Drawing.Size(122, 22)
        Me.ItemType.TabIndex = 3
        Me.ItemType.TabStop = False
        Me.ItemType.Tag = "CLEAR"
        Me.ItemType.Visible = False
        '
        'ExamNo
        '
        Me.ExamNo.EnterMoveNextControl = True
        Me.ExamNo.Location = New System.Drawing.Point(129, 41)
        Me.ExamNo.Name = "ExamNo"
        Me.ExamNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ExamNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ExamNo.Properties.ReadOnly = True
        Me.ExamNo.Size = New System.Drawing.Size(93, 22)
        Me.ExamNo.TabIndex = 2
        Me.ExamNo.TabStop = False
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(227, 76)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl6.TabIndex = 6
        Me.LabelControl6.Text = "اسـم الـخـدمـة :"
        '
        'ItemName
        '
        Me.ItemName.EnterMoveNextControl = True
        Me.ItemName.Location = New System.Drawing.Point(12, 72)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ItemName.Properties.Appearance.Options.UseFont = True
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemName.Properties.ImmediatePopup = True
        Me.ItemName.Properties.MaxLength = 50
        Me.ItemName.Size = New System.Drawing.Size(210, 22)
        Me.ItemName.TabIndex = 7
        '
        'ItemSecondName
        '
        Me.ItemSecondName.EnterMoveNextControl = True
        Me.ItemSecondName.Location = New System.Drawing.Point(12, 101)
        Me.ItemSecondName.Name = "ItemSecondName"
        Me.ItemSecondName.Properties.MaxLength = 250
        Me.ItemSecondName.Size = New System.Drawing.Size(210, 22)
        Me.ItemSecondName.TabIndex = 8
        Me.ItemSecondName.Tag = "CLEAR"
        Me.ItemSecondName.ToolTip = "الاسم العلمي باللغة الإنجليزية؛ يظهر للمختبر في دليل الخدمات"
        '
        'LabelEnglishName
        '
        Me.LabelEnglishName.Location = New System.Drawing.Point(227, 105)
        Me.LabelEnglishName.Name = "LabelEnglishName"
        Me.LabelEnglishName.Size = New System.Drawing.Size(78, 13)
        Me.LabelEnglishName.TabIndex = 11
        Me.LabelEnglishName.Text = "الاسم الإنجليزي :"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(227, 45)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl5.TabIndex = 1
        Me.LabelControl5.Text = "رقـم الـخـدمـة :"
        '
        'GroupLab
        '
        Me.GroupLab.Controls.Add(Me.lab_mahlol_no)
        Me.GroupLab.Controls.Add(Me.ItemGroup)
        Me.GroupLab.Controls.Add(Me.lab_mahlol_name)
        Me.GroupLab.Controls.Add(Me.ItemAltasnef)
        Me.GroupLab.Controls.Add(Me.LabelControl2)
        Me.GroupLab.Controls.Add(Me.LabelControl7)
        Me.GroupLab.Controls.Add(Me.LabelControl3)
        Me.GroupLab.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupLab.Location = New System.Drawing.Point(0, 95)
        Me.GroupLab.Name = "GroupLab"
        Me.GroupLab.Size = New System.Drawing.Size(323, 120)
        Me.GroupLab.TabIndex = 1
        Me.GroupLab.Text = "بيانات إضافية"
        Me.GroupLab.Visible = False
        '
        'lab_mahlol_no
        '
        Me.lab_mahlol_no.EnterMoveNextControl = True
        Me.lab_mahlol_no.Location = New System.Drawing.Point(189, 89)
        Me.lab_mahlol_no.Name = "lab_mahlol_no"
        Me.lab_mahlol_no.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.lab_mahlol_no.Properties.Appearance.Options.UseFont = True
        Me.lab_mahlol_no.Properties.Appearance.Options.UseTextOptions = True
        Me.lab_mahlol_no.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lab_mahlol_no.Properties.ReadOnly = True
        Me.lab_mahlol_no.Size = New System.Drawing.Size(33, 22)
        Me.lab_mahlol_no.TabIndex = 5
        Me.lab_mahlol_no.TabStop = False
        Me.lab_mahlol_no.Tag = ""
        Me.lab_mahlol_no.Visible = False
        '
        'ItemGroup
        '
        Me.ItemGroup.EnterMoveNextControl = True
        Me.ItemGroup.Location = New System.Drawing.Point(14, 31)
        Me.ItemGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemGroup.Name = "ItemGroup"
        Me.ItemGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemGroup.Size = New System.Drawing.Size(208, 22)
        Me.ItemGroup.TabIndex = 1
        '
        'lab_mahlol_name
        '
        Me.lab_mahlol_name.EnterMoveNextControl = True
        Me.lab_mahlol_name.Location = New System.Drawing.Point(14, 89)
        Me.lab_mahlol_name.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lab_mahlol_name.Name = "lab_mahlol_name"
        Me.lab_mahlol_name.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.lab_mahlol_name.Properties.Appearance.Options.UseFont = True
        Me.lab_mahlol_name.Properties.Appearance.Options.UseTextOptions = True
        Me.lab_mahlol_name.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lab_mahlol_name.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.lab_mahlol_name.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.lab_mahlol_name.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.lab_mahlol_name.Properties.ImmediatePopup = True
        Me.lab_mahlol_name.Properties.MaxLength = 50
        Me.lab_mahlol_name.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.lab_mahlol_name.Size = New System.Drawing.Size(207, 22)
        Me.lab_mahlol_name.TabIndex = 6
        '
        'ItemAltasnef
        '
        Me.ItemAltasnef.EnterMoveNextControl = True
        Me.ItemAltasnef.Location = New System.Drawing.Point(14, 60)
        Me.ItemAltasnef.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemAltasnef.Name = "ItemAltasnef"
        Me.ItemAltasnef.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAltasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemAltasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemAltasnef.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemAltasnef.Size = New System.Drawing.Size(208, 22)
        Me.ItemAltasnef.TabIndex = 3
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(225, 93)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(89, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "المحلول الإفتراضي :"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(227, 63)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl7.TabIndex = 2
        Me.LabelControl7.Text = "وحدة القيـاس :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(227, 34)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(49, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "المجموعة :"
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.EiadaTypeNo)
        Me.Group_1.Controls.Add(Me.LabelControl37)
        Me.Group_1.Controls.Add(Me.EiadaTypeName)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.EiadaNo)
        Me.Group_1.Controls.Add(Me.EiadaName)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(323, 95)
        Me.Group_1.TabIndex = 0
        Me.Group_1.Text = "بـيـانـات الـقـسـم"
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(190, 32)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(33, 22)
        Me.EiadaTypeNo.TabIndex = 1
        Me.EiadaTypeNo.Tag = ""
        Me.EiadaTypeNo.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(228, 36)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl37.TabIndex = 0
        Me.LabelControl37.Text = "نـوع الـقـسـم :"
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(120, 32)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaTypeName.Properties.Appearance.Options.UseFont = True
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaTypeName.Size = New System.Drawing.Size(103, 22)
        Me.EiadaTypeName.TabIndex = 2
        Me.EiadaTypeName.Tag = ""
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(228, 64)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl1.TabIndex = 3
        Me.LabelControl1.Text = "اسـم الـقـسـم :"
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(190, 60)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaNo.Properties.Appearance.Options.UseFont = True
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(33, 22)
        Me.EiadaNo.TabIndex = 4
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Tag = ""
        Me.EiadaNo.Visible = False
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(14, 60)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.EiadaName.Properties.Appearance.Options.UseFont = True
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(208, 22)
        Me.EiadaName.TabIndex = 5
        Me.EiadaName.Tag = ""
        '
        'colItemID
        '
        Me.colItemID.Caption = "ItemID"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.OptionsColumn.ShowInCustomizationForm = False
        '
        'FrmExam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(798, 529)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmExam"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الـخـدمـات"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SideRight.ResumeLayout(False)
        CType(Me.Group_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_2.ResumeLayout(False)
        Me.Group_2.PerformLayout()
        CType(Me.Group_4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_4.ResumeLayout(False)
        CType(Me.ItemSarJ.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.is_morajaa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.is_kashf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_3.ResumeLayout(False)
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExamNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemSecondName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupLab, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupLab.ResumeLayout(False)
        Me.GroupLab.PerformLayout()
        CType(Me.lab_mahlol_no.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lab_mahlol_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_exam_no As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_ItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_ItemSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ReportGroupName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ReportGroupLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Group_2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents is_morajaa As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents is_kashf As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ItemID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Group_3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemSar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ExamNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemSecondName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelEnglishName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaTypeNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl37 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Group_4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemSarJ As DevExpress.XtraEditors.TextEdit
    Friend WithEvents G_ItemSarJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lab_mahlol_name As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lab_mahlol_no As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemAltasnef As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupLab As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemCurrID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
End Class
