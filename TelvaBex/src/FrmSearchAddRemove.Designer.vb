<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchAddRemove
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSearchAddRemove))
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel
        Me.SidePanel2 = New DevExpress.XtraEditors.SidePanel
        Me.SidePanel3 = New DevExpress.XtraEditors.SidePanel
        Me.SidePanel4 = New DevExpress.XtraEditors.SidePanel
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl
        Me.TxtSearch = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl
        Me.BtnAdd = New DevExpress.XtraEditors.SimpleButton
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridNo = New DevExpress.XtraGrid.Columns.GridColumn
        Me.GridIndix = New DevExpress.XtraGrid.Columns.GridColumn
        Me.GridName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCol5 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCol6 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.GridDel = New DevExpress.XtraGrid.Columns.GridColumn
        Me.SideBottom2 = New DevExpress.XtraEditors.SidePanel
        Me.SideTop2 = New DevExpress.XtraEditors.SidePanel
        Me.SidePanel4.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.TxtSearch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SidePanel1
        '
        Me.SidePanel1.AllowResize = False
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel1.Location = New System.Drawing.Point(439, 2)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(3, 277)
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
        Me.SidePanel2.Size = New System.Drawing.Size(3, 277)
        Me.SidePanel2.TabIndex = 66
        '
        'SidePanel3
        '
        Me.SidePanel3.AllowResize = False
        Me.SidePanel3.BorderThickness = 0
        Me.SidePanel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel3.Location = New System.Drawing.Point(3, 244)
        Me.SidePanel3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel3.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SidePanel3.Name = "SidePanel3"
        Me.SidePanel3.Size = New System.Drawing.Size(436, 2)
        Me.SidePanel3.TabIndex = 65
        '
        'SidePanel4
        '
        Me.SidePanel4.AllowResize = False
        Me.SidePanel4.BorderThickness = 0
        Me.SidePanel4.Controls.Add(Me.GroupControl2)
        Me.SidePanel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel4.Location = New System.Drawing.Point(3, 246)
        Me.SidePanel4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel4.Name = "SidePanel4"
        Me.SidePanel4.Size = New System.Drawing.Size(436, 33)
        Me.SidePanel4.TabIndex = 64
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.TxtSearch)
        Me.GroupControl2.Controls.Add(Me.LabelControl12)
        Me.GroupControl2.Controls.Add(Me.BtnAdd)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(436, 33)
        Me.GroupControl2.TabIndex = 63
        '
        'TxtSearch
        '
        Me.TxtSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSearch.EditValue = ""
        Me.TxtSearch.Location = New System.Drawing.Point(78, 0)
        Me.TxtSearch.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TxtSearch.Name = "TxtSearch"
        Me.TxtSearch.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtSearch.Properties.Appearance.Options.UseFont = True
        Me.TxtSearch.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSearch.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.TxtSearch.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSearch.Properties.AutoHeight = False
        Me.TxtSearch.Size = New System.Drawing.Size(305, 33)
        Me.TxtSearch.TabIndex = 136
        Me.TxtSearch.TabStop = False
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl12.Appearance.Options.UseFont = True
        Me.LabelControl12.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl12.Dock = System.Windows.Forms.DockStyle.Right
        Me.LabelControl12.Location = New System.Drawing.Point(383, 0)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(53, 33)
        Me.LabelControl12.TabIndex = 139
        Me.LabelControl12.Text = "الـبـحـث :"
        '
        'BtnAdd
        '
        Me.BtnAdd.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnAdd.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnAdd.ImageOptions.Image = CType(resources.GetObject("BtnAdd.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAdd.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnAdd.Location = New System.Drawing.Point(39, 0)
        Me.BtnAdd.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAdd.Size = New System.Drawing.Size(39, 33)
        Me.BtnAdd.TabIndex = 166
        Me.BtnAdd.TabStop = False
        Me.BtnAdd.ToolTip = "Add To List"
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
        Me.GridControl1.Size = New System.Drawing.Size(436, 242)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridNo, Me.GridIndix, Me.GridName, Me.colCol5, Me.colCol6, Me.GridDel})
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
        'GridNo
        '
        Me.GridNo.AppearanceCell.Options.UseTextOptions = True
        Me.GridNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridNo.AppearanceHeader.Options.UseTextOptions = True
        Me.GridNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridNo.Caption = "no"
        Me.GridNo.FieldName = "no"
        Me.GridNo.MinWidth = 16
        Me.GridNo.Name = "GridNo"
        Me.GridNo.OptionsColumn.AllowFocus = False
        Me.GridNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridNo.OptionsColumn.AllowMove = False
        Me.GridNo.OptionsColumn.AllowShowHide = False
        Me.GridNo.OptionsColumn.ReadOnly = True
        Me.GridNo.Width = 64
        '
        'GridIndix
        '
        Me.GridIndix.AppearanceCell.Options.UseTextOptions = True
        Me.GridIndix.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridIndix.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridIndix.AppearanceHeader.Options.UseTextOptions = True
        Me.GridIndix.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridIndix.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridIndix.Caption = "ت.م"
        Me.GridIndix.FieldName = "i"
        Me.GridIndix.MinWidth = 17
        Me.GridIndix.Name = "GridIndix"
        Me.GridIndix.OptionsColumn.AllowFocus = False
        Me.GridIndix.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridIndix.OptionsColumn.AllowMove = False
        Me.GridIndix.OptionsColumn.AllowShowHide = False
        Me.GridIndix.OptionsColumn.ReadOnly = True
        Me.GridIndix.Visible = True
        Me.GridIndix.VisibleIndex = 0
        Me.GridIndix.Width = 38
        '
        'GridName
        '
        Me.GridName.AppearanceCell.Options.UseTextOptions = True
        Me.GridName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridName.AppearanceHeader.Options.UseTextOptions = True
        Me.GridName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridName.Caption = "الإسـم"
        Me.GridName.FieldName = "name"
        Me.GridName.MinWidth = 16
        Me.GridName.Name = "GridName"
        Me.GridName.OptionsColumn.AllowFocus = False
        Me.GridName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridName.OptionsColumn.AllowMove = False
        Me.GridName.OptionsColumn.AllowShowHide = False
        Me.GridName.OptionsColumn.ReadOnly = True
        Me.GridName.Visible = True
        Me.GridName.VisibleIndex = 1
        Me.GridName.Width = 312
        '
        'colCol5
        '
        Me.colCol5.AppearanceCell.Options.UseTextOptions = True
        Me.colCol5.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCol5.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCol5.AppearanceHeader.Options.UseTextOptions = True
        Me.colCol5.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCol5.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCol5.Caption = "Col5"
        Me.colCol5.FieldName = "Col5"
        Me.colCol5.Name = "colCol5"
        Me.colCol5.OptionsColumn.AllowFocus = False
        Me.colCol5.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCol5.OptionsColumn.AllowMove = False
        Me.colCol5.OptionsColumn.AllowShowHide = False
        Me.colCol5.OptionsColumn.ReadOnly = True
        '
        'colCol6
        '
        Me.colCol6.AppearanceCell.Options.UseTextOptions = True
        Me.colCol6.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCol6.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCol6.AppearanceHeader.Options.UseTextOptions = True
        Me.colCol6.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCol6.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCol6.Caption = "Col6"
        Me.colCol6.FieldName = "Col6"
        Me.colCol6.Name = "colCol6"
        Me.colCol6.OptionsColumn.AllowFocus = False
        Me.colCol6.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCol6.OptionsColumn.AllowMove = False
        Me.colCol6.OptionsColumn.AllowShowHide = False
        Me.colCol6.OptionsColumn.ReadOnly = True
        '
        'GridDel
        '
        Me.GridDel.Caption = "Del"
        Me.GridDel.FieldName = "Del"
        Me.GridDel.Name = "GridDel"
        Me.GridDel.OptionsColumn.AllowFocus = False
        Me.GridDel.OptionsColumn.AllowShowHide = False
        '
        'SideBottom2
        '
        Me.SideBottom2.AllowResize = False
        Me.SideBottom2.BorderThickness = 0
        Me.SideBottom2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom2.Location = New System.Drawing.Point(0, 279)
        Me.SideBottom2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom2.Name = "SideBottom2"
        Me.SideBottom2.Size = New System.Drawing.Size(442, 2)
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
        Me.SideTop2.Size = New System.Drawing.Size(442, 2)
        Me.SideTop2.TabIndex = 70
        '
        'FrmSearchAddRemove
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 281)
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
        Me.Name = "FrmSearchAddRemove"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الـبـحـث"
        Me.SidePanel4.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.TxtSearch.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents GridNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtSearch As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SideBottom2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideTop2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridIndix As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridDel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCol5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCol6 As DevExpress.XtraGrid.Columns.GridColumn
End Class
