<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSearchPres
    Inherits DevExpress.XtraEditors.XtraForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSearchPres))
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel2 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel3 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel4 = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.btn_add_med = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.Txt_Search = New DevExpress.XtraEditors.TextEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_i = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideBottom2 = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop2 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel4.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.Txt_Search.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SidePanel1
        '
        Me.SidePanel1.AllowResize = False
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel1.Location = New System.Drawing.Point(395, 2)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(3, 264)
        Me.SidePanel1.TabIndex = 67
        '
        'SidePanel2
        '
        Me.SidePanel2.AllowResize = False
        Me.SidePanel2.BorderThickness = 0
        Me.SidePanel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanel2.Location = New System.Drawing.Point(0, 2)
        Me.SidePanel2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel2.Name = "SidePanel2"
        Me.SidePanel2.Size = New System.Drawing.Size(3, 264)
        Me.SidePanel2.TabIndex = 66
        '
        'SidePanel3
        '
        Me.SidePanel3.AllowResize = False
        Me.SidePanel3.BorderThickness = 0
        Me.SidePanel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel3.Location = New System.Drawing.Point(3, 233)
        Me.SidePanel3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel3.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SidePanel3.Name = "SidePanel3"
        Me.SidePanel3.Size = New System.Drawing.Size(392, 2)
        Me.SidePanel3.TabIndex = 65
        '
        'SidePanel4
        '
        Me.SidePanel4.AllowResize = False
        Me.SidePanel4.BorderThickness = 0
        Me.SidePanel4.Controls.Add(Me.GroupControl2)
        Me.SidePanel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel4.Location = New System.Drawing.Point(3, 235)
        Me.SidePanel4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel4.Name = "SidePanel4"
        Me.SidePanel4.Size = New System.Drawing.Size(392, 31)
        Me.SidePanel4.TabIndex = 64
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.btn_add_med)
        Me.GroupControl2.Controls.Add(Me.btn_cancel)
        Me.GroupControl2.Controls.Add(Me.LabelControl12)
        Me.GroupControl2.Controls.Add(Me.Txt_Search)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(392, 31)
        Me.GroupControl2.TabIndex = 63
        '
        'btn_add_med
        '
        Me.btn_add_med.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_add_med.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_add_med.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_add_med.ImageOptions.SvgImage = CType(resources.GetObject("btn_add_med.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_add_med.Location = New System.Drawing.Point(292, 0)
        Me.btn_add_med.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_add_med.Name = "btn_add_med"
        Me.btn_add_med.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_add_med.Size = New System.Drawing.Size(40, 31)
        Me.btn_add_med.TabIndex = 166
        Me.btn_add_med.TabStop = False
        Me.btn_add_med.ToolTip = "Add To List"
        '
        'btn_cancel
        '
        Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_cancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_cancel.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.btn_cancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_cancel.ImageOptions.SvgImage = CType(resources.GetObject("btn_cancel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_cancel.Location = New System.Drawing.Point(332, 0)
        Me.btn_cancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_cancel.Size = New System.Drawing.Size(60, 31)
        Me.btn_cancel.TabIndex = 165
        Me.btn_cancel.TabStop = False
        Me.btn_cancel.ToolTip = "Close (ESC)"
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl12.Appearance.Options.UseFont = True
        Me.LabelControl12.Location = New System.Drawing.Point(8, 7)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(42, 17)
        Me.LabelControl12.TabIndex = 139
        Me.LabelControl12.Text = "Search:"
        '
        'Txt_Search
        '
        Me.Txt_Search.EditValue = ""
        Me.Txt_Search.Location = New System.Drawing.Point(56, 5)
        Me.Txt_Search.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Txt_Search.Name = "Txt_Search"
        Me.Txt_Search.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.Txt_Search.Properties.Appearance.Options.UseFont = True
        Me.Txt_Search.Properties.Appearance.Options.UseTextOptions = True
        Me.Txt_Search.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.Txt_Search.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Txt_Search.Size = New System.Drawing.Size(230, 20)
        Me.Txt_Search.TabIndex = 136
        Me.Txt_Search.TabStop = False
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(3, 2)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(392, 231)
        Me.GridControl1.TabIndex = 68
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_no, Me.G_i, Me.G_name})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'G_no
        '
        Me.G_no.AppearanceCell.Options.UseTextOptions = True
        Me.G_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_no.AppearanceHeader.Options.UseTextOptions = True
        Me.G_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_no.Caption = "no"
        Me.G_no.FieldName = "no"
        Me.G_no.MinWidth = 16
        Me.G_no.Name = "G_no"
        Me.G_no.OptionsColumn.AllowFocus = False
        Me.G_no.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.G_no.OptionsColumn.AllowMove = False
        Me.G_no.OptionsColumn.AllowShowHide = False
        Me.G_no.OptionsColumn.ReadOnly = True
        Me.G_no.Width = 64
        '
        'G_i
        '
        Me.G_i.AppearanceCell.Options.UseTextOptions = True
        Me.G_i.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_i.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_i.AppearanceHeader.Options.UseTextOptions = True
        Me.G_i.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_i.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_i.Caption = "NS."
        Me.G_i.FieldName = "i"
        Me.G_i.MinWidth = 17
        Me.G_i.Name = "G_i"
        Me.G_i.OptionsColumn.AllowFocus = False
        Me.G_i.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.G_i.OptionsColumn.AllowMove = False
        Me.G_i.OptionsColumn.AllowShowHide = False
        Me.G_i.OptionsColumn.ReadOnly = True
        Me.G_i.Visible = True
        Me.G_i.VisibleIndex = 0
        Me.G_i.Width = 39
        '
        'G_name
        '
        Me.G_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_name.Caption = "name"
        Me.G_name.FieldName = "name"
        Me.G_name.MinWidth = 16
        Me.G_name.Name = "G_name"
        Me.G_name.OptionsColumn.AllowFocus = False
        Me.G_name.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.G_name.OptionsColumn.AllowMove = False
        Me.G_name.OptionsColumn.AllowShowHide = False
        Me.G_name.OptionsColumn.ReadOnly = True
        Me.G_name.Visible = True
        Me.G_name.VisibleIndex = 1
        Me.G_name.Width = 489
        '
        'SideBottom2
        '
        Me.SideBottom2.AllowResize = False
        Me.SideBottom2.BorderThickness = 0
        Me.SideBottom2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom2.Location = New System.Drawing.Point(0, 266)
        Me.SideBottom2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom2.Name = "SideBottom2"
        Me.SideBottom2.Size = New System.Drawing.Size(398, 2)
        Me.SideBottom2.TabIndex = 69
        '
        'SideTop2
        '
        Me.SideTop2.AllowResize = False
        Me.SideTop2.BorderThickness = 0
        Me.SideTop2.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop2.Location = New System.Drawing.Point(0, 0)
        Me.SideTop2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop2.Name = "SideTop2"
        Me.SideTop2.Size = New System.Drawing.Size(398, 2)
        Me.SideTop2.TabIndex = 70
        '
        'FrmSearchPres
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn_cancel
        Me.ClientSize = New System.Drawing.Size(398, 268)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanel3)
        Me.Controls.Add(Me.SidePanel4)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.SidePanel2)
        Me.Controls.Add(Me.SideBottom2)
        Me.Controls.Add(Me.SideTop2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSearchPres"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Search Medication"
        Me.SidePanel4.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.Txt_Search.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel3 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel4 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_no As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Txt_Search As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SideBottom2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideTop2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents G_i As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btn_add_med As DevExpress.XtraEditors.SimpleButton
End Class
