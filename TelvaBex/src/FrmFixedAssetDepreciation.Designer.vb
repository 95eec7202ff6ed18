<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFixedAssetDepreciation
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
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelYear = New DevExpress.XtraEditors.LabelControl()
        Me.YearNo = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelMonth = New DevExpress.XtraEditors.LabelControl()
        Me.MonthNo = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelNote = New DevExpress.XtraEditors.LabelControl()
        Me.DepNote = New DevExpress.XtraEditors.TextEdit()
        Me.BtnPreview = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPost = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Size = New System.Drawing.Size(820, 70)
        Me.GroupControl1.Text = "إهـلاك الأصـول الـشـهـري"
        Me.GroupControl1.Name = "GroupControl1"
        '
        'LabelYear
        '
        Me.LabelYear.Location = New System.Drawing.Point(760, 36)
        Me.LabelYear.Text = "الـسـنـة"
        Me.LabelYear.Name = "LabelYear"
        Me.GroupControl1.Controls.Add(Me.LabelYear)
        '
        'YearNo
        '
        Me.YearNo.Location = New System.Drawing.Point(670, 33)
        Me.YearNo.Size = New System.Drawing.Size(80, 22)
        Me.YearNo.Properties.MinValue = 2000
        Me.YearNo.Properties.MaxValue = 2100
        Me.YearNo.Name = "YearNo"
        Me.GroupControl1.Controls.Add(Me.YearNo)
        '
        'LabelMonth
        '
        Me.LabelMonth.Location = New System.Drawing.Point(620, 36)
        Me.LabelMonth.Text = "الـشـهـر"
        Me.LabelMonth.Name = "LabelMonth"
        Me.GroupControl1.Controls.Add(Me.LabelMonth)
        '
        'MonthNo
        '
        Me.MonthNo.Location = New System.Drawing.Point(550, 33)
        Me.MonthNo.Size = New System.Drawing.Size(60, 22)
        Me.MonthNo.Properties.MinValue = 1
        Me.MonthNo.Properties.MaxValue = 12
        Me.MonthNo.Name = "MonthNo"
        Me.GroupControl1.Controls.Add(Me.MonthNo)
        '
        'LabelNote
        '
        Me.LabelNote.Location = New System.Drawing.Point(500, 36)
        Me.LabelNote.Text = "الـبـيـان"
        Me.LabelNote.Name = "LabelNote"
        Me.GroupControl1.Controls.Add(Me.LabelNote)
        '
        'DepNote
        '
        Me.DepNote.Location = New System.Drawing.Point(330, 33)
        Me.DepNote.Size = New System.Drawing.Size(160, 22)
        Me.DepNote.Name = "DepNote"
        Me.GroupControl1.Controls.Add(Me.DepNote)
        '
        'BtnPreview
        '
        Me.BtnPreview.Location = New System.Drawing.Point(230, 30)
        Me.BtnPreview.Size = New System.Drawing.Size(95, 28)
        Me.BtnPreview.Text = "مـعـايـنـة"
        Me.BtnPreview.Name = "BtnPreview"
        Me.GroupControl1.Controls.Add(Me.BtnPreview)
        '
        'BtnPost
        '
        Me.BtnPost.Location = New System.Drawing.Point(125, 30)
        Me.BtnPost.Size = New System.Drawing.Size(95, 28)
        Me.BtnPost.Text = "تـرحـيـل"
        Me.BtnPost.Enabled = False
        Me.BtnPost.Name = "BtnPost"
        Me.GroupControl1.Controls.Add(Me.BtnPost)
        '
        'BtnPrint
        '
        Me.BtnPrint.Location = New System.Drawing.Point(20, 30)
        Me.BtnPrint.Size = New System.Drawing.Size(95, 28)
        Me.BtnPrint.Text = "طـبـاعـة"
        Me.BtnPrint.Name = "BtnPrint"
        Me.GroupControl1.Controls.Add(Me.BtnPrint)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.SplitterDistance = 180
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        Me.GridControl2.Name = "GridControl2"
        Me.SplitContainer1.Panel1.Controls.Add(Me.GridControl2)
        '
        'GridView2
        '
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.OptionsBehavior.Editable = False
        Me.GridView2.OptionsView.ShowAutoFilterRow = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        Me.GridView2.Name = "GridView2"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        Me.GridControl1.Name = "GridControl1"
        Me.SplitContainer1.Panel2.Controls.Add(Me.GridControl1)
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.Name = "GridView1"
        '
        'FrmFixedAssetDepreciation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 520)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.GroupControl1)
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FrmFixedAssetDepreciation"
        Me.Text = "إهـلاك الأصـول الـثـابـتـة"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelYear As DevExpress.XtraEditors.LabelControl
    Friend WithEvents YearNo As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelMonth As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MonthNo As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DepNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnPreview As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPost As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
End Class
