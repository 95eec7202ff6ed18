<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmItemJardMemoSearch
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
        Me.PanelTop = New DevExpress.XtraEditors.PanelControl()
        Me.LabelScope = New DevExpress.XtraEditors.LabelControl()
        Me.SessionStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Size = New System.Drawing.Size(700, 44)
        Me.PanelTop.Name = "PanelTop"
        '
        'LabelScope
        '
        Me.LabelScope.Location = New System.Drawing.Point(470, 14)
        Me.LabelScope.Name = "LabelScope"
        Me.PanelTop.Controls.Add(Me.LabelScope)
        '
        'SessionStatus
        '
        Me.SessionStatus.Location = New System.Drawing.Point(340, 11)
        Me.SessionStatus.Size = New System.Drawing.Size(110, 22)
        Me.SessionStatus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SessionStatus.Name = "SessionStatus"
        Me.PanelTop.Controls.Add(Me.SessionStatus)
        '
        'FromDate
        '
        Me.FromDate.Location = New System.Drawing.Point(200, 11)
        Me.FromDate.Size = New System.Drawing.Size(120, 22)
        Me.FromDate.Name = "FromDate"
        Me.PanelTop.Controls.Add(Me.FromDate)
        '
        'ToDate
        '
        Me.ToDate.Location = New System.Drawing.Point(60, 11)
        Me.ToDate.Size = New System.Drawing.Size(120, 22)
        Me.ToDate.Name = "ToDate"
        Me.PanelTop.Controls.Add(Me.ToDate)
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        Me.GridControl1.Name = "GridControl1"
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.Name = "GridView1"
        '
        'FrmItemJardMemoSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 460)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelTop)
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FrmItemJardMemoSearch"
        Me.Text = "الـبـحـث عـن جـلـسـة جـرد"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelScope As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SessionStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
End Class
