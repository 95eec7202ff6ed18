<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSearch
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
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel2 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel3 = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom2 = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop2 = New DevExpress.XtraEditors.SidePanel()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIndix = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCol5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCol6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCol7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SidePanel1
        '
        Me.SidePanel1.AllowResize = False
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel1.Location = New System.Drawing.Point(432, 2)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(3, 260)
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
        Me.SidePanel2.Size = New System.Drawing.Size(3, 260)
        Me.SidePanel2.TabIndex = 66
        '
        'SidePanel3
        '
        Me.SidePanel3.AllowResize = False
        Me.SidePanel3.BorderThickness = 0
        Me.SidePanel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel3.Location = New System.Drawing.Point(3, 260)
        Me.SidePanel3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel3.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SidePanel3.Name = "SidePanel3"
        Me.SidePanel3.Size = New System.Drawing.Size(429, 2)
        Me.SidePanel3.TabIndex = 65
        '
        'SideBottom2
        '
        Me.SideBottom2.AllowResize = False
        Me.SideBottom2.BorderThickness = 0
        Me.SideBottom2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom2.Location = New System.Drawing.Point(0, 262)
        Me.SideBottom2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom2.Name = "SideBottom2"
        Me.SideBottom2.Size = New System.Drawing.Size(435, 2)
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
        Me.SideTop2.Size = New System.Drawing.Size(435, 2)
        Me.SideTop2.TabIndex = 70
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumber, Me.colIndix, Me.colNo, Me.colName, Me.colCol5, Me.colCol6, Me.colCol7})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsFind.FindNullPrompt = "أدخل الرقـم أو الاسـم للـبـحـث..."
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.MinWidth = 16
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.AllowFocus = False
        Me.colIDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.colIDNumber.OptionsColumn.AllowMove = False
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.Width = 64
        '
        'colIndix
        '
        Me.colIndix.AppearanceCell.Options.UseTextOptions = True
        Me.colIndix.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIndix.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIndix.AppearanceHeader.Options.UseTextOptions = True
        Me.colIndix.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIndix.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIndix.Caption = "ت.م"
        Me.colIndix.FieldName = "i"
        Me.colIndix.MinWidth = 16
        Me.colIndix.Name = "colIndix"
        Me.colIndix.OptionsColumn.AllowFocus = False
        Me.colIndix.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.colIndix.OptionsColumn.AllowMove = False
        Me.colIndix.OptionsColumn.AllowShowHide = False
        Me.colIndix.Visible = True
        Me.colIndix.VisibleIndex = 0
        Me.colIndix.Width = 37
        '
        'colNo
        '
        Me.colNo.AppearanceCell.Options.UseTextOptions = True
        Me.colNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNo.Caption = "الـرقم"
        Me.colNo.FieldName = "no"
        Me.colNo.MinWidth = 17
        Me.colNo.Name = "colNo"
        Me.colNo.OptionsColumn.AllowFocus = False
        Me.colNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.colNo.OptionsColumn.AllowMove = False
        Me.colNo.OptionsColumn.AllowShowHide = False
        Me.colNo.Width = 64
        '
        'colName
        '
        Me.colName.AppearanceCell.Options.UseTextOptions = True
        Me.colName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colName.AppearanceHeader.Options.UseTextOptions = True
        Me.colName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colName.Caption = "الاسـم"
        Me.colName.FieldName = "name"
        Me.colName.MinWidth = 16
        Me.colName.Name = "colName"
        Me.colName.OptionsColumn.AllowFocus = False
        Me.colName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.colName.OptionsColumn.AllowMove = False
        Me.colName.OptionsColumn.AllowShowHide = False
        Me.colName.Visible = True
        Me.colName.VisibleIndex = 1
        Me.colName.Width = 153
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
        Me.colCol5.MinWidth = 17
        Me.colCol5.Name = "colCol5"
        Me.colCol5.OptionsColumn.AllowFocus = False
        Me.colCol5.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.colCol5.OptionsColumn.AllowMove = False
        Me.colCol5.OptionsColumn.AllowShowHide = False
        Me.colCol5.Width = 81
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
        Me.colCol6.MinWidth = 17
        Me.colCol6.Name = "colCol6"
        Me.colCol6.OptionsColumn.AllowFocus = False
        Me.colCol6.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.colCol6.OptionsColumn.AllowMove = False
        Me.colCol6.OptionsColumn.AllowShowHide = False
        Me.colCol6.Width = 63
        '
        'colCol7
        '
        Me.colCol7.AppearanceCell.Options.UseTextOptions = True
        Me.colCol7.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCol7.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCol7.AppearanceHeader.Options.UseTextOptions = True
        Me.colCol7.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCol7.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCol7.Caption = "Col7"
        Me.colCol7.FieldName = "Col7"
        Me.colCol7.MinWidth = 17
        Me.colCol7.Name = "colCol7"
        Me.colCol7.OptionsColumn.AllowFocus = False
        Me.colCol7.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        Me.colCol7.OptionsColumn.AllowMove = False
        Me.colCol7.OptionsColumn.AllowShowHide = False
        Me.colCol7.Width = 64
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
        Me.GridControl1.Size = New System.Drawing.Size(429, 258)
        Me.GridControl1.TabIndex = 68
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'btn_cancel
        '
        Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_cancel.Location = New System.Drawing.Point(315, 200)
        Me.btn_cancel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(64, 18)
        Me.btn_cancel.TabIndex = 71
        Me.btn_cancel.Text = "btn_cancel"
        '
        'FrmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn_cancel
        Me.ClientSize = New System.Drawing.Size(435, 264)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanel3)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.SidePanel2)
        Me.Controls.Add(Me.SideBottom2)
        Me.Controls.Add(Me.SideTop2)
        Me.Controls.Add(Me.btn_cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSearch"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الـبـحـث "
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel3 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideTop2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents colCol5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colIndix As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCol6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCol7 As DevExpress.XtraGrid.Columns.GridColumn
End Class
