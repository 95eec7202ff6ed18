<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchFatKhedma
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSearchFatKhedma))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.btn_view_item = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.To_Date = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.cmb_fat_user = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_tree_num = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_pay_method = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_alsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_visit_type = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.To_Date.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.To_Date.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmb_fat_user.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl1.Controls.Add(Me.btn_view_item)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.FromDate)
        Me.GroupControl1.Controls.Add(Me.To_Date)
        Me.GroupControl1.Controls.Add(Me.LabelControl15)
        Me.GroupControl1.Controls.Add(Me.cmb_fat_user)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(943, 42)
        Me.GroupControl1.TabIndex = 64
        '
        'btn_view_item
        '
        Me.btn_view_item.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_view_item.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_view_item.ImageOptions.SvgImage = CType(resources.GetObject("btn_view_item.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_view_item.Location = New System.Drawing.Point(341, 5)
        Me.btn_view_item.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.btn_view_item.Name = "btn_view_item"
        Me.btn_view_item.Size = New System.Drawing.Size(32, 32)
        Me.btn_view_item.TabIndex = 143
        Me.btn_view_item.TabStop = False
        Me.btn_view_item.ToolTip = "عـرض كـل الإيـصـالات"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(487, 15)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl2.TabIndex = 68
        Me.LabelControl2.Text = "إلـي تـاريـخ :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(652, 15)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(51, 13)
        Me.LabelControl1.TabIndex = 66
        Me.LabelControl1.Text = "مـن تـاريـخ :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(544, 11)
        Me.FromDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.FromDate.Properties.Appearance.Options.UseFont = True
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(103, 20)
        Me.FromDate.TabIndex = 67
        '
        'To_Date
        '
        Me.To_Date.EditValue = Nothing
        Me.To_Date.EnterMoveNextControl = True
        Me.To_Date.Location = New System.Drawing.Point(379, 11)
        Me.To_Date.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.To_Date.Name = "To_Date"
        Me.To_Date.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.To_Date.Properties.Appearance.Options.UseFont = True
        Me.To_Date.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.To_Date.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.To_Date.Size = New System.Drawing.Size(103, 20)
        Me.To_Date.TabIndex = 69
        '
        'LabelControl15
        '
        Me.LabelControl15.Appearance.Options.UseFont = True
        Me.LabelControl15.Location = New System.Drawing.Point(861, 15)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl15.TabIndex = 65
        Me.LabelControl15.Text = "عـرض فـواتـيـر :"
        '
        'cmb_fat_user
        '
        Me.cmb_fat_user.EditValue = "الـمـستـخـدم الـحـالـي"
        Me.cmb_fat_user.Location = New System.Drawing.Point(707, 11)
        Me.cmb_fat_user.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cmb_fat_user.Name = "cmb_fat_user"
        Me.cmb_fat_user.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.cmb_fat_user.Properties.Appearance.Options.UseFont = True
        Me.cmb_fat_user.Properties.Appearance.Options.UseTextOptions = True
        Me.cmb_fat_user.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.cmb_fat_user.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmb_fat_user.Properties.Items.AddRange(New Object() {"الـمـستـخـدم الـحـالـي", "جـمـيـع الـمـسـتخـدمـيـن"})
        Me.cmb_fat_user.Properties.MaxLength = 14
        Me.cmb_fat_user.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmb_fat_user.Size = New System.Drawing.Size(148, 20)
        Me.cmb_fat_user.TabIndex = 64
        Me.cmb_fat_user.TabStop = False
        Me.cmb_fat_user.Tag = ""
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 42)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(943, 567)
        Me.GridControl1.TabIndex = 65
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.G_tree_num, Me.colSickNo, Me.colSickName, Me.G_pay_method, Me.G_alsafy, Me.colUserName, Me.colSaveDate, Me.colEiadaName, Me.colDocName, Me.G_visit_type})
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
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "رقم الفاتورة"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.MinWidth = 17
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        Me.colFatoraID.Width = 67
        '
        'G_tree_num
        '
        Me.G_tree_num.Caption = "رقم الدليل"
        Me.G_tree_num.FieldName = "TreeID"
        Me.G_tree_num.MinWidth = 17
        Me.G_tree_num.Name = "G_tree_num"
        Me.G_tree_num.OptionsColumn.AllowFocus = False
        Me.G_tree_num.OptionsColumn.AllowShowHide = False
        Me.G_tree_num.OptionsColumn.ReadOnly = True
        Me.G_tree_num.Width = 64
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
        Me.colSickNo.OptionsColumn.AllowFocus = False
        Me.colSickNo.OptionsColumn.ReadOnly = True
        Me.colSickNo.Width = 74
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
        Me.colSickName.OptionsColumn.AllowFocus = False
        Me.colSickName.OptionsColumn.ReadOnly = True
        Me.colSickName.Visible = True
        Me.colSickName.VisibleIndex = 8
        Me.colSickName.Width = 210
        '
        'G_pay_method
        '
        Me.G_pay_method.AppearanceCell.Options.UseTextOptions = True
        Me.G_pay_method.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_pay_method.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_pay_method.AppearanceHeader.Options.UseTextOptions = True
        Me.G_pay_method.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_pay_method.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_pay_method.Caption = "طريقة الدفع"
        Me.G_pay_method.FieldName = "PayMethod"
        Me.G_pay_method.MinWidth = 17
        Me.G_pay_method.Name = "G_pay_method"
        Me.G_pay_method.OptionsColumn.AllowFocus = False
        Me.G_pay_method.OptionsColumn.ReadOnly = True
        Me.G_pay_method.Visible = True
        Me.G_pay_method.VisibleIndex = 4
        Me.G_pay_method.Width = 74
        '
        'G_alsafy
        '
        Me.G_alsafy.AppearanceCell.Options.UseTextOptions = True
        Me.G_alsafy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alsafy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alsafy.AppearanceHeader.Options.UseTextOptions = True
        Me.G_alsafy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_alsafy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_alsafy.Caption = "الصافي"
        Me.G_alsafy.FieldName = "Alsafy"
        Me.G_alsafy.MinWidth = 17
        Me.G_alsafy.Name = "G_alsafy"
        Me.G_alsafy.OptionsColumn.AllowFocus = False
        Me.G_alsafy.OptionsColumn.ReadOnly = True
        Me.G_alsafy.Visible = True
        Me.G_alsafy.VisibleIndex = 3
        Me.G_alsafy.Width = 76
        '
        'colUserName
        '
        Me.colUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.Caption = "اسـم الـمـسـتـخـدم"
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.MinWidth = 17
        Me.colUserName.Name = "colUserName"
        Me.colUserName.OptionsColumn.AllowFocus = False
        Me.colUserName.OptionsColumn.ReadOnly = True
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 5
        Me.colUserName.Width = 90
        '
        'colSaveDate
        '
        Me.colSaveDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSaveDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSaveDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSaveDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSaveDate.Caption = "تاريخ الـفــاتـورة"
        Me.colSaveDate.FieldName = "SaveDate"
        Me.colSaveDate.MinWidth = 17
        Me.colSaveDate.Name = "colSaveDate"
        Me.colSaveDate.OptionsColumn.AllowFocus = False
        Me.colSaveDate.OptionsColumn.ReadOnly = True
        Me.colSaveDate.Visible = True
        Me.colSaveDate.VisibleIndex = 1
        Me.colSaveDate.Width = 79
        '
        'colEiadaName
        '
        Me.colEiadaName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEiadaName.Caption = "الـعـيـادة"
        Me.colEiadaName.FieldName = "EiadaName"
        Me.colEiadaName.MinWidth = 17
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        Me.colEiadaName.Visible = True
        Me.colEiadaName.VisibleIndex = 6
        Me.colEiadaName.Width = 106
        '
        'colDocName
        '
        Me.colDocName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.Caption = "اسـم الـطـبـيـب"
        Me.colDocName.FieldName = "DocName"
        Me.colDocName.MinWidth = 17
        Me.colDocName.Name = "colDocName"
        Me.colDocName.OptionsColumn.AllowFocus = False
        Me.colDocName.OptionsColumn.ReadOnly = True
        Me.colDocName.Visible = True
        Me.colDocName.VisibleIndex = 7
        Me.colDocName.Width = 137
        '
        'G_visit_type
        '
        Me.G_visit_type.AppearanceCell.Options.UseTextOptions = True
        Me.G_visit_type.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_visit_type.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_visit_type.AppearanceHeader.Options.UseTextOptions = True
        Me.G_visit_type.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_visit_type.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_visit_type.Caption = "نـوع الـفـاتـورة"
        Me.G_visit_type.FieldName = "VisitType"
        Me.G_visit_type.MinWidth = 17
        Me.G_visit_type.Name = "G_visit_type"
        Me.G_visit_type.OptionsColumn.AllowFocus = False
        Me.G_visit_type.OptionsColumn.ReadOnly = True
        Me.G_visit_type.Visible = True
        Me.G_visit_type.VisibleIndex = 2
        Me.G_visit_type.Width = 79
        '
        'FrmSearchFatKhedma
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(943, 609)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSearchFatKhedma"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الـبـحـث عـن فـاتـورة"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.To_Date.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.To_Date.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmb_fat_user.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents To_Date As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmb_fat_user As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_pay_method As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_alsafy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSaveDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_visit_type As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btn_view_item As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_tree_num As DevExpress.XtraGrid.Columns.GridColumn
End Class
