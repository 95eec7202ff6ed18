<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchFatora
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
        Me.pnlWorkspace = New DevExpress.XtraEditors.PanelControl()
        Me.BtnReport = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentStateName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlWorkspace.SuspendLayout()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlWorkspace
        '
        Me.pnlWorkspace.Controls.Add(Me.BtnRefresh)
        Me.pnlWorkspace.Controls.Add(Me.BtnReport)
        Me.pnlWorkspace.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlWorkspace.Name = "pnlWorkspace"
        Me.pnlWorkspace.Size = New System.Drawing.Size(780, 40)
        Me.pnlWorkspace.Visible = False
        '
        'BtnReport
        '
        Me.BtnReport.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnReport.Name = "BtnReport"
        Me.BtnReport.Size = New System.Drawing.Size(100, 40)
        Me.BtnReport.Text = "تـقـريـر الـحـركـة"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.Size = New System.Drawing.Size(80, 40)
        Me.BtnRefresh.Text = "تـحـديـث"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.ToDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.FromDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(780, 64)
        Me.GroupControl1.Text = "البحث عـن فـاتـورة"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(690, 34)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Text = "مـن تـاريـخ"
        '
        'FromDate
        '
        Me.FromDate.Location = New System.Drawing.Point(580, 31)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Size = New System.Drawing.Size(100, 22)
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(500, 34)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Text = "إلـى تـاريـخ"
        '
        'ToDate
        '
        Me.ToDate.Location = New System.Drawing.Point(390, 31)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Size = New System.Drawing.Size(100, 22)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.colDocumentType, Me.colDocumentNo, Me.colDocumentDate, Me.colTreeName, Me.colFatoraAlsafy, Me.colFatoraNote, Me.colDocumentStateName})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'columns
        '
        Me.colFatoraID.Caption = "الرقم الآلي"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        Me.colDocumentType.Caption = "الـدفـتـر"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentNo.Caption = "رقـم الـمـسـتـنـد"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 1
        Me.colDocumentDate.Caption = "الـتـاريـخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 2
        Me.colTreeName.Caption = "الـحـسـاب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 3
        Me.colFatoraAlsafy.Caption = "الـصـافـي"
        Me.colFatoraAlsafy.FieldName = "FatoraAlsafy"
        Me.colFatoraAlsafy.Name = "colFatoraAlsafy"
        Me.colFatoraAlsafy.Visible = True
        Me.colFatoraAlsafy.VisibleIndex = 4
        Me.colFatoraNote.Caption = "مـلاحـظـات"
        Me.colFatoraNote.FieldName = "FatoraNote"
        Me.colFatoraNote.Name = "colFatoraNote"
        Me.colFatoraNote.Visible = True
        Me.colFatoraNote.VisibleIndex = 5
        Me.colDocumentStateName.Caption = "الـحـالـة"
        Me.colDocumentStateName.FieldName = "DocumentStateName"
        Me.colDocumentStateName.Name = "colDocumentStateName"
        '
        'FrmSearchFatora
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 480)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.pnlWorkspace)
        Me.KeyPreview = True
        Me.Name = "FrmSearchFatora"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الـبـحـث عـن فـاتـورة"
        Me.pnlWorkspace.ResumeLayout(False)
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlWorkspace As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnReport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraAlsafy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentStateName As DevExpress.XtraGrid.Columns.GridColumn
End Class
