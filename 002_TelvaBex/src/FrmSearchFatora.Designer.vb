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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlWorkspaceCommands = New System.Windows.Forms.FlowLayoutPanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraNote = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlWorkspaceCommands
        '
        Me.pnlWorkspaceCommands.AutoSize = True
        Me.pnlWorkspaceCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlWorkspaceCommands.Name = "pnlWorkspaceCommands"
        Me.pnlWorkspaceCommands.Padding = New System.Windows.Forms.Padding(4)
        Me.pnlWorkspaceCommands.Visible = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.FromDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.ToDate)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(780, 62)
        Me.GroupControl1.Text = "بحث الفواتير"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(700, 34)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Text = "من تاريخ"
        '
        'FromDate
        '
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(590, 31)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Size = New System.Drawing.Size(100, 22)
        Me.FromDate.TabIndex = 0
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(530, 34)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Text = "إلى تاريخ"
        '
        'ToDate
        '
        Me.ToDate.EnterMoveNextControl = True
        Me.ToDate.Location = New System.Drawing.Point(420, 31)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Size = New System.Drawing.Size(100, 22)
        Me.ToDate.TabIndex = 1
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.TabIndex = 2
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.colDocumentDate, Me.colDocumentType, Me.colSheetName, Me.colTreeName, Me.colFatoraAlsafy, Me.colFatoraNote})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colFatoraID
        '
        Me.colFatoraID.Caption = "الرقم الآلي"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        Me.colFatoraID.Width = 80
        '
        'colDocumentDate
        '
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 1
        Me.colDocumentDate.Width = 90
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "الدفتر"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.Visible = True
        Me.colDocumentType.VisibleIndex = 2
        Me.colDocumentType.Width = 70
        '
        'colSheetName
        '
        Me.colSheetName.Caption = "اسم الدفتر"
        Me.colSheetName.FieldName = "SheetName"
        Me.colSheetName.Name = "colSheetName"
        Me.colSheetName.Visible = True
        Me.colSheetName.VisibleIndex = 3
        Me.colSheetName.Width = 130
        '
        'colTreeName
        '
        Me.colTreeName.Caption = "الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 4
        Me.colTreeName.Width = 180
        '
        'colFatoraAlsafy
        '
        Me.colFatoraAlsafy.Caption = "الصافي"
        Me.colFatoraAlsafy.FieldName = "FatoraAlsafy"
        Me.colFatoraAlsafy.Name = "colFatoraAlsafy"
        Me.colFatoraAlsafy.Visible = True
        Me.colFatoraAlsafy.VisibleIndex = 5
        Me.colFatoraAlsafy.Width = 100
        '
        'colFatoraNote
        '
        Me.colFatoraNote.Caption = "البيان"
        Me.colFatoraNote.FieldName = "FatoraNote"
        Me.colFatoraNote.Name = "colFatoraNote"
        Me.colFatoraNote.Visible = True
        Me.colFatoraNote.VisibleIndex = 6
        Me.colFatoraNote.Width = 200
        '
        'FrmSearchFatora
        '
        Me.ClientSize = New System.Drawing.Size(780, 420)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.pnlWorkspaceCommands)
        Me.KeyPreview = True
        Me.Name = "FrmSearchFatora"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بحث الفواتير"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlWorkspaceCommands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraAlsafy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraNote As DevExpress.XtraGrid.Columns.GridColumn
End Class
