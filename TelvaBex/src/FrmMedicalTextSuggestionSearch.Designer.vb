<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMedicalTextSuggestionSearch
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
        Me.colSuggestionID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTemplateText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUseCount = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.LabelSearch.Location = New System.Drawing.Point(620, 14)
        Me.LabelSearch.Text = "بـحـث"
        Me.LabelSearch.Name = "LabelSearch"
        Me.PanelTop.Controls.Add(Me.LabelSearch)
        '
        'SearchText
        '
        Me.SearchText.Location = New System.Drawing.Point(12, 11)
        Me.SearchText.Size = New System.Drawing.Size(600, 22)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSuggestionID, Me.colSourceType, Me.colTemplateText, Me.colDocName, Me.colUseCount})
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.Name = "GridView1"
        '
        'colSuggestionID
        '
        Me.colSuggestionID.Caption = "الـرقـم"
        Me.colSuggestionID.FieldName = "SuggestionID"
        Me.colSuggestionID.Name = "colSuggestionID"
        '
        'colSourceType
        '
        Me.colSourceType.Caption = "الـمـصـدر"
        Me.colSourceType.FieldName = "SourceType"
        Me.colSourceType.Visible = True
        Me.colSourceType.VisibleIndex = 0
        Me.colSourceType.Name = "colSourceType"
        '
        'colTemplateText
        '
        Me.colTemplateText.Caption = "الـنـص"
        Me.colTemplateText.FieldName = "TemplateText"
        Me.colTemplateText.Visible = True
        Me.colTemplateText.VisibleIndex = 1
        Me.colTemplateText.Name = "colTemplateText"
        '
        'colDocName
        '
        Me.colDocName.Caption = "الـطـبـيـب"
        Me.colDocName.FieldName = "DocName"
        Me.colDocName.Visible = True
        Me.colDocName.VisibleIndex = 2
        Me.colDocName.Name = "colDocName"
        '
        'colUseCount
        '
        Me.colUseCount.Caption = "مـرات الاسـتـخـدام"
        Me.colUseCount.FieldName = "UseCount"
        Me.colUseCount.Visible = True
        Me.colUseCount.VisibleIndex = 3
        Me.colUseCount.Name = "colUseCount"
        '
        'FrmMedicalTextSuggestionSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 460)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelTop)
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FrmMedicalTextSuggestionSearch"
        Me.Text = "اقـتـراحـات الـنـصـوص"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelSearch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSuggestionID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSourceType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTemplateText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUseCount As DevExpress.XtraGrid.Columns.GridColumn
End Class
