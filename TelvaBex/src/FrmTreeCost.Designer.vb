<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTreeCost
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeCost))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.TextEdit()
        Me.HideTreeCost = New DevExpress.XtraEditors.CheckEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colTreeCostID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCostNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHideTreeCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BtnArsheef)
        Me.GroupControl1.Controls.Add(Me.BtnSave)
        Me.GroupControl1.Controls.Add(Me.BtnNew)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.HideTreeCost)
        Me.GroupControl1.Controls.Add(Me.TreeCostName)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.TreeCostNo)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(560, 100)
        Me.GroupControl1.Text = "مـركـز الـتـكـلـفـة"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(480, 32)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Text = "الـرقـم"
        '
        'TreeCostNo
        '
        Me.TreeCostNo.Location = New System.Drawing.Point(370, 29)
        Me.TreeCostNo.Name = "TreeCostNo"
        Me.TreeCostNo.Size = New System.Drawing.Size(100, 22)
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(300, 32)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Text = "الاسـم"
        '
        'TreeCostName
        '
        Me.TreeCostName.Location = New System.Drawing.Point(90, 29)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Size = New System.Drawing.Size(200, 22)
        '
        'HideTreeCost
        '
        Me.HideTreeCost.Location = New System.Drawing.Point(370, 60)
        Me.HideTreeCost.Name = "HideTreeCost"
        Me.HideTreeCost.Properties.Caption = "مـخـفـي"
        Me.HideTreeCost.Size = New System.Drawing.Size(100, 22)
        '
        'TreeCostID
        '
        Me.TreeCostID.Location = New System.Drawing.Point(10, 29)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(70, 22)
        '
        'BtnNew
        '
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(250, 60)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.Size = New System.Drawing.Size(90, 28)
        Me.BtnNew.Text = "جـديـد"
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(150, 60)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(90, 28)
        Me.BtnSave.Text = "حـفـظ"
        '
        'BtnArsheef
        '
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(50, 60)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.Size = New System.Drawing.Size(90, 28)
        Me.BtnArsheef.Text = "الأرشـيـف"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colTreeCostID, Me.colTreeCostNo, Me.colTreeCostName, Me.colHideTreeCost})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'columns
        '
        Me.colTreeCostID.Caption = "الرقم الآلي"
        Me.colTreeCostID.FieldName = "TreeCostID"
        Me.colTreeCostID.Name = "colTreeCostID"
        Me.colTreeCostNo.Caption = "الـرقـم"
        Me.colTreeCostNo.FieldName = "TreeCostNo"
        Me.colTreeCostNo.Name = "colTreeCostNo"
        Me.colTreeCostNo.Visible = True
        Me.colTreeCostNo.VisibleIndex = 0
        Me.colTreeCostName.Caption = "مـركـز الـتـكـلـفـة"
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.Visible = True
        Me.colTreeCostName.VisibleIndex = 1
        Me.colHideTreeCost.Caption = "مـخـفـي"
        Me.colHideTreeCost.FieldName = "HideTreeCost"
        Me.colHideTreeCost.Name = "colHideTreeCost"
        '
        'FrmTreeCost
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 460)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.KeyPreview = True
        Me.Name = "FrmTreeCost"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "مـراكـز الـتـكـلـفـة"
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HideTreeCost As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colTreeCostID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeCostNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeCostName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHideTreeCost As DevExpress.XtraGrid.Columns.GridColumn
End Class
