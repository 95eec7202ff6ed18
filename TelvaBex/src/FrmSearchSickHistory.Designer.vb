<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchSickHistory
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
        SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        SidePanel2 = New DevExpress.XtraEditors.SidePanel()
        SidePanel3 = New DevExpress.XtraEditors.SidePanel()
        GridControl1 = New DevExpress.XtraGrid.GridControl()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        G_visit_no = New DevExpress.XtraGrid.Columns.GridColumn()
        colEiadaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        G_visit_type = New DevExpress.XtraGrid.Columns.GridColumn()
        colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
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
        SidePanel1.Size = New Size(3, 366)
        SidePanel1.TabIndex = 67
        ' 
        ' SidePanel2
        ' 
        SidePanel2.BorderThickness = 0
        SidePanel2.Dock = DockStyle.Left
        SidePanel2.Location = New Point(0, 0)
        SidePanel2.Margin = New Padding(3, 2, 3, 2)
        SidePanel2.Name = "SidePanel2"
        SidePanel2.Size = New Size(3, 366)
        SidePanel2.TabIndex = 66
        ' 
        ' SidePanel3
        ' 
        SidePanel3.BorderThickness = 0
        SidePanel3.Dock = DockStyle.Bottom
        SidePanel3.Location = New Point(0, 366)
        SidePanel3.Margin = New Padding(3, 2, 3, 2)
        SidePanel3.MaximumSize = New Size(0, 54)
        SidePanel3.Name = "SidePanel3"
        SidePanel3.Size = New Size(498, 2)
        SidePanel3.TabIndex = 65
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
        GridControl1.Size = New Size(492, 366)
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
        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colFatoraID, G_visit_no, colEiadaNo, colEiadaName, colDocNo, colDocName, G_visit_type, colSaveDate})
        GridView1.CustomizationFormBounds = New Rectangle(0, 418, 0, 243)
        GridView1.DetailHeight = 267
        GridView1.FixedLineWidth = 1
        GridView1.GridControl = GridControl1
        GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        GridView1.Name = "GridView1"
        GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.ReadOnly = True
        GridView1.OptionsView.EnableAppearanceEvenRow = True
        GridView1.OptionsView.ShowGroupPanel = False
        ' 
        ' colFatoraID
        ' 
        colFatoraID.AppearanceCell.Options.UseTextOptions = True
        colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colFatoraID.Caption = "رقم الفاتورة"
        colFatoraID.FieldName = "FatoraID"
        colFatoraID.MinWidth = 17
        colFatoraID.Name = "colFatoraID"
        colFatoraID.OptionsColumn.AllowFocus = False
        colFatoraID.OptionsColumn.AllowShowHide = False
        colFatoraID.OptionsColumn.ReadOnly = True
        colFatoraID.Width = 64
        ' 
        ' G_visit_no
        ' 
        G_visit_no.AppearanceCell.Options.UseTextOptions = True
        G_visit_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_visit_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_visit_no.AppearanceHeader.Options.UseTextOptions = True
        G_visit_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_visit_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_visit_no.Caption = "رقم الـزيـارة"
        G_visit_no.FieldName = "VisitNo"
        G_visit_no.MinWidth = 16
        G_visit_no.Name = "G_visit_no"
        G_visit_no.OptionsColumn.AllowEdit = False
        G_visit_no.OptionsColumn.AllowFocus = False
        G_visit_no.Visible = True
        G_visit_no.VisibleIndex = 0
        G_visit_no.Width = 67
        ' 
        ' colEiadaNo
        ' 
        colEiadaNo.Caption = "رقم العيادة"
        colEiadaNo.FieldName = "EiadaNo"
        colEiadaNo.MinWidth = 17
        colEiadaNo.Name = "colEiadaNo"
        colEiadaNo.OptionsColumn.AllowFocus = False
        colEiadaNo.OptionsColumn.AllowShowHide = False
        colEiadaNo.OptionsColumn.ReadOnly = True
        colEiadaNo.Width = 64
        ' 
        ' colEiadaName
        ' 
        colEiadaName.AppearanceCell.Options.UseTextOptions = True
        colEiadaName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEiadaName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEiadaName.AppearanceHeader.Options.UseTextOptions = True
        colEiadaName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEiadaName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEiadaName.Caption = "اسـم الـعيـادة"
        colEiadaName.FieldName = "EiadaName"
        colEiadaName.MinWidth = 16
        colEiadaName.Name = "colEiadaName"
        colEiadaName.OptionsColumn.AllowEdit = False
        colEiadaName.OptionsColumn.AllowFocus = False
        colEiadaName.Visible = True
        colEiadaName.VisibleIndex = 1
        colEiadaName.Width = 86
        ' 
        ' colDocNo
        ' 
        colDocNo.AppearanceCell.Options.UseTextOptions = True
        colDocNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocNo.AppearanceHeader.Options.UseTextOptions = True
        colDocNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocNo.Caption = "رقم الطبيب"
        colDocNo.FieldName = "DocNo"
        colDocNo.MinWidth = 17
        colDocNo.Name = "colDocNo"
        colDocNo.OptionsColumn.AllowFocus = False
        colDocNo.OptionsColumn.AllowShowHide = False
        colDocNo.OptionsColumn.ReadOnly = True
        colDocNo.Width = 64
        ' 
        ' colDocName
        ' 
        colDocName.AppearanceCell.Options.UseTextOptions = True
        colDocName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocName.AppearanceHeader.Options.UseTextOptions = True
        colDocName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocName.Caption = "اسـم الـطـبـيـب"
        colDocName.FieldName = "DocName"
        colDocName.MinWidth = 17
        colDocName.Name = "colDocName"
        colDocName.OptionsColumn.AllowFocus = False
        colDocName.OptionsColumn.ReadOnly = True
        colDocName.Visible = True
        colDocName.VisibleIndex = 2
        colDocName.Width = 111
        ' 
        ' G_visit_type
        ' 
        G_visit_type.AppearanceCell.Options.UseTextOptions = True
        G_visit_type.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_visit_type.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_visit_type.AppearanceHeader.Options.UseTextOptions = True
        G_visit_type.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_visit_type.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_visit_type.Caption = "نـوع الـزيـارة"
        G_visit_type.FieldName = "VisitType"
        G_visit_type.MinWidth = 17
        G_visit_type.Name = "G_visit_type"
        G_visit_type.OptionsColumn.AllowFocus = False
        G_visit_type.OptionsColumn.ReadOnly = True
        G_visit_type.Visible = True
        G_visit_type.VisibleIndex = 3
        G_visit_type.Width = 63
        ' 
        ' colSaveDate
        ' 
        colSaveDate.AppearanceCell.Options.UseTextOptions = True
        colSaveDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colSaveDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colSaveDate.AppearanceHeader.Options.UseTextOptions = True
        colSaveDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colSaveDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colSaveDate.Caption = "تاريخ الزيـارة"
        colSaveDate.FieldName = "SaveDate"
        colSaveDate.MinWidth = 17
        colSaveDate.Name = "colSaveDate"
        colSaveDate.OptionsColumn.AllowFocus = False
        colSaveDate.OptionsColumn.ReadOnly = True
        colSaveDate.Visible = True
        colSaveDate.VisibleIndex = 4
        ' 
        ' FrmSearchSickHistory
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(498, 368)
        Controls.Add(GridControl1)
        Controls.Add(SidePanel1)
        Controls.Add(SidePanel2)
        Controls.Add(SidePanel3)
        FormBorderStyle = FormBorderStyle.FixedDialog
        KeyPreview = True
        Margin = New Padding(3, 2, 3, 2)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FrmSearchSickHistory"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Text = "ملف الحـالة : "
        CType(GridControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel3 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridColumn14 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_melsavel_n As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_sar_pay As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_group As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_alwasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_type As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_cost_n As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_avg_cost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_melsavel_f As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_itm_cost_f As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_visit_no As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_visit_type As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSaveDate As DevExpress.XtraGrid.Columns.GridColumn
End Class
