Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSearchSick
    Inherits XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSearchSick))
        SidePanel1 = New SidePanel()
        SidePanel2 = New SidePanel()
        SidePanel3 = New SidePanel()
        SideBottom = New SidePanel()
        GroupControl2 = New GroupControl()
        ch_show_wait_list = New ToggleSwitch()
        ch_show_kashf_don_list = New ToggleSwitch()
        BtnPrint = New SimpleButton()
        GridControl1 = New GridControl()
        GridView1 = New GridView()
        colSickNo = New GridColumn()
        colFatoraID = New GridColumn()
        colSickName = New GridColumn()
        G_visit_type = New GridColumn()
        G_hajez_no = New GridColumn()
        colSaveDate = New GridColumn()
        G_visit_don = New GridColumn()
        SideBottom.SuspendLayout()
        CType(GroupControl2, ComponentModel.ISupportInitialize).BeginInit()
        GroupControl2.SuspendLayout()
        CType(ch_show_wait_list.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ch_show_kashf_don_list.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridControl1, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' SidePanel1
        ' 
        SidePanel1.BorderThickness = 0
        SidePanel1.Dock = DockStyle.Right
        SidePanel1.Location = New Point(495, 0)
        SidePanel1.Margin = New Padding(3, 2, 3, 2)
        SidePanel1.Name = "SidePanel1"
        SidePanel1.Size = New Size(3, 316)
        SidePanel1.TabIndex = 67
        ' 
        ' SidePanel2
        ' 
        SidePanel2.BorderThickness = 0
        SidePanel2.Dock = DockStyle.Left
        SidePanel2.Location = New Point(0, 0)
        SidePanel2.Margin = New Padding(3, 2, 3, 2)
        SidePanel2.Name = "SidePanel2"
        SidePanel2.Size = New Size(3, 316)
        SidePanel2.TabIndex = 66
        ' 
        ' SidePanel3
        ' 
        SidePanel3.BorderThickness = 0
        SidePanel3.Dock = DockStyle.Bottom
        SidePanel3.Location = New Point(0, 316)
        SidePanel3.Margin = New Padding(3, 2, 3, 2)
        SidePanel3.MaximumSize = New Size(0, 54)
        SidePanel3.Name = "SidePanel3"
        SidePanel3.Size = New Size(498, 2)
        SidePanel3.TabIndex = 65
        ' 
        ' SideBottom
        ' 
        SideBottom.BorderThickness = 0
        SideBottom.Controls.Add(GroupControl2)
        SideBottom.Dock = DockStyle.Bottom
        SideBottom.Location = New Point(0, 318)
        SideBottom.Margin = New Padding(3, 2, 3, 2)
        SideBottom.Name = "SideBottom"
        SideBottom.Size = New Size(498, 50)
        SideBottom.TabIndex = 64
        ' 
        ' GroupControl2
        ' 
        GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        GroupControl2.Controls.Add(ch_show_wait_list)
        GroupControl2.Controls.Add(ch_show_kashf_don_list)
        GroupControl2.Controls.Add(BtnPrint)
        GroupControl2.Dock = DockStyle.Right
        GroupControl2.Location = New Point(42, 0)
        GroupControl2.Margin = New Padding(3, 2, 3, 2)
        GroupControl2.Name = "GroupControl2"
        GroupControl2.ShowCaption = False
        GroupControl2.Size = New Size(456, 50)
        GroupControl2.TabIndex = 63
        ' 
        ' ch_show_wait_list
        ' 
        ch_show_wait_list.Location = New Point(217, 16)
        ch_show_wait_list.Margin = New Padding(3, 2, 3, 2)
        ch_show_wait_list.Name = "ch_show_wait_list"
        ch_show_wait_list.Properties.AutoWidth = True
        ch_show_wait_list.Properties.OffText = "عرض حالات الإنتظار فقط"
        ch_show_wait_list.Properties.OnText = "عرض حالات الإنتظار فقط"
        ch_show_wait_list.Size = New Size(173, 19)
        ch_show_wait_list.TabIndex = 9
        ' 
        ' ch_show_kashf_don_list
        ' 
        ch_show_kashf_don_list.Location = New Point(20, 16)
        ch_show_kashf_don_list.Margin = New Padding(3, 2, 3, 2)
        ch_show_kashf_don_list.Name = "ch_show_kashf_don_list"
        ch_show_kashf_don_list.Properties.AutoWidth = True
        ch_show_kashf_don_list.Properties.OffText = "عرض الحالات المكشوف عليها"
        ch_show_kashf_don_list.Properties.OnText = "عرض الحالات المكشوف عليها"
        ch_show_kashf_don_list.Size = New Size(192, 19)
        ch_show_kashf_don_list.TabIndex = 8
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New Point(396, 0)
        BtnPrint.Margin = New Padding(3, 4, 3, 4)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(60, 50)
        BtnPrint.TabIndex = 5
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طـبـاعـة (F2)"
        ' 
        ' GridControl1
        ' 
        GridControl1.Dock = DockStyle.Fill
        GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridControl1.EmbeddedNavigator.Margin = New Padding(3, 2, 3, 2)
        GridControl1.Location = New Point(3, 0)
        GridControl1.MainView = GridView1
        GridControl1.Margin = New Padding(3, 2, 3, 2)
        GridControl1.Name = "GridControl1"
        GridControl1.Size = New Size(492, 316)
        GridControl1.TabIndex = 68
        GridControl1.TabStop = False
        GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView1})
        ' 
        ' GridView1
        ' 
        GridView1.Appearance.Row.Options.UseTextOptions = True
        GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Columns.AddRange(New GridColumn() {colSickNo, colFatoraID, colSickName, G_visit_type, G_hajez_no, colSaveDate, G_visit_don})
        GridView1.CustomizationFormBounds = New Rectangle(0, 418, 0, 243)
        GridView1.DetailHeight = 267
        GridView1.FixedLineWidth = 1
        GridView1.GridControl = GridControl1
        GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        GridView1.Name = "GridView1"
        GridView1.OptionsBehavior.AllowAddRows = DefaultBoolean.False
        GridView1.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
        GridView1.OptionsBehavior.ReadOnly = True
        GridView1.OptionsView.ShowAutoFilterRow = True
        ' 
        ' colSickNo
        ' 
        colSickNo.AppearanceCell.Options.UseTextOptions = True
        colSickNo.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        colSickNo.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        colSickNo.AppearanceHeader.Options.UseTextOptions = True
        colSickNo.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        colSickNo.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        colSickNo.Caption = "رقم الـمـريض"
        colSickNo.FieldName = "SickNo"
        colSickNo.MinWidth = 16
        colSickNo.Name = "colSickNo"
        colSickNo.OptionsColumn.AllowEdit = False
        colSickNo.OptionsColumn.AllowFocus = False
        colSickNo.Width = 91
        ' 
        ' colFatoraID
        ' 
        colFatoraID.Caption = "FatoraID"
        colFatoraID.FieldName = "FatoraID"
        colFatoraID.MinWidth = 17
        colFatoraID.Name = "colFatoraID"
        colFatoraID.OptionsColumn.AllowShowHide = False
        colFatoraID.Width = 64
        ' 
        ' colSickName
        ' 
        colSickName.AppearanceCell.Options.UseTextOptions = True
        colSickName.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        colSickName.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        colSickName.AppearanceHeader.Options.UseTextOptions = True
        colSickName.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        colSickName.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        colSickName.Caption = "اسـم الـمـريض"
        colSickName.FieldName = "SickName"
        colSickName.MinWidth = 16
        colSickName.Name = "colSickName"
        colSickName.OptionsColumn.AllowEdit = False
        colSickName.OptionsColumn.AllowFocus = False
        colSickName.Visible = True
        colSickName.VisibleIndex = 1
        colSickName.Width = 345
        ' 
        ' G_visit_type
        ' 
        G_visit_type.AppearanceCell.Options.UseTextOptions = True
        G_visit_type.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        G_visit_type.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        G_visit_type.AppearanceHeader.Options.UseTextOptions = True
        G_visit_type.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        G_visit_type.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        G_visit_type.Caption = "نـوع الـزيـارة"
        G_visit_type.FieldName = "VisitType"
        G_visit_type.MinWidth = 17
        G_visit_type.Name = "G_visit_type"
        G_visit_type.OptionsColumn.AllowFocus = False
        G_visit_type.OptionsColumn.ReadOnly = True
        G_visit_type.Visible = True
        G_visit_type.VisibleIndex = 2
        G_visit_type.Width = 149
        ' 
        ' G_hajez_no
        ' 
        G_hajez_no.AppearanceCell.Options.UseTextOptions = True
        G_hajez_no.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        G_hajez_no.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        G_hajez_no.AppearanceHeader.Options.UseTextOptions = True
        G_hajez_no.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        G_hajez_no.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        G_hajez_no.Caption = "رقـم الـحجز"
        G_hajez_no.FieldName = "HajezNo"
        G_hajez_no.MinWidth = 17
        G_hajez_no.Name = "G_hajez_no"
        G_hajez_no.OptionsColumn.AllowFocus = False
        G_hajez_no.OptionsColumn.ReadOnly = True
        G_hajez_no.Visible = True
        G_hajez_no.VisibleIndex = 0
        G_hajez_no.Width = 74
        ' 
        ' colSaveDate
        ' 
        colSaveDate.AppearanceCell.Options.UseTextOptions = True
        colSaveDate.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        colSaveDate.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        colSaveDate.AppearanceHeader.Options.UseTextOptions = True
        colSaveDate.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        colSaveDate.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        colSaveDate.Caption = "تاريخ فتح البطاقة"
        colSaveDate.FieldName = "SaveDate"
        colSaveDate.MinWidth = 17
        colSaveDate.Name = "colSaveDate"
        colSaveDate.OptionsColumn.AllowFocus = False
        colSaveDate.OptionsColumn.ReadOnly = True
        colSaveDate.Width = 70
        ' 
        ' G_visit_don
        ' 
        G_visit_don.Caption = "VisitDon"
        G_visit_don.FieldName = "VisitDon"
        G_visit_don.MinWidth = 17
        G_visit_don.Name = "G_visit_don"
        G_visit_don.OptionsColumn.AllowShowHide = False
        G_visit_don.Width = 64
        ' 
        ' FrmSearchSick
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(498, 368)
        Controls.Add(GridControl1)
        Controls.Add(SidePanel1)
        Controls.Add(SidePanel2)
        Controls.Add(SidePanel3)
        Controls.Add(SideBottom)
        FormBorderStyle = FormBorderStyle.FixedDialog
        KeyPreview = True
        Margin = New Padding(3, 2, 3, 2)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FrmSearchSick"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Text = "قـائـمة الإنـتـظـار للـدكـتـور : "
        SideBottom.ResumeLayout(False)
        CType(GroupControl2, ComponentModel.ISupportInitialize).EndInit()
        GroupControl2.ResumeLayout(False)
        GroupControl2.PerformLayout()
        CType(ch_show_wait_list.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ch_show_kashf_don_list.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GridControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel3 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridControl1 As GridControl
    Friend WithEvents GridView1 As GridView
    Friend WithEvents GridColumn14 As GridColumn
    Friend WithEvents colItemID As GridColumn
    Friend WithEvents colItemName As GridColumn
    Friend WithEvents G_itm_melsavel_n As GridColumn
    Friend WithEvents G_itm_sar_pay As GridColumn
    Friend WithEvents G_itm_group As GridColumn
    Friend WithEvents G_itm_alwasf As GridColumn
    Friend WithEvents colItemAltasnef As GridColumn
    Friend WithEvents G_itm_type As GridColumn
    Friend WithEvents G_itm_cost_n As GridColumn
    Friend WithEvents G_itm_avg_cost As GridColumn
    Friend WithEvents G_itm_melsavel_f As GridColumn
    Friend WithEvents G_itm_cost_f As GridColumn
    Friend WithEvents colSaveDate As GridColumn
    Friend WithEvents GroupControl2 As GroupControl
    Friend WithEvents colSickNo As GridColumn
    Friend WithEvents colSickName As GridColumn
    Friend WithEvents G_visit_type As GridColumn
    Friend WithEvents G_hajez_no As GridColumn
    Friend WithEvents colFatoraID As GridColumn
    Friend WithEvents G_visit_don As GridColumn
    Friend WithEvents BtnPrint As SimpleButton
    Friend WithEvents ch_show_wait_list As ToggleSwitch
    Friend WithEvents ch_show_kashf_don_list As ToggleSwitch
End Class
