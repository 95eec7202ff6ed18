<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmQuery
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQuery))
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.QueryText = New DevExpress.XtraEditors.MemoEdit()
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.HistoryPanel = New DevExpress.XtraEditors.SidePanel()
        Me.QueryHistoryCombo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShowInDataTable = New DevExpress.XtraEditors.ToggleSwitch()
        Me.BtnClearQuery = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExport = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.SideTop.SuspendLayout()
        CType(Me.QueryText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        Me.HistoryPanel.SuspendLayout()
        CType(Me.QueryHistoryCombo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowInDataTable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideTop
        '
        Me.SideTop.AllowResize = False
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.QueryText)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(1100, 190)
        Me.SideTop.TabIndex = 70
        '
        'QueryText
        '
        Me.QueryText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QueryText.Location = New System.Drawing.Point(0, 0)
        Me.QueryText.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.QueryText.Name = "QueryText"
        Me.QueryText.Properties.Appearance.Font = New System.Drawing.Font("Consolas", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QueryText.Properties.Appearance.Options.UseFont = True
        Me.QueryText.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.QueryText.Properties.WordWrap = False
        Me.QueryText.Size = New System.Drawing.Size(1100, 190)
        Me.QueryText.TabIndex = 0
        '
        'SideFill
        '
        Me.SideFill.AllowResize = False
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(0, 190)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(1100, 404)
        Me.SideFill.TabIndex = 71
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(1100, 404)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.DetailHeight = 268
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsView.ColumnAutoWidth = False
        Me.GridView1.OptionsView.RowAutoHeight = True
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.HistoryPanel)
        Me.GroupControl2.Controls.Add(Me.ShowInDataTable)
        Me.GroupControl2.Controls.Add(Me.BtnClearQuery)
        Me.GroupControl2.Controls.Add(Me.BtnExport)
        Me.GroupControl2.Controls.Add(Me.BtnPrint)
        Me.GroupControl2.Controls.Add(Me.btn_ok)
        Me.GroupControl2.Controls.Add(Me.btn_cancel)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupControl2.Location = New System.Drawing.Point(0, 594)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(1100, 56)
        Me.GroupControl2.TabIndex = 72
        '
        'HistoryPanel
        '
        Me.HistoryPanel.AllowResize = False
        Me.HistoryPanel.BorderThickness = 0
        Me.HistoryPanel.Controls.Add(Me.QueryHistoryCombo)
        Me.HistoryPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HistoryPanel.Location = New System.Drawing.Point(60, 0)
        Me.HistoryPanel.Name = "HistoryPanel"
        Me.HistoryPanel.Padding = New System.Windows.Forms.Padding(8, 12, 8, 12)
        Me.HistoryPanel.Size = New System.Drawing.Size(669, 56)
        Me.HistoryPanel.TabIndex = 7
        '
        'QueryHistoryCombo
        '
        Me.QueryHistoryCombo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QueryHistoryCombo.Location = New System.Drawing.Point(8, 12)
        Me.QueryHistoryCombo.Name = "QueryHistoryCombo"
        Me.QueryHistoryCombo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QueryHistoryCombo.Properties.Appearance.Options.UseFont = True
        Me.QueryHistoryCombo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.QueryHistoryCombo.Properties.NullText = "آخر الاستعلامات"
        Me.QueryHistoryCombo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.QueryHistoryCombo.Size = New System.Drawing.Size(653, 24)
        Me.QueryHistoryCombo.TabIndex = 0
        Me.QueryHistoryCombo.ToolTip = "آخر الاستعلامات في هذه النافذة"
        '
        'ShowInDataTable
        '
        Me.ShowInDataTable.Dock = System.Windows.Forms.DockStyle.Right
        Me.ShowInDataTable.Location = New System.Drawing.Point(729, 0)
        Me.ShowInDataTable.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShowInDataTable.Name = "ShowInDataTable"
        Me.ShowInDataTable.Properties.OffText = "DataTable"
        Me.ShowInDataTable.Properties.OnText = "DataTable"
        Me.ShowInDataTable.Size = New System.Drawing.Size(120, 56)
        Me.ShowInDataTable.TabIndex = 3
        '
        'BtnClearQuery
        '
        Me.BtnClearQuery.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.BtnClearQuery.Appearance.Options.UseFont = True
        Me.BtnClearQuery.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnClearQuery.Location = New System.Drawing.Point(849, 0)
        Me.BtnClearQuery.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnClearQuery.Name = "BtnClearQuery"
        Me.BtnClearQuery.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClearQuery.Size = New System.Drawing.Size(70, 56)
        Me.BtnClearQuery.TabIndex = 5
        Me.BtnClearQuery.TabStop = False
        Me.BtnClearQuery.Text = "Clear"
        Me.BtnClearQuery.ToolTip = "مسح الاستعلام"
        '
        'BtnExport
        '
        Me.BtnExport.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.BtnExport.Appearance.Options.UseFont = True
        Me.BtnExport.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnExport.Location = New System.Drawing.Point(919, 0)
        Me.BtnExport.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExport.Size = New System.Drawing.Size(70, 56)
        Me.BtnExport.TabIndex = 4
        Me.BtnExport.TabStop = False
        Me.BtnExport.Text = "Export"
        Me.BtnExport.ToolTip = "تصدير Excel أو CSV"
        '
        'btn_ok
        '
        Me.btn_ok.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ok.Appearance.Options.UseFont = True
        Me.btn_ok.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btn_ok.Dock = System.Windows.Forms.DockStyle.Right
        Me.btn_ok.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btn_ok.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_ok.ImageOptions.SvgImage = CType(resources.GetObject("btn_ok.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_ok.Location = New System.Drawing.Point(1040, 0)
        Me.btn_ok.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_ok.Size = New System.Drawing.Size(60, 56)
        Me.btn_ok.TabIndex = 0
        Me.btn_ok.ToolTip = "Execute (F5 / Ctrl+Enter)"
        '
        'btn_cancel
        '
        Me.btn_cancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.btn_cancel.Appearance.Options.UseFont = True
        Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_cancel.Dock = System.Windows.Forms.DockStyle.Left
        Me.btn_cancel.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btn_cancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_cancel.ImageOptions.SvgImage = CType(resources.GetObject("btn_cancel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_cancel.Location = New System.Drawing.Point(0, 0)
        Me.btn_cancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_cancel.Size = New System.Drawing.Size(60, 56)
        Me.btn_cancel.TabIndex = 2
        Me.btn_cancel.TabStop = False
        Me.btn_cancel.ToolTip = "Exit"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(989, 0)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 56)
        Me.BtnPrint.TabIndex = 6
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'FrmQuery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn_cancel
        Me.ClientSize = New System.Drawing.Size(1100, 650)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideTop)
        Me.Controls.Add(Me.GroupControl2)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(900, 520)
        Me.Name = "FrmQuery"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Query Form"
        Me.SideTop.ResumeLayout(False)
        CType(Me.QueryText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.HistoryPanel.ResumeLayout(False)
        CType(Me.QueryHistoryCombo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowInDataTable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SideTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents QueryText As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ShowInDataTable As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClearQuery As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents QueryHistoryCombo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents HistoryPanel As DevExpress.XtraEditors.SidePanel
End Class
