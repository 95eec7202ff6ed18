<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCrmPartySearch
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
        Me.LabelSearch = New DevExpress.XtraEditors.LabelControl()
        Me.SearchText = New DevExpress.XtraEditors.TextEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPhone = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Size = New System.Drawing.Size(700, 44)
        Me.PanelTop.Name = "PanelTop"
        '
        'LabelSearch
        '
        Me.LabelSearch.Location = New System.Drawing.Point(520, 14)
        Me.LabelSearch.Text = "بـحـث"
        Me.LabelSearch.Name = "LabelSearch"
        Me.PanelTop.Controls.Add(Me.LabelSearch)
        '
        'SearchText
        '
        Me.SearchText.Location = New System.Drawing.Point(12, 11)
        Me.SearchText.Size = New System.Drawing.Size(500, 22)
        Me.SearchText.Name = "SearchText"
        Me.PanelTop.Controls.Add(Me.SearchText)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colID, Me.colName, Me.colCity, Me.colPhone})
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.Name = "GridView1"
        '
        'colID
        '
        Me.colID.Caption = "الـرقـم"
        Me.colID.FieldName = "ID"
        Me.colID.Name = "colID"
        '
        'colName
        '
        Me.colName.Caption = "الاسـم"
        Me.colName.FieldName = "Name"
        Me.colName.Visible = True
        Me.colName.VisibleIndex = 0
        Me.colName.Name = "colName"
        '
        'colCity
        '
        Me.colCity.Caption = "الـمـديـنـة"
        Me.colCity.FieldName = "City"
        Me.colCity.Visible = True
        Me.colCity.VisibleIndex = 1
        Me.colCity.Name = "colCity"
        '
        'colPhone
        '
        Me.colPhone.Caption = "الـهـاتـف"
        Me.colPhone.FieldName = "Phone"
        Me.colPhone.Visible = True
        Me.colPhone.VisibleIndex = 2
        Me.colPhone.Name = "colPhone"
        '
        'FrmCrmPartySearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 460)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelTop)
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FrmCrmPartySearch"
        Me.Text = "الـبـحـث عـن عـمـيـل"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelSearch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPhone As DevExpress.XtraGrid.Columns.GridColumn
End Class
